''' <summary>
''' Resource constants
''' </summary>
''' <remarks></remarks>
Module ResConst
    'Manifest resources.
    Public Const g_strApplicationName As String = "{ProductName} Import Connector - XML"
    ''' <summary>
    ''' This text keeps the {ProductName} token unreplaced, as the application name does until
    ''' ReplaceProductTokens runs.
    ''' </summary>
    Public Const g_strApplicationDescription As String = "{ProductName} XML Import Connector Service"
End Module
