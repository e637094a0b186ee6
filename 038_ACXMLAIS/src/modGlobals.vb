''' <summary>What the XML import shares.</summary>
Public Module modGlobals
    ''' <summary>
    ''' The import's errors. Each is logged as 9000 plus its number, and its text is the resource
    ''' "str" with that number (ErrorFormatter); most texts take one parameter, {0}.
    ''' </summary>
    Public Enum DorvolinAIErr
        ''' <summary>No import file is named on the command line.</summary>
        NoImportFile = 1
        LoadImportFile = 2
        SaveImportFile = 3
        Login = 4
        CreateBatch = 5
        ''' <summary>A batch field, an expected batch total or an index field.</summary>
        SetField = 6
        CreateFolder = 7
        CreateDocument = 8
        ImportPage = 9
        CloseBatch = 10
        DeleteBatch = 11
        ''' <summary>The log file (LogTraceListener).</summary>
        OpenLogFile = 16
    End Enum
End Module
