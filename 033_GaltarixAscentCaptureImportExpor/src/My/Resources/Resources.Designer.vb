Option Strict On
Option Explicit On


Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(), _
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
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Galtarix.AscentCapture.ImportExport.Resources", GetType(Resources).Assembly)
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

        '''<summary>
        '''  Looks up a localized string similar to Batch Class.
        '''</summary>
        Friend ReadOnly Property strBatchClass() As String
            Get
                Return ResourceManager.GetString("strBatchClass", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Cancel.
        '''</summary>
        Friend ReadOnly Property strCancel() As String
            Get
                Return ResourceManager.GetString("strCancel", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Check profiles.
        '''</summary>
        Friend ReadOnly Property strCheckProfiles() As String
            Get
                Return ResourceManager.GetString("strCheckProfiles", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Completed!.
        '''</summary>
        Friend ReadOnly Property strCompleted() As String
            Get
                Return ResourceManager.GetString("strCompleted", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Compressing files....
        '''</summary>
        Friend ReadOnly Property strCompressing() As String
            Get
                Return ResourceManager.GetString("strCompressing", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to done!.
        '''</summary>
        Friend ReadOnly Property strCompressingDone() As String
            Get
                Return ResourceManager.GetString("strCompressingDone", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Database not initialized.
        '''</summary>
        Friend ReadOnly Property strDatabaseNotInitialized() As String
            Get
                Return ResourceManager.GetString("strDatabaseNotInitialized", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Error.
        '''</summary>
        Friend ReadOnly Property strError() As String
            Get
                Return ResourceManager.GetString("strError", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to File or path not found, may need to be installed on the local machine.
        '''</summary>
        Friend ReadOnly Property strFileOrPathErrorInfo() As String
            Get
                Return ResourceManager.GetString("strFileOrPathErrorInfo", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Ascent Capture Import/Export.
        '''</summary>
        Friend ReadOnly Property strImportExportTitle() As String
            Get
                Return ResourceManager.GetString("strImportExportTitle", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to No destination directory.
        '''</summary>
        Friend ReadOnly Property strNoDestination() As String
            Get
                Return ResourceManager.GetString("strNoDestination", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to No source directory.
        '''</summary>
        Friend ReadOnly Property strNoSourceDirectory() As String
            Get
                Return ResourceManager.GetString("strNoSourceDirectory", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to OK.
        '''</summary>
        Friend ReadOnly Property strOk() As String
            Get
                Return ResourceManager.GetString("strOk", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Opening Database.
        '''</summary>
        Friend ReadOnly Property strOpeningDatabase() As String
            Get
                Return ResourceManager.GetString("strOpeningDatabase", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Failed to get registry path.
        '''</summary>
        Friend ReadOnly Property strRegistryError() As String
            Get
                Return ResourceManager.GetString("strRegistryError", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Transfer completed. Packing data....
        '''</summary>
        Friend ReadOnly Property strTransferCompleted() As String
            Get
                Return ResourceManager.GetString("strTransferCompleted", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Transfer started....
        '''</summary>
        Friend ReadOnly Property strTransferStarted() As String
            Get
                Return ResourceManager.GetString("strTransferStarted", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Unpacking files....
        '''</summary>
        Friend ReadOnly Property strUnpacking() As String
            Get
                Return ResourceManager.GetString("strUnpacking", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to done!.
        '''</summary>
        Friend ReadOnly Property strUnpackingDone() As String
            Get
                Return ResourceManager.GetString("strUnpackingDone", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Warning.
        '''</summary>
        Friend ReadOnly Property strWarning() As String
            Get
                Return ResourceManager.GetString("strWarning", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
