''' <summary>
''' Shows (or, for an unattended run, drops) a message for the user; the program sets
''' Utilities.DisplayMessage to the one that fits its run.
''' </summary>
Public Delegate Sub DisplayMessageDelegate(ByVal message As String, ByVal icon As MessageBoxIcon)
