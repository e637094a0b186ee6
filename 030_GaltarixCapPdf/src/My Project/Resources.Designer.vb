Option Strict On
Option Explicit On

Namespace My.Resources

    ''' <summary>The setup's strings (Resources.resx).</summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("Galtarix.CapPdf.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property strTitle() As String
            Get
                Return ResourceManager.GetString("strTitle")
            End Get
        End Property

        Friend ReadOnly Property strSubject() As String
            Get
                Return ResourceManager.GetString("strSubject")
            End Get
        End Property

        Friend ReadOnly Property strAuthor() As String
            Get
                Return ResourceManager.GetString("strAuthor")
            End Get
        End Property

        Friend ReadOnly Property strKeywords() As String
            Get
                Return ResourceManager.GetString("strKeywords")
            End Get
        End Property

        Friend ReadOnly Property strWorkgroupHubMissing() As String
            Get
                Return ResourceManager.GetString("strWorkgroupHubMissing")
            End Get
        End Property

        Friend ReadOnly Property strLocationOfAcrobatHub() As String
            Get
                Return ResourceManager.GetString("strLocationOfAcrobatHub")
            End Get
        End Property

        Friend ReadOnly Property strLocationOfAcrobatFolder() As String
            Get
                Return ResourceManager.GetString("strLocationOfAcrobatFolder")
            End Get
        End Property
    End Module
End Namespace
