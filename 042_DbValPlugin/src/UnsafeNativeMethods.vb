''' <summary>
''' The window that dialogs are shown over.
''' </summary>
Friend NotInheritable Class UnsafeNativeMethods
    ''' <summary>The application's active window; Nothing when none of its windows is active.</summary>
    Public Shared Function GetActiveWindow() As IWin32Window
        Return Form.ActiveForm
    End Function
End Class
