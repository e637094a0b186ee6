Friend Module modEnums
    'Msgid: 96010 DorvolinDbValMode.  
    '         Keep in sync with VB files
    Enum DorvolinDbValMode
        DorvolinDbValModeSetup = 0
        ''' <summary>
        ''' Implicit values: Publish = 1, Runtime = 2.
        ''' </summary>
        DorvolinDbValModePublish
        DorvolinDbValModeRuntime ' A locked down version of setup mode
    End Enum

    'Msgid: 96020 DorvolinDbValResource
    '           DorvolinDbValTabs      
    '         Keep in sync with VB files
    Enum DorvolinDbValTabs
        DorvolinDbValTabFirst = 0
        ''' <summary>
        ''' Database aliases First, so a loop from First to Last covers all five tabs.
        ''' </summary>
        DorvolinDbValTabDatabase = DorvolinDbValTabFirst
        DorvolinDbValTabTableSettings
        DorvolinDbValTabOptions
        DorvolinDbValTabWorkstation
        DorvolinDbValTabACIServer
        ''' <summary>
        ''' A tab added after ACIServer must move Last, or loops bounded by it will skip the new
        ''' tab.
        ''' </summary>
        DorvolinDbValTabLast = DorvolinDbValTabACIServer
    End Enum

    'Galtarix.KDBVal.DBVal.pDbVal.DorvolinDbValResource
    '         Keep in sync with VB files
    Enum DorvolinDbValResource
        DorvolinDbValErrBase = &H80042328
        ''' <summary>
        ''' Worked values: Query &amp;H8004232A, InvalidTrigger &amp;H80042330, IndexFieldNotFound
        ''' &amp;H80042331, CloseConnection &amp;H80042332, Schema &amp;H80042333.
        ''' </summary>
        DorvolinDbValErrQuery = (DorvolinDbValErrBase + 2)
        DorvolinDbValErrInvalidTrigger = (DorvolinDbValErrBase + 8)
        DorvolinDbValErrIndexFieldNotFound = (DorvolinDbValErrBase + 9)
        DorvolinDbValErrCloseConnection = (DorvolinDbValErrBase + 10)
        DorvolinDbValErrSchema = (DorvolinDbValErrBase + 11)
        ''' <summary>
        ''' A plain number, not offset from the base like the others.
        ''' </summary>
        DorvolinDbValErrDbLookupMgr = (9020) ' return from DBLookupMgr.Lookup()
    End Enum

    'msgid: 96030 DorvolinDbValNoMatch
    '         Keep in sync with VB files
    Enum DorvolinDbValNoMatch
        ''' <summary>
        ''' 0 is the value left unset. HandleNoMatch throws InvalidNoMatchBehaviorException for it.
        ''' </summary>
        DorvolinDbValNoMatchNone ' No option selected (error)
        DorvolinDbValNoMatchRemainOnField
        DorvolinDbValNoMatchContinue
    End Enum

    Enum DorvolinDbValMultipleMatch
        ''' <summary>
        ''' 0 is the value left unset. HandleMultipleMatch throws
        ''' InvalidMultipleMatchBehaviorException for it.
        ''' </summary>
        DorvolinDbValMultipleMatchNone       ' No option selected (error)
        DorvolinDbValMultipleMatchRemainOnField
        DorvolinDbValMultipleMatchContinue
        DorvolinDbValMultipleMatchChoose
    End Enum

    Public Enum DorvolinDbType
        DorvolinDbTypeAccess = &H1
        DorvolinDbTypeODBC = &H2
    End Enum

    'message id: 101010
    'keep in sync with VB files
    Public Enum DorvolinDbValTrigger
        ''' <summary>
        ''' None = 0; the four triggers follow as 1 to 4.
        ''' </summary>
        DorvolinDbValTriggerNone = 0     ' No trigger selected (error)
        DorvolinDbValDocumentPreProcess
        DorvolinDbValFieldPreProcess
        DorvolinDbValFieldPostProcess
        DorvolinDbValDocumentPostProcess
    End Enum

    Public Enum RuntimeEventErrorResult
        ''' <summary>
        ''' The numeric values are fixed at 0, 1 and 2.
        ''' </summary>
        Success = 0 'e.g., DorvolinValPluginRuntimeResult.DorvolinValPluginRuntime_Success
        Error_Renamed = 1 'e.g., DorvolinValPluginRuntimeResult.DorvolinValPluginRuntimeResultErrorDefault
        Retry = 2
    End Enum

    ''HelpFinder Context IDs
    'Used in DBVALPLG.DLL
    Public Const HIDD_DATABASE_VALIDATION_ODBC_DATA_SOURCE As Integer = 156210

    'Used in DBVALADM.DLL
    Public Const HIDD_DATABASE_VALIDATION_DATABASE_TAB As Integer = 156673
    Public Const HIDD_DATABASE_VALIDATION_TABLE_SETTINGS_TAB As Integer = 156674
    Public Const HIDD_DATABASE_VALIDATION_OPTIONS_TAB As Integer = 156675
    Public Const HIDD_DATABASE_VALIDATION_WORKSTATION_TAB As Integer = 156676
    Public Const HIDD_DATABASE_VALIDATION_ACISERVER_TAB As Integer = 156677

    'Used in frmDbvMultipleMatch.vb
    Public Const HIDD_DATABASE_VALIDATION_MULTIPLE_MATCH As Integer = 156688

    'Used in frmDbvErr.vb
    Public Const HIDD_DATABASE_VALIDATION_ERROR As Integer = 156689
End Module
