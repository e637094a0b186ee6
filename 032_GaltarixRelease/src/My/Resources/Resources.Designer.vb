Option Strict On
Option Explicit On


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

        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("Galtarix.Release.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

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
        '''  Looks up a localized string similar to Batch closed.
        '''</summary>
        Friend ReadOnly Property strBatchClosed() As String
            Get
                Return ResourceManager.GetString("strBatchClosed", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to batch.
        '''</summary>
        Friend ReadOnly Property strBatchName() As String
            Get
                Return ResourceManager.GetString("strBatchName", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Batch opened.
        '''</summary>
        Friend ReadOnly Property strBatchOpened() As String
            Get
                Return ResourceManager.GetString("strBatchOpened", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to class.
        '''</summary>
        Friend ReadOnly Property strClass() As String
            Get
                Return ResourceManager.GetString("strClass", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Document released.
        '''</summary>
        Friend ReadOnly Property strDocumentReleased() As String
            Get
                Return ResourceManager.GetString("strDocumentReleased", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Error: .
        '''</summary>
        Friend ReadOnly Property strGeneralError() As String
            Get
                Return ResourceManager.GetString("strGeneralError", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Installing, uninstalling or stopping the service needs an administrator..
        '''</summary>
        Friend ReadOnly Property strMustBeAdministrator() As String
            Get
                Return ResourceManager.GetString("strMustBeAdministrator", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Processing batch.
        '''</summary>
        Friend ReadOnly Property strProcessingBatch() As String
            Get
                Return ResourceManager.GetString("strProcessingBatch", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Stopped.
        '''</summary>
        Friend ReadOnly Property strStopped() As String
            Get
                Return ResourceManager.GetString("strStopped", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
