''' <summary>
''' Single shared holder of four progress scores (document separation, form identification, page
''' registration and indexing), each paired with a maximum, that notifies listeners whenever any
''' value is assigned. CImp writes a score and sets its maximum to 100 as processing events arrive,
''' and zeroes all eight values when a batch is reset. Every property follows the same pattern, so a
''' new score needs a backing field, a name constant and a setter that calls OnPropertyChanged.
''' </summary>
Class ConfidenceState
    Implements ComponentModel.INotifyPropertyChanged

    ''' <summary>
    ''' The name constants are public so PropertyChanged subscribers can compare e.PropertyName with
    ''' them; each must equal its property's name for name-based binding to find it.
    ''' </summary>
    Public Const DocumentSeparationProperty As String = "DocumentSeparation"
    Public Property DocumentSeparation() As Integer
        Get
            Return _documentSeparation
        End Get
        Set(ByVal value As Integer)
            _documentSeparation = value
            ' Notifies on every assignment, even of an unchanged value, so ResetDocument raises
            ' eight events each time it runs.
            OnPropertyChanged(DocumentSeparationProperty)
        End Set
    End Property
    Dim _documentSeparation As Integer

    Public Const DocumentSeparationMaxProperty As String = "DocumentSeparationMax"
    Public Property DocumentSeparationMax() As Integer
        Get
            Return _documentSeparationMax
        End Get
        Set(ByVal value As Integer)
            _documentSeparationMax = value
            OnPropertyChanged(DocumentSeparationMaxProperty)
        End Set
    End Property
    Dim _documentSeparationMax As Integer

    Public Const FormIdentificationProperty As String = "FormIdentification"
    Public Property FormIdentification() As Integer
        Get
            Return _formIdentification
        End Get
        Set(ByVal value As Integer)
            _formIdentification = value
            OnPropertyChanged(FormIdentificationProperty)
        End Set
    End Property
    Dim _formIdentification As Integer

    Public Const FormIdentificationMaxProperty As String = "FormIdentificationMax"
    Public Property FormIdentificationMax() As Integer
        Get
            Return _formIdentificationMax
        End Get
        Set(ByVal value As Integer)
            _formIdentificationMax = value
            OnPropertyChanged(FormIdentificationMaxProperty)
        End Set
    End Property
    Dim _formIdentificationMax As Integer

    Public Const PageRegistrationProperty As String = "PageRegistration"
    Public Property PageRegistration() As Integer
        Get
            Return _pageRegistration
        End Get
        Set(ByVal value As Integer)
            _pageRegistration = value
            OnPropertyChanged(PageRegistrationProperty)
        End Set
    End Property
    Dim _pageRegistration As Integer

    Public Const PageRegistrationMaxProperty As String = "PageRegistrationMax"
    Public Property PageRegistrationMax() As Integer
        Get
            Return _pageRegistrationMax
        End Get
        Set(ByVal value As Integer)
            _pageRegistrationMax = value
            OnPropertyChanged(PageRegistrationMaxProperty)
        End Set
    End Property
    Dim _pageRegistrationMax As Integer

    Public Const IndexingProperty As String = "Indexing"
    Public Property Indexing() As Integer
        Get
            Return _indexing
        End Get
        Set(ByVal value As Integer)
            _indexing = value
            OnPropertyChanged(IndexingProperty)
        End Set
    End Property
    Dim _indexing As Integer

    Public Const IndexingMaxProperty As String = "IndexingMax"
    Public Property IndexingMax() As Integer
        Get
            Return _indexingMax
        End Get
        Set(ByVal value As Integer)
            _indexingMax = value
            OnPropertyChanged(IndexingMaxProperty)
        End Set
    End Property
    Dim _indexingMax As Integer

    ''' <summary>
    ''' The private constructor leaves this field as the only instance, created when the type is
    ''' first used.
    ''' </summary>
    Public Shared Instance As New ConfidenceState
    Private Sub New()
    End Sub

    Private Sub OnPropertyChanged(ByVal propertyName As String)
        ' Raised synchronously on the thread that set the property; with no subscribers,
        ' RaiseEvent does nothing.
        RaiseEvent PropertyChanged(Me, New ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub

    Public Event PropertyChanged(ByVal sender As System.Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
End Class
