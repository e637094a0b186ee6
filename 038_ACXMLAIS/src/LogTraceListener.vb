Option Explicit On
Imports System.IO
Imports System.Diagnostics
Imports System.Text.RegularExpressions

''' <summary>
''' Writes log entries to file.
''' </summary>
''' <remarks>
''' LogTraceListener provides a default trace listener for the 
''' ACXMLAIS_VB project.  The trace listener implements the 
''' standard Write and WriteLine methods to direct tracing information
''' to a log file.
''' <para>
''' You can control the name of the log file in one of two ways:
''' </para>
''' <list type="number">
''' <item>Specify /LogMonthly on the command line</item>
''' <item>Specify /l, then the file name, on the command line</item>
''' </list>
''' </remarks>
Public Class LogTraceListener
    Inherits TraceListener

    ''' <summary>
    ''' This default file is used when neither /LogMonthly nor /l is given, or when the
    ''' parameterless constructor is used.
    ''' </summary>
    Private m_strFileName As String = "C:\ACXMLAIL.TXT"
    ''' <summary>
    ''' Created on first access to TextWriter. It stays Nothing until then, and also while
    ''' opening the file keeps failing.
    ''' </summary>
    Private m_oTextWriter As TextWriter
    ''' <summary>
    ''' Set after the first date stamp, so each listener instance writes it only once.
    ''' </summary>
    Private m_bIsWritten As Boolean = False

    ''' <summary>
    ''' Creates a new instance of the LogTraceListener class.
    ''' </summary>
    Public Sub New()
        ' This constructor skips ParseCommandLine, so it always logs to the default file.
        MyBase.new()
    End Sub

    ''' <summary>
    ''' Creates a new instance of the LogTraceListener class, using the
    ''' specified name as the name of the trace listener.
    ''' </summary>
    ''' <param name="strName">The name of the new instance.</param>
    ''' <remarks>
    ''' When you create a LogTraceListener, you can optionally specify
    ''' the name of a log file.  If you do not specify a name, or you 
    ''' specify an Empty name, a default log file name is used.
    ''' <para>
    ''' Before creating the new LogTraceListener, the method calls the 
    ''' base class method TraceListener.New to initialize the trace 
    ''' listener and set the name of the listener.
    ''' </para>
    ''' <para>
    ''' Then the new listener parses the command line for supported 
    ''' options (see ParseCommandLine).  If an option is specified, the
    ''' new listener uses the specified log file name; the file itself
    ''' is created when it is first written (see CreateTextWriter).
    ''' </para>
    ''' </remarks>
    Public Sub New(ByVal strName As String)
        MyBase.New(strName)
        ' Interaction.Command returns the arguments without the program path. Options are
        ' matched anywhere in that string.
        ParseCommandLine(Interaction.Command())
    End Sub

    ''' <summary>
    ''' Writes a trace message to the log file.
    ''' </summary>
    ''' <param name="oEventCache">
    ''' The cache of trace data and events for the current thread.
    ''' </param>
    ''' <param name="strSource">
    ''' The name of the source that is creating the trace message.
    ''' </param>
    ''' <param name="oEventType">
    ''' One of the EventType values that specifies the type of event 
    ''' that has caused the trace.
    ''' </param>
    ''' <param name="nID">
    ''' A number that identifies this type of trace message.
    ''' </param>
    ''' <param name="strMessage">The message to display.</param>
    ''' <remarks>
    ''' The method calls the WriteLine method to Write the contents of
    ''' Message to the log file.
    ''' </remarks>
    Public Overrides Sub TraceEvent(ByVal oEventCache As TraceEventCache, ByVal strSource As String, _
        ByVal oEventType As TraceEventType, ByVal nID As Integer, ByVal strMessage As String)

        ' Source, event type and id are dropped. Only the message goes through WriteLine,
        ' which adds the date stamp and time prefix.
        Me.WriteLine(strMessage)
    End Sub

    ''' <summary>
    ''' Writes a Message to the log file.
    ''' </summary>
    ''' <param name="strMessage">The message to display.</param>
    ''' <remarks>
    ''' The method calls the TextWriter.Write method to do the actual
    ''' writing of the message.
    ''' </remarks>
    Public Overrides Sub Write(ByVal strMessage As String)
        ' Writes raw text, with no date stamp and no time prefix. The first access to
        ' TextWriter may throw OpenLogFileException.
        TextWriter.Write(strMessage)
    End Sub

    ''' <summary>
    ''' Formats the specified Message and writes it to the log file.
    ''' </summary>
    ''' <param name="strMessage">The message to display.</param>
    ''' <remarks>
    ''' The method writes the date stamp if needed, prefixes the log entry
    ''' with the current time and writes the log entry.
    ''' </remarks>
    Public Overrides Sub WriteLine(ByVal strMessage As String)
        Dim strFormattedMessage As String

        ' Must run before the entry, so the blank line and date come ahead of this instance's
        ' first timed line.
        Me.WriteDateStamp()
        strFormattedMessage = Me.FormatMessage(strMessage)
        TextWriter.WriteLine(strFormattedMessage)
    End Sub

    ''' <summary>
    ''' Releases the unmanaged resources used by the LogTraceListener 
    ''' and optionally releases the managed resources
    ''' </summary>
    ''' <param name="bIsDisposing">
    ''' True releases both managed and unmanaged resources;
    ''' False releases only unmanaged resources.</param>
    Protected Overrides Sub Dispose(ByVal bIsDisposing As Boolean)
        If bIsDisposing Then
            If m_oTextWriter IsNot Nothing Then
                ' Disposing the StreamWriter also closes the FileStream it wraps.
                m_oTextWriter.Dispose()
            End If
        End If

        MyBase.Dispose(bIsDisposing)
    End Sub

    ''' <summary>
    ''' Gets or sets the writer used for the log file.
    ''' </summary>
    ''' <value>The writer used for the log file.</value>
    ''' <remarks>
    ''' If no writer exists yet, the property creates one
    ''' (see CreateTextWriter).
    ''' </remarks>
    Protected Property TextWriter() As TextWriter
        Get
            ' A failed CreateTextWriter leaves the field Nothing, so the next access tries to
            ' open the file again.
            If m_oTextWriter Is Nothing Then
                Me.CreateTextWriter()
            End If

            Return m_oTextWriter
        End Get
        Set(ByVal Value As TextWriter)
            m_oTextWriter = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets the fully qualified name of the log file.
    ''' </summary>
    ''' <value>A fully qualified log file name.</value>
    ''' <remarks>
    ''' If no log file name is specified, the property returns the 
    ''' default name.
    ''' </remarks>
    Protected ReadOnly Property FileName() As String
        Get
            Return m_strFileName
        End Get
    End Property

    ''' <summary>
    ''' Creates a TextWriter object to use as the text writer.
    ''' </summary>
    ''' <remarks>
    ''' CreateTextWriter creates a TextWriter and appends its 
    ''' output to the log file specified by FileName.  If the
    ''' file is located in a directory, the method also creates 
    ''' the specified directory as needed.
    ''' <para>
    ''' If the log file cannot be opened, the method throws an 
    ''' OpenLogFileException.
    ''' </para>
    ''' </remarks>
    Protected Sub CreateTextWriter()
        ' Stays empty on success. Any text here means the file could not be opened.
        Dim strErrorMessage As String = String.Empty
        Dim oFileInfo As FileInfo
        Dim oFileStream As FileStream
        Dim oStreamWriter As StreamWriter

        Try
            oFileInfo = New FileInfo(Me.FileName)

            ' For C:\Logs\XML_yyMM.txt the folder is C:\Logs. A bare /LogMonthly makes this
            ' C:\ACXMLAIL, which is created here if absent.
            If Not Directory.Exists(oFileInfo.DirectoryName) Then
                Directory.CreateDirectory(oFileInfo.DirectoryName)
            End If

            ' Append keeps entries from earlier runs. FileShare.ReadWrite lets other processes
            ' open the file while this listener holds it.
            oFileStream = New FileStream(Me.FileName, _
                FileMode.Append, FileAccess.Write, FileShare.ReadWrite, _
                4096, FileOptions.None)
            ' Writes UTF-16 text. The byte order mark is written only when the file is empty,
            ' because an appending stream starts past position 0.
            oStreamWriter = New StreamWriter(oFileStream, System.Text.Encoding.Unicode)
            ' Flushes after every write, so each entry reaches the file without waiting for
            ' Dispose.
            oStreamWriter.AutoFlush = True

            m_oTextWriter = oStreamWriter

        Catch oIOException As IOException
            ' IOException is itself a SystemException, and both handlers build the same
            ' message from the file name.
            strErrorMessage = String.Format(My.Resources.str9016, _
                Me.FileName)

        Catch oSystemException As System.SystemException
            strErrorMessage = String.Format(My.Resources.str9016, _
                Me.FileName)

        End Try

        ' The throw sits after the Try block, so the handlers above never catch it.
        If Not strErrorMessage.Equals(String.Empty) Then
            Throw New OpenLogFileException(strErrorMessage)
        End If
    End Sub

    ''' <summary>
    ''' Writes the date stamp to the log file before the first entry
    ''' written by this listener.
    ''' </summary>
    ''' <remarks>
    ''' WriteDateStamp writes an empty line and the current date
    ''' the first time it is called.
    ''' </remarks>
    Protected Sub WriteDateStamp()
        ' Runs once per instance. The date uses the current culture's short date format.
        If Not m_bIsWritten Then
            Me.TextWriter.WriteLine()

            Dim strDateStamp As String
            strDateStamp = Date.Today.ToShortDateString
            Me.TextWriter.WriteLine(strDateStamp)

            m_bIsWritten = True
        End If
    End Sub

    ''' <summary>
    ''' Formats a Message to include a Summary if the message starts with
    ''' DefaultSource.
    ''' </summary>
    ''' <param name="strMessage">Message to be formatted.</param>
    ''' <returns>Formatted string.</returns>
    ''' <remarks>
    ''' FormatMessage prefixes the message, or for DefaultSource 
    ''' messages its summary tokens, with the current time.
    ''' </remarks>
    Protected Function FormatMessage(ByVal strMessage As String) As String
        Dim strSummary As String
        Dim strTime As String
        Dim strFormattedMessage As String
        Dim arrstrTokens As String()

        ' DefaultSource messages need at least four tab-separated fields, or the token
        ' indexing below throws.
        If strMessage.StartsWith("DefaultSource") Then
            arrstrTokens = strMessage.Split(vbTab)
            ' Example: "DefaultSource<tab>A<tab>B<tab>C" gives the summary "A C". Fields 0 and
            ' 2 are dropped.
            strSummary = String.Format("{0} {1}", _
                         arrstrTokens(1), _
                         arrstrTokens(3))
        Else
            strSummary = strMessage
        End If

        ' Uses the current culture's long time format, so the layout follows the machine's
        ' settings.
        strTime = Date.Now.ToLongTimeString

        strFormattedMessage = String.Format("{0}{1}{2}", _
                                            strTime, _
                                            vbTab, _
                                            strSummary)

        Return strFormattedMessage
    End Function

    ''' <summary>
    ''' Parses the command line for the log file name.
    ''' </summary>
    ''' <param name="strCommandLine">The command line string.</param>
    ''' <remarks>
    ''' ParseCommandLine calls private parsing methods to parse the 
    ''' command line for the name of the log file.  If no valid file 
    ''' name is specified, the default file name is used instead.
    ''' <para>
    ''' The log file name may be specified using two options:
    ''' </para>
    ''' <list type="bullet">
    ''' <item>/logmonthly[filepath] - creates a different log file every month.</item>
    ''' <item>/l[filename] - Provides the full file name for the log file.</item></list>
    '''   <para>
    ''' The default log file name is stored in the  FileName property.
    ''' </para> 
    ''' </remarks>
    Protected Sub ParseCommandLine(ByVal strCommandLine As String)
        ' Parse the /LogMonthly parameter.
        Dim bIsParsed = ParseLogMonthly(strCommandLine)

        ' /LogMonthly must be tried first. The /l pattern has no word boundary, so on
        ' "/logmonthly" it would match "/l" and take "ogmonthly" as the file name. If both
        ' options are given, /LogMonthly wins.
        If Not bIsParsed Then
            ParseLogFileName(strCommandLine)
        End If
    End Sub

    ''' <summary>
    ''' Parses the /LogMonthly[:directory] command line and sets the 
    ''' name of the log file.
    ''' </summary>
    ''' <param name="strCommandLine">The command line to parse.</param>
    ''' <returns>
    ''' True if the /LogMonthly parameter is specified on the command line; 
    ''' otherwise, false.
    ''' </returns>
    ''' <remarks>
    ''' ParseLogMonthly is called by ParseCommandLine to check for the 
    ''' /LogMonthly parameter.  This parameter has the following syntax:
    ''' <para>
    '''      /LogMonthly[:directory]
    ''' </para>
    ''' <para>
    ''' If the directory is not provided, a default directory is used.
    ''' </para>
    ''' <para>
    ''' The log file is placed in the directory and named XML_yymm.txt,
    ''' where yymm is the year and month.
    ''' </para>
    ''' <para>
    ''' The format of the command line option has the following two forms:
    ''' </para>
    ''' <list type="bullet">
    ''' <item>/LogMonthly (uses default directory)</item>
    ''' <item>/LogMonthly:DirectoryPath (directory is explicit)</item>
    ''' </list>
    ''' </remarks>
    Protected Function ParseLogMonthly(ByVal strCommandLine As String) As Boolean
        Dim bIsParsed = False
        Dim strDirectory = ParseCommandLineOption(strCommandLine, "logmonthly")
        If Not strDirectory Is Nothing Then
            ' Two-digit year then two-digit month. The name is fixed when the listener is
            ' constructed, not on each write, so a long run keeps one file across a month
            ' change.
            Dim strLogMonthly As String = Date.Today.ToString("yyMM")
            ' Example: /LogMonthly:D:\Logs gives D:\Logs\XML_yyMM.txt.
            m_strFileName = String.Format("{0}\XML_{1}.txt", strDirectory, strLogMonthly)
            bIsParsed = True
        End If

        Return bIsParsed
    End Function


    ''' <summary>
    ''' Parses the /L[filename] command line and sets the name of the 
    ''' log file.
    ''' </summary>
    ''' <param name="strCommandLine">The command line to parse.</param>
    ''' <returns>
    '''   <c>true</c>
    '''   if the log file name is found in strCommandLine; otherwise, <c>false</c>.
    ''' </returns>
    ''' <remarks>
    ''' ParseLogFileName calls ParseCommandLineOption to check for the 
    ''' /l parameter, which has the following syntax:
    ''' <para>
    '''      /l[:filename]
    ''' </para>
    ''' <para>
    ''' If the filename is not provided, a default file path is used.
    ''' </para>
    ''' </remarks>
    Protected Function ParseLogFileName(ByVal strCommandLine As String) As Boolean
        Dim bIsParsed = False

        Dim strLogFileName As String = Me.ParseCommandLineOption( _
            strCommandLine, "l")
        If Not strLogFileName Is Nothing Then
            ' A bare /l makes the file name C:\ACXMLAIL itself, with no extension.
            m_strFileName = strLogFileName
            bIsParsed = True
        End If

        Return bIsParsed
    End Function

    ''' <summary>
    ''' Provides generic command line option parsing.
    ''' </summary>
    ''' <param name="strCommandLine">The command line to parse.</param>
    ''' <param name="strOption">The option to parse.</param>
    ''' <returns>The value of the option.</returns>
    ''' <remarks>
    ''' ParseCommandLineOption parses a command line for a specified 
    ''' option and returns the value of that option.  The strOption 
    ''' parameter specifies the option to parse.
    ''' <para>
    ''' If the option is not found, ParseCommandLineOption returns Nothing.
    ''' If the option is specified without a value, it returns a default
    ''' path.  If a value is specified, it returns the value.
    ''' </para>
    ''' </remarks>
    Protected Function ParseCommandLineOption(ByVal strCommandLine As String, _
        ByVal strOption As String) As String
        Dim strValue As String = Nothing

        Dim strPattern As String
        ' Accepts / or -, an optional colon, then either a quoted value, which may contain
        ' spaces, or text up to the next space. Example: /l:"C:\My Logs\a.txt" yields C:\My
        ' Logs\a.txt. Matching ignores case.
        strPattern = String.Format("(?<!\S)[/-]{0}:?(""(?<parameter>.*?)""|(?<parameter>[^ ]*))", strOption)
        Dim oRegex As Regex
        oRegex = New Regex(strPattern, RegexOptions.IgnoreCase)
        Dim oMatch As Match
        ' Only the first occurrence counts, and later repeats of the option are ignored.
        oMatch = oRegex.Match(strCommandLine)
        If oMatch.Success Then
            Dim oGroup As Group = oMatch.Groups("parameter")
            strValue = oGroup.Value
            ' An empty value, from a bare option or empty quotes, is replaced by C:\ACXMLAIL.
            ' Callers use the result as either a folder or a file name.
            If strValue = String.Empty Then
                strValue = "C:\ACXMLAIL"
            End If
        End If

        Return strValue
    End Function
End Class
