' The layer's enumerations. Parts spell one value in different ways; each spelling is a member.

''' <summary>How a command's text is taken. A name that has a shipped SQL file runs that file,
''' any other text runs as SQL, whatever the type.</summary>
Public Enum CommandType
    KDO_COMMAND_DEFAULT = 0
    KTQ_CMD_TEXT = 0
    kdoCMD_STOREDPROC = 1
    cmdPredefined = 1
    cmdProc = 1
    ctStoredProcedure = 1
    KTQ_CMD_STOREDPROCEDURE = 1
    kCommandProcedure = 1
    KDO_COMMAND_STORED_PROC = 1
    kDBCommandUpdate = 2
End Enum

''' <summary>A parameter's type: SQLite takes the value's own type.</summary>
Public Enum ParameterType
    AutoType = 0
    ptInt = 0
    KTQ_PARAM_INPUT = 0
    kdoINPUT_PARAM = 0
End Enum

Public Enum ParameterDirection
    pdInput = 0
End Enum

Public Enum DorvolinParamDataType
    TYPE_LONG = 3
    TYPE_TEXT = 8
End Enum

Public Enum DorvolinParamDirection
    KDO_PARM_INPUT = 0
End Enum

''' <summary>A logical semaphore is a name; a physical one is the path of a file that is locked.</summary>
Public Enum SemaphoreType
    SemaphoreTypeLogical = 0
    SemaphoreTypePhysical = 1
End Enum

''' <summary>The rights tables of the user profiles (ProfileRights.TableType), as the data layer names them.</summary>
Public Enum DorvolinTableType
    DORVOLIN_BATCH_DEF_TYPE = 2
End Enum
