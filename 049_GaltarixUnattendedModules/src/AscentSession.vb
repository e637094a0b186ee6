Option Strict On
Option Explicit On
Option Infer On

Imports System.ComponentModel
Imports Galtarix.Ascent
Imports System.Runtime.InteropServices

''' <summary>
''' Owns one server session. Dispose disconnects it and releases the COM object.
''' </summary>
Public Class AscentSession
    Implements IDisposable

    Private m_oAscent As Session
    Private m_strAppName As String
    Private m_nPid As Short

    Public Property ApplicationName As String
        Get
            Return m_strAppName
        End Get
        Set(ByVal Value As String)
            m_strAppName = Value
        End Set
    End Property

    Public Property ProcessID As Short
        Get
            Return m_nPid
        End Get
        Set(value As Short)
            m_nPid = value
        End Set
    End Property

    Public ReadOnly Property Session As Session
        Get
            Return m_oAscent
        End Get
    End Property

    ''' <summary>
    ''' Needs CreateLogin first. The return value is always Nothing.
    ''' </summary>
    Public Function LogError(ByVal lError As Integer, ByVal strErrorMessage As String) As Object
        m_oAscent.LogError(lError, strErrorMessage)
        Return Nothing
    End Function

    ''' <summary>
    ''' Must run before Connect or LogError, since it creates the session. The version sent pads
    ''' minor and build, so 3, 5 and 12 give "3.05.0012".
    ''' </summary>
    Public Sub CreateLogin()
        ' FileVersionInfo is cached, be sure to use a valid instance of fvi
        Dim fvi As FileVersionInfo = FileVersionInfo.GetVersionInfo(
                Reflection.Assembly.GetEntryAssembly().Location)

        m_oAscent = New Session()

        '  Create a login structure with the Profile options flags
        m_oAscent.CreateLogin()

        ' give the bootstrapper a name
        m_oAscent.SetAppInfo(
                m_strAppName,
                String.Format(
                        "{0}.{1:D2}.{2:D4}",
                        fvi.FileMajorPart,
                        fvi.FileMinorPart,
                        fvi.FileBuildPart))
    End Sub

    ''' <summary>
    ''' Uses ProcessID; the remaining two arguments are always empty strings.
    ''' </summary>
    Public Sub Connect()
        '  Connect to the appropriate server with the login we just created.
        m_oAscent.Connect(m_nPid, "", "")
    End Sub

#Region "Dispose Methods"
    Private disposedValue As Boolean = False

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                If m_oAscent IsNot Nothing Then
                    Try
                        ' Disconnect errors are ignored, so the COM object is still released.
                        m_oAscent.Disconnect()
                    Catch
                    End Try

                    ' The session must not be used after this, since every wrapper reference is
                    ' dropped.
                    If Marshal.IsComObject(m_oAscent) Then Marshal.FinalReleaseComObject(m_oAscent)
                End If
            End If
        End If

        ' Set whether or not disposing is true, so later calls do nothing.
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region
End Class
