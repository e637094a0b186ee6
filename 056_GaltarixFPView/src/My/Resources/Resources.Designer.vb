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
                    resourceMan = New Global.System.Resources.ResourceManager("Galtarix.FPView.Resources", GetType(Resources).Assembly)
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
        '''  Looks up a localized string similar to average.
        '''</summary>
        Friend ReadOnly Property strAverage() As String
            Get
                Return ResourceManager.GetString("strAverage", resourceCulture)
            End Get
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
        '''  Looks up a localized string similar to confidence.
        '''</summary>
        Friend ReadOnly Property strConfidence() As String
            Get
                Return ResourceManager.GetString("strConfidence", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to difference.
        '''</summary>
        Friend ReadOnly Property strDifference() As String
            Get
                Return ResourceManager.GetString("strDifference", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Document enhanced.
        '''</summary>
        Friend ReadOnly Property strDocumentEnhanced() As String
            Get
                Return ResourceManager.GetString("strDocumentEnhanced", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Document identified.
        '''</summary>
        Friend ReadOnly Property strDocumentIdentified() As String
            Get
                Return ResourceManager.GetString("strDocumentIdentified", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Document indexed.
        '''</summary>
        Friend ReadOnly Property strDocumentIndexed() As String
            Get
                Return ResourceManager.GetString("strDocumentIndexed", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Document opened.
        '''</summary>
        Friend ReadOnly Property strDocumentOpened() As String
            Get
                Return ResourceManager.GetString("strDocumentOpened", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Document registered.
        '''</summary>
        Friend ReadOnly Property strDocumentRegistered() As String
            Get
                Return ResourceManager.GetString("strDocumentRegistered", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to All pages of the document registered.
        '''</summary>
        Friend ReadOnly Property strDocumentRegisteredAll() As String
            Get
                Return ResourceManager.GetString("strDocumentRegisteredAll", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Document separated.
        '''</summary>
        Friend ReadOnly Property strDocumentSeparated() As String
            Get
                Return ResourceManager.GetString("strDocumentSeparated", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to form.
        '''</summary>
        Friend ReadOnly Property strForm() As String
            Get
                Return ResourceManager.GetString("strForm", resourceCulture)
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
        '''  Looks up a localized string similar to Identifying form.
        '''</summary>
        Friend ReadOnly Property strStatIdentification() As String
            Get
                Return ResourceManager.GetString("strStatIdentification", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Processing images.
        '''</summary>
        Friend ReadOnly Property strStatImgProc() As String
            Get
                Return ResourceManager.GetString("strStatImgProc", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Indexing.
        '''</summary>
        Friend ReadOnly Property strStatIndexing() As String
            Get
                Return ResourceManager.GetString("strStatIndexing", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Registering first page.
        '''</summary>
        Friend ReadOnly Property strStatRegistration() As String
            Get
                Return ResourceManager.GetString("strStatRegistration", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Registering all pages.
        '''</summary>
        Friend ReadOnly Property strStatRegistrationAll() As String
            Get
                Return ResourceManager.GetString("strStatRegistrationAll", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Searching for documents.
        '''</summary>
        Friend ReadOnly Property strStatSearching() As String
            Get
                Return ResourceManager.GetString("strStatSearching", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Separating documents.
        '''</summary>
        Friend ReadOnly Property strStatSeparation() As String
            Get
                Return ResourceManager.GetString("strStatSeparation", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
