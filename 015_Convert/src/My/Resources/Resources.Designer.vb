#Region "My.Resources Designer"
Namespace My.Resources

    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Convert.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        Friend ReadOnly Property strAccessErrExOpen() As String
            Get
                Return ResourceManager.GetString("strAccessErrExOpen", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strAccessErrNoFile() As String
            Get
                Return ResourceManager.GetString("strAccessErrNoFile", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strAcisUpgrade() As String
            Get
                Return ResourceManager.GetString("strAcisUpgrade", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strAdoErrBadSchema() As String
            Get
                Return ResourceManager.GetString("strAdoErrBadSchema", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strAdoErrReadOnly() As String
            Get
                Return ResourceManager.GetString("strAdoErrReadOnly", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strAlreadyExists() As String
            Get
                Return ResourceManager.GetString("strAlreadyExists", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strAnd() As String
            Get
                Return ResourceManager.GetString("strAnd", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strApplicationName() As String
            Get
                Return ResourceManager.GetString("strApplicationName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strAskOverwrite() As String
            Get
                Return ResourceManager.GetString("strAskOverwrite", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strBadMDBMerge() As String
            Get
                Return ResourceManager.GetString("strBadMDBMerge", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strCancel() As String
            Get
                Return ResourceManager.GetString("strCancel", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strCancelled() As String
            Get
                Return ResourceManager.GetString("strCancelled", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strCantCreateSemaphore() As String
            Get
                Return ResourceManager.GetString("strCantCreateSemaphore", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strCantCreateSemaphoreUnknownId() As String
            Get
                Return ResourceManager.GetString("strCantCreateSemaphoreUnknownId", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strCompleted() As String
            Get
                Return ResourceManager.GetString("strCompleted", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strConvertBatchFailure() As String
            Get
                Return ResourceManager.GetString("strConvertBatchFailure", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strConvertBatchFilter() As String
            Get
                Return ResourceManager.GetString("strConvertBatchFilter", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strConvertBatchSuccess() As String
            Get
                Return ResourceManager.GetString("strConvertBatchSuccess", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strError() As String
            Get
                Return ResourceManager.GetString("strError", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strErrors() As String
            Get
                Return ResourceManager.GetString("strErrors", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strErrorSynchronizing() As String
            Get
                Return ResourceManager.GetString("strErrorSynchronizing", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strErrorUpdatePageLicensing() As String
            Get
                Return ResourceManager.GetString("strErrorUpdatePageLicensing", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strErrPathNotFound() As String
            Get
                Return ResourceManager.GetString("strErrPathNotFound", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strExportPubTypeXml() As String
            Get
                Return ResourceManager.GetString("strExportPubTypeXml", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strFailed() As String
            Get
                Return ResourceManager.GetString("strFailed", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strGoodMDBMerge() As String
            Get
                Return ResourceManager.GetString("strGoodMDBMerge", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strLogFile() As String
            Get
                Return ResourceManager.GetString("strLogFile", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strMarkPendingStats() As String
            Get
                Return ResourceManager.GetString("strMarkPendingStats", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strNoMDBMerge() As String
            Get
                Return ResourceManager.GetString("strNoMDBMerge", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strNoRights() As String
            Get
                Return ResourceManager.GetString("strNoRights", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strOK() As String
            Get
                Return ResourceManager.GetString("strOK", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strOpeningDatabase() As String
            Get
                Return ResourceManager.GetString("strOpeningDatabase", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strOverwriteInstructions() As String
            Get
                Return ResourceManager.GetString("strOverwriteInstructions", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strRegistryError() As String
            Get
                Return ResourceManager.GetString("strRegistryError", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strSblCopy() As String
            Get
                Return ResourceManager.GetString("strSblCopy", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strScriptDidNotCompile() As String
            Get
                Return ResourceManager.GetString("strScriptDidNotCompile", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strSeparator() As String
            Get
                Return ResourceManager.GetString("strSeparator", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strStarted() As String
            Get
                Return ResourceManager.GetString("strStarted", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strStatisticsMerge() As String
            Get
                Return ResourceManager.GetString("strStatisticsMerge", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strSuccess() As String
            Get
                Return ResourceManager.GetString("strSuccess", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strUnsupportedVersion() As String
            Get
                Return ResourceManager.GetString("strUnsupportedVersion", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strUpdatingSystemDatabase() As String
            Get
                Return ResourceManager.GetString("strUpdatingSystemDatabase", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strWarning() As String
            Get
                Return ResourceManager.GetString("strWarning", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strWarnings() As String
            Get
                Return ResourceManager.GetString("strWarnings", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strWith() As String
            Get
                Return ResourceManager.GetString("strWith", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
#End Region
