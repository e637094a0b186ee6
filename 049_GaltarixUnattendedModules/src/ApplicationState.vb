' Holds the program's shared run-time state in one instance, Instance, which the private
' constructor makes the only one. Each change is reported through INotifyPropertyChanged so
' listeners can follow batch, document and page progress. Service mode is fixed once from the
' command line when the instance is built. In service mode every setter still stores its value but
' no event is raised. Subscribers identify a change by comparing e.PropertyName with the public
' Property constants. PageCount is clamped to PageTotal, so the total should be set first.
Option Strict On
Option Explicit On
Option Infer On

Imports System.ComponentModel
Imports System.Text.RegularExpressions
Imports System.Windows.Forms

Public Class ApplicationState : Implements INotifyPropertyChanged
    Private _applicationName, _batchClass, _batchName, _documentClass, _formType, _status As String
    Private _autoScrollLog, _logToFile As Boolean
    Private _batchConfidence, _batchConfidenceMax, _documentConfidence, _documentConfidenceMax,
            _documentCount, _documentTotal As Integer
    Private _logListBox As ListBox
    Private _pageCount, _pageTotal As Integer
    Private _serviceInstaller As IProjectInstaller
    ''' <summary>
    ''' Assigned only in the constructor and read by OnPropertyChanged and Service, so the mode
    ''' cannot change during the process's life.
    ''' </summary>
    Private m_bRunningAsService As Boolean

    ''' <summary>
    ''' These are the event names passed to PropertyChanged; compare against them rather than
    ''' literals. Most match their property's name, but the ProjectInstaller setter raises
    ''' ServiceInstallerProperty.
    ''' </summary>
    Public Const ApplicationNameProperty As String = "ApplicationName"
    Public Const AutoScrollLogProperty As String = "AutoScrollLog"
    Public Const BatchClassProperty As String = "BatchClass"
    Public Const BatchConfidenceProperty As String = "BatchConfidence"
    Public Const BatchConfidenceMaxProperty As String = "BatchConfidenceMax"
    Public Const BatchNameProperty As String = "BatchName"
    Public Const DocumentClassProperty As String = "DocumentClass"
    Public Const DocumentConfidenceProperty As String = "DocumentConfidence"
    Public Const DocumentConfidenceMaxProperty As String = "DocumentConfidenceMax"
    Public Const DocumentCountProperty As String = "DocumentCount"
    Public Const DocumentTotalProperty As String = "DocumentTotal"
    Public Const FormTypeProperty As String = "FormType"
    Public Const LogListBoxProperty As String = "LogListBox"
    Public Const LogToFileProperty As String = "LogToFile"
    Public Const PageCountProperty As String = "PageCount"
    Public Const PageTotalProperty As String = "PageTotal"
    Public Const ServiceInstallerProperty As String = "ServiceInstaller"
    Public Const StatusProperty As String = "Status"

    ''' <summary>
    ''' Every setter notifies through this single gate. In service mode handlers see no changes at
    ''' all, although the stored values are still updated.
    ''' </summary>
    Private Sub OnPropertyChanged(ByVal propertyName As String)
        If m_bRunningAsService = False Then
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End If
    End Sub

    ''' <summary>
    ''' Matches /service or -service anywhere in the arguments, in any case. The \b needs a word
    ''' boundary, so -services does not match but -service:x does.
    ''' </summary>
    Private Sub New()
        m_bRunningAsService = Regex.IsMatch(
                Command(),
                "[/-]service\b",
                RegexOptions.IgnoreCase)
    End Sub

    ''' <summary>
    ''' The service switch is read once, when this instance is constructed.
    ''' </summary>
    Public Shared Instance As New ApplicationState

    ''' <summary>
    ''' Unlike Service, this re-reads the command line on every call. /s, -s, /silent or -silent
    ''' (any case) make it True; -sx does not, because of the word boundary.
    ''' </summary>
    Public ReadOnly Property Silent() As Boolean
        Get
            Return Regex.IsMatch(
                Command(),
                "[/-](s|silent)\b",
                RegexOptions.IgnoreCase)
        End Get
    End Property

    Public ReadOnly Property Service() As Boolean
        Get
            Return m_bRunningAsService
        End Get
    End Property

    Public Property ApplicationName As String
        Get
            Return _applicationName
        End Get
        Set(ByVal value As String)
            _applicationName = value
            OnPropertyChanged(ApplicationNameProperty)
        End Set
    End Property

    Public Property AutoScrollLog As Boolean
        Get
            Return _autoScrollLog
        End Get
        Set(ByVal value As Boolean)
            _autoScrollLog = value
            OnPropertyChanged(AutoScrollLogProperty)
        End Set
    End Property

    Public Property BatchClass As String
        Get
            Return _batchClass
        End Get
        Set(ByVal value As String)
            _batchClass = value
            OnPropertyChanged(BatchClassProperty)
        End Set
    End Property

    Public Property BatchConfidence As Integer
        Get
            Return _batchConfidence
        End Get
        Set(ByVal value As Integer)
            _batchConfidence = value
            OnPropertyChanged(BatchConfidenceProperty)
        End Set
    End Property

    Public Property BatchConfidenceMax As Integer
        Get
            Return _batchConfidenceMax
        End Get
        Set(ByVal value As Integer)
            _batchConfidenceMax = value
            OnPropertyChanged(BatchConfidenceMaxProperty)
        End Set
    End Property

    Public Property BatchName As String
        Get
            Return _batchName
        End Get
        Set(ByVal value As String)
            _batchName = value
            OnPropertyChanged(BatchNameProperty)
        End Set
    End Property

    Public Property DocumentClass As String
        Get
            Return _documentClass
        End Get
        Set(ByVal value As String)
            _documentClass = value
            OnPropertyChanged(DocumentClassProperty)
        End Set
    End Property

    Public Property DocumentConfidence As Integer
        Get
            Return _documentConfidence
        End Get
        Set(ByVal value As Integer)
            _documentConfidence = value
            OnPropertyChanged(DocumentConfidenceProperty)
        End Set
    End Property

    Public Property DocumentConfidenceMax As Integer
        Get
            Return _documentConfidenceMax
        End Get
        Set(ByVal value As Integer)
            _documentConfidenceMax = value
            OnPropertyChanged(DocumentConfidenceMaxProperty)
        End Set
    End Property

    Public Property DocumentCount As Integer
        Get
            Return _documentCount
        End Get
        Set(ByVal value As Integer)
            _documentCount = value
            OnPropertyChanged(DocumentCountProperty)
        End Set
    End Property

    Public Property DocumentTotal As Integer
        Get
            Return _documentTotal
        End Get
        Set(ByVal value As Integer)
            _documentTotal = value
            OnPropertyChanged(DocumentTotalProperty)
        End Set
    End Property

    Public Property FormType As String
        Get
            Return _formType
        End Get
        Set(ByVal value As String)
            _formType = value
            OnPropertyChanged(FormTypeProperty)
        End Set
    End Property

    ''' <summary>
    ''' ListLogTraceListener.WriteLine writes into this ListBox, so it must be set before anything
    ''' is traced through that listener.
    ''' </summary>
    Public Property LogListBox As ListBox
        Get
            Return _logListBox
        End Get
        Set(ByVal value As ListBox)
            _logListBox = value
            OnPropertyChanged(LogListBoxProperty)
        End Set
    End Property

    ''' <summary>
    ''' ListLogTraceListener reads this only when its Batch is assigned. A change affects the next
    ''' batch's file, not one already open.
    ''' </summary>
    Public Property LogToFile As Boolean
        Get
            Return _logToFile
        End Get
        Set(ByVal value As Boolean)
            _logToFile = value
            OnPropertyChanged(LogToFileProperty)
        End Set
    End Property

    Public Property PageCount As Integer
        Get
            Return _pageCount
        End Get
        Set(ByVal value As Integer)
            ' With total 5, a value of 7 stores 5. While the total is 0, any positive value stores
            ' 0. Negative values are stored unchanged.
            _pageCount = Math.Min(_pageTotal, value)
            OnPropertyChanged(PageCountProperty)
        End Set
    End Property

    Public Property PageTotal As Integer
        Get
            Return _pageTotal
        End Get
        Set(ByVal value As Integer)
            _pageTotal = value
            OnPropertyChanged(PageTotalProperty)

            ' A zero count becomes 1 when the total turns positive, raising PageCount after
            ' PageTotal. A non-zero count is left as it is, even above the new total.
            If _pageCount = 0 AndAlso _pageTotal > 0 Then
                PageCount = 1
            End If
        End Set
    End Property

    ''' <summary>
    ''' Notifies under ServiceInstallerProperty rather than a name matching this property.
    ''' </summary>
    Public Property ProjectInstaller As IProjectInstaller
        Get
            Return _serviceInstaller
        End Get
        Set(ByVal value As IProjectInstaller)
            _serviceInstaller = value
            OnPropertyChanged(ServiceInstallerProperty)
        End Set
    End Property

    Public Property Status As String
        Get
            Return _status
        End Get
        Set(ByVal value As String)
            ' Raises only on a real change. VB string comparison treats Nothing and "" as equal,
            ' so switching between them raises nothing.
            If value <> _status Then
                _status = value
                OnPropertyChanged(StatusProperty)
            End If
        End Set
    End Property

    Public Event PropertyChanged As PropertyChangedEventHandler _
            Implements INotifyPropertyChanged.PropertyChanged
End Class
