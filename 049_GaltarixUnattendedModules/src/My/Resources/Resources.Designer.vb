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

        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Galtarix.UnattendedModules.Resources", GetType(Resources).Assembly)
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
        '''  Looks up a localized string similar to Application is already running..
        '''</summary>
        Friend ReadOnly Property AppTerminated() As String
            Get
                Return ResourceManager.GetString("AppTerminated", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Service was installed successfully..
        '''</summary>
        Friend ReadOnly Property InstallSuccessful() As String
            Get
                Return ResourceManager.GetString("InstallSuccessful", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Could not log on.
        '''</summary>
        Friend ReadOnly Property LoginFail() As String
            Get
                Return ResourceManager.GetString("LoginFail", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Not enough memory to process the request. Ensure that there is adequate memory available before retrying the operation and try again..
        '''</summary>
        Friend ReadOnly Property LowMemory() As String
            Get
                Return ResourceManager.GetString("LowMemory", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Maximum number of services installed..
        '''</summary>
        Friend ReadOnly Property MaxServicesInstalled() As String
            Get
                Return ResourceManager.GetString("MaxServicesInstalled", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to No service to uninstall..
        '''</summary>
        Friend ReadOnly Property NoServiceToUninstall() As String
            Get
                Return ResourceManager.GetString("NoServiceToUninstall", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Application is already running.
        '''</summary>
        Friend ReadOnly Property OneInstanceAllowed() As String
            Get
                Return ResourceManager.GetString("OneInstanceAllowed", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Service was uninstalled successfully..
        '''</summary>
        Friend ReadOnly Property UninstallSuccessful() As String
            Get
                Return ResourceManager.GetString("UninstallSuccessful", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Batch Capture right is not available for the user..
        '''</summary>
        Friend ReadOnly Property UserRightMissing() As String
            Get
                Return ResourceManager.GetString("UserRightMissing", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
