' Holds one shared clsCAPIni instance for use across this project.
Option Strict Off
Option Explicit On

Friend Module UpgradeSupport

	Friend clsCAPIni_definst As clsCAPIni = New clsCAPIni()

End Module
