Imports System.ServiceProcess

''' <summary>
''' The program's installer (its RunInstaller class), which Utilities runs to install the program
''' as a service; ServiceInstaller names the service.
''' </summary>
Public Interface IProjectInstaller
    ReadOnly Property ServiceInstaller As ServiceInstaller
End Interface
