' Reads the user's chosen application look from the current-user registry and maps a theme ID to
' background colours for menus, forms and the status bar. GetThemeID yields an ID that the three
' colour functions accept; each returns a VB RGB integer and falls back to the Blue theme colour
' for any unknown ID. WM_THEME_CHANGED_NAME gives windows a shared name for theme change notices.
Option Strict On

Imports System
Imports Microsoft.Win32

Public Class ThemeInfo
    'Theme Consts
    Public Const XP_THEME As Integer = 0
    Public Const BLUE_THEME As Integer = 1
    Public Const BLACK_THEME As Integer = 2
    Public Const SILVER_THEME As Integer = 3
    Public Const AQUA_THEME As Integer = 4

    'window message name for theme change
    Public Const WM_THEME_CHANGED_NAME As String = "GaltarixCapture.ThemeChanged"

    'Registry items for app theme
    Private Const REGKEY_APP_THEME_BASE_PATH As String = "Software\\Galtarix Image Products\\Workflow Independent Capture\\"
    Private Const REGKEY_APP_THEME As String = "ApplicationLook"

    Public Shared Function GetThemeID() As Integer
        Dim oRegKey As RegistryKey
        Dim nThemeID As Integer

        ' Opened read-only; when the key is missing the XP default set below is returned.
        oRegKey = Registry.CurrentUser.OpenSubKey(REGKEY_APP_THEME_BASE_PATH, False)
        nThemeID = XP_THEME

        If oRegKey IsNot Nothing Then
            ' GetValue returns the XP default when the value name is absent, and CInt takes
            ' whatever number was stored, so an ID outside 0 to 4 passes through and lands in Case
            ' Else of the colour functions.
            nThemeID = CInt(oRegKey.GetValue(REGKEY_APP_THEME, XP_THEME))
            oRegKey.Close()
        End If

        Return nThemeID

    End Function

    Public Shared Function GetMenuBackground(ByVal nThemeID As Integer) As Integer
        ' RGB Value placeholder
        Dim rgb As Integer

        ' Information.RGB puts red in the low byte, so RGB(191, 219, 255) = 191 + 219*256 +
        ' 255*65536 = 16767935.
        Select Case nThemeID
            Case XP_THEME
                ' XP Theme ?
                rgb = Information.RGB(236, 233, 216)

            Case BLUE_THEME
                ' Blue Theme
                rgb = Information.RGB(191, 219, 255)

            Case BLACK_THEME
                ' Black Theme
                rgb = Information.RGB(83, 83, 83)

            Case SILVER_THEME
                ' Silver Theme
                rgb = Information.RGB(208, 212, 221)

            Case AQUA_THEME
                ' Aqua Theme
                rgb = Information.RGB(196, 202, 217)

            ' Unknown IDs get the same colour as BLUE_THEME.
            Case Else
                ' default color
                rgb = Information.RGB(191, 219, 255)

        End Select

        Return rgb

    End Function

    Public Shared Function GetFormBackground(ByVal nThemeID As Integer) As Integer
        ' RGB Value placeholder
        Dim rgb As Integer

        Select Case nThemeID
            ' XP and Aqua use the same colour here as in GetMenuBackground.
            Case XP_THEME
                ' XP Theme ?
                rgb = Information.RGB(236, 233, 216)

            Case BLUE_THEME
                ' Blue Theme
                rgb = Information.RGB(213, 228, 242)

            Case BLACK_THEME
                ' Black Theme
                rgb = Information.RGB(235, 235, 235)

            Case SILVER_THEME
                ' Silver Theme
                rgb = Information.RGB(233, 238, 247)

            Case AQUA_THEME
                ' Aqua Theme
                rgb = Information.RGB(196, 202, 217)

            ' Like the menu colour, the fallback matches the Blue theme.
            Case Else
                ' default color
                rgb = Information.RGB(213, 228, 242)

        End Select

        Return rgb

    End Function

    Public Shared Function GetStatusBarBackground(ByVal nThemeID As Integer) As Integer
        ' RGB Value placeholder
        Dim rgb As Integer

        Select Case nThemeID
            ' XP keeps one colour across menu, form and status bar.
            Case XP_THEME
                ' XP Theme ?
                rgb = Information.RGB(236, 233, 216)

            Case BLUE_THEME
                ' Blue Theme
                rgb = Information.RGB(179, 208, 245)

            Case BLACK_THEME
                ' Black Theme
                rgb = Information.RGB(47, 47, 47)

            Case SILVER_THEME
                ' Silver Theme
                rgb = Information.RGB(170, 176, 183)

            Case AQUA_THEME
                ' Aqua Theme
                rgb = Information.RGB(192, 200, 219)

            ' Falls back to the Blue theme's status bar colour.
            Case Else
                ' default color
                rgb = Information.RGB(179, 208, 245)

        End Select

        Return rgb

    End Function


End Class
