Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports Galtarix.RENLETEC.Error
Imports System.Reflection

Module clsAscentMsg

    'Declare PostMessage function                                    
    Private Declare Unicode Sub PostMessage Lib "user32" (ByVal hwnd As Integer, _
                                                          ByVal msg As Integer, ByVal wp As Integer, ByVal lp As Integer)

    ''' <summary>
    ''' Posts an event to the parent window in the Capture Batch Manager
    ''' 
    ''' -W[Win_Num] -M[Msg_Num] Ex. (-W986 -M9824) - Win = Window Handle, 
    '''                              - Msg=Message Handle
    ''' </summary>
    Public Sub Post()
        ' The handle and message number stay 0 when their switch is absent.
        Dim window, lparam As Integer
        Dim msg, wparam As Integer
        Dim m As Match


        'Get the Window's handle... W stands for Window Handle 
        m = Regex.Match(Command(), "[-/]w:?(?<window>\d+)\b", _
                  RegexOptions.IgnoreCase)
        If m.Success Then
            ' Values beyond Int32 throw OverflowException, which is not caught here.
            window = Integer.Parse(m.Groups("window").Value)
        End If


        'Get the Message's handle... M stands for Message Handle
        m = Regex.Match(Command(), "[-/]m:?(?<message>\d+)\b", _
                  RegexOptions.IgnoreCase)
        If m.Success Then
            msg = Integer.Parse(m.Groups("message").Value)
        End If


        'Tell Windows to send the message
        If Not (window = 0) Then
            wparam = 0
            lparam = 0
            ' PostMessage returns without waiting, and any failure goes unreported.
            PostMessage(window, msg, wparam, lparam)
        End If

    End Sub

End Module
