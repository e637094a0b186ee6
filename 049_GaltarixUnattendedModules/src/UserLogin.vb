Imports Galtarix.PFCapture
Imports System.Text.RegularExpressions

''' <summary>
''' Credentials come from the command line at construction. Login validates them and then checks the
''' capture right for one module.
''' </summary>
Public Class UserLogin
    Implements IDisposable

#Region " Declaration "
    Private m_strUserID As String ' User ID
    Private m_strUserPwd As String ' User password
    Private m_oUserProfile As ProfileCapture
    Private m_bDisposedValue As Boolean = False
#End Region

#Region " Properties "


    'Get the login identification.
    Public ReadOnly Property UserID() As String
        Get
            Return m_strUserID
        End Get
    End Property

    'Get the password.
    Public ReadOnly Property UserPassword() As String
        Get
            Return m_strUserPwd
        End Get
    End Property

    ' Returns boolean indicating whether the login contains a userID
    Public ReadOnly Property HasLoginID() As Boolean
        Get
            Return Not String.IsNullOrEmpty(UserID)
        End Get
    End Property

#End Region

#Region " Constructor "
    'Constructor
    Public Sub New()
        Dim newMatch As Match
        ' Use the command line syntax to extract the userid and password.
        newMatch = Regex.Match(Command(), "[/-]u:(?:""(?<userid>[^""]*)""|(?<userid>\S+))", RegexOptions.IgnoreCase)
        m_strUserID = newMatch.Groups("userid").Value
        ' The password is parsed the same way, with /p: or -p:.
        newMatch = Regex.Match(Command(), "[/-]p:(?:""(?<password>[^""]*)""|(?<password>\S+))", RegexOptions.IgnoreCase)
        m_strUserPwd = newMatch.Groups("password").Value
    End Sub
#End Region

#Region " Public Functions "
    'Login using the user ID/password and check capture right.
    Public Sub Login(ByVal nModuleID As Short, ByVal oSession As AscentSession, _
            ByVal bSharedUserProfile As Boolean, _
            ByVal bEnableSingleSignOn As Boolean, _
            ByVal bShowDlg As Boolean)

        ' Create the user profile object.
        Initialize(bSharedUserProfile, bEnableSingleSignOn)

        ' Validate the user ID and password from the command line.
        If Not m_oUserProfile.ValidateUser(bShowDlg, UserID, UserPassword) Then

            ' Failed to login.
            If m_oUserProfile.CanceledByUser Then
                ' Cancelling is reported separately from a rejected login, so callers can tell the
                ' two apart.
                Throw (New LoginCancelledException())
            Else
                Throw (New LoginFailException())
            End If
        End If
        ' Make sure the login user has batch capture right.
        If Not m_oUserProfile.HasRight(TableType.PFRIGHTS_RTCAPT, nModuleID.ToString()) Then
            ' Reached only after validation succeeds. The right is looked up with the module ID as
            ' text, e.g. 5 becomes "5".
            Throw (New UserRightMissingException())
        End If
    End Sub
#End Region

#Region " Private Functions "
    'Initialize the user profile object.
    Private Sub Initialize(ByRef bSharedUserProfile As Boolean, ByRef bEnableSingleSignOn As Boolean)
        ' Initialize the user profile handle.
        m_oUserProfile = New ProfileCapture()
        m_oUserProfile.SharedUserProfileModel = bSharedUserProfile
        m_oUserProfile.EnableSingleSignOn = bEnableSingleSignOn
        ' Create the user profile object.
        m_oUserProfile.InitProfileCapture()
    End Sub

#End Region
#Region "IDisposable Support"
    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' The profile exists only after Login has run, so it may still be Nothing here.
        If Not Me.m_bDisposedValue Then
            If disposing Then
                If m_oUserProfile IsNot Nothing Then
                    m_oUserProfile.Dispose()
                End If
            End If
        End If
        ' Set even when not disposing, so later calls do nothing.
        Me.m_bDisposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
