''' <summary>
''' The program's command-line options: a dash and a letter, in either case, with the option's
''' parameter after the letter or as the next argument (-B12, -W 4711).
''' </summary>
Friend Class clsCmdLine
    Private ReadOnly m_astrArgs As String() = Environment.GetCommandLineArgs().Skip(1).ToArray()

    Public Function IsOption(ByVal strOption As String) As Boolean
        Return Find(strOption) >= 0
    End Function

    ''' <summary>The option's parameter; "" when the option has none or is not given.</summary>
    Public Function GetOptionParameter(ByVal strOption As String) As String
        Dim i As Integer = Find(strOption)
        If i < 0 Then Return ""
        If m_astrArgs(i).Length > 2 Then Return m_astrArgs(i).Substring(2)
        If i + 1 < m_astrArgs.Length AndAlso Not IsSwitch(m_astrArgs(i + 1)) Then Return m_astrArgs(i + 1)
        Return ""
    End Function

    Private Function Find(ByVal strOption As String) As Integer
        Return Array.FindIndex(m_astrArgs, Function(a) IsSwitch(a) AndAlso String.Compare(a.Substring(1, 1), strOption, True) = 0)
    End Function

    Private Shared Function IsSwitch(ByVal strArg As String) As Boolean
        Return strArg.Length >= 2 AndAlso strArg(0) = "-"c
    End Function
End Class
