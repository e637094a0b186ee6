Imports ACXMLAIS

''' <summary>
''' Does 009's part for the XML import processor (038) without the connector's window, service and
''' licence request: the processor reads its own switches (/f:file) from this command line, and
''' DoProcessFiles runs until no batch is left. Each event prints one line; exit code 1 when the
''' processor gave its final message (nothing to import from).
''' </summary>
Module Program
    Private WithEvents m_oProcessor As clsXMLFileProcessor
    Private m_nExitCode As Integer

    Function Main() As Integer
        m_oProcessor = New clsXMLFileProcessor
        Using m_oProcessor
            m_oProcessor.PreProcessCommandLine()
            While m_oProcessor.DoProcessFiles()
            End While
        End Using
        Return m_nExitCode
    End Function

    Private Sub OnCachingFile(ByVal lCurrent As Integer, ByVal lMax As Integer, ByRef bCancel As Boolean) Handles m_oProcessor.CachingFile
        Console.WriteLine("Caching file {0} of {1}", lCurrent, lMax)
    End Sub

    Private Sub OnDisplayFinalMessage(ByVal strMsg As String) Handles m_oProcessor.DisplayFinalMessage
        Console.WriteLine(strMsg)
        m_nExitCode = 1
    End Sub

    Private Sub OnDisplayMessage(ByVal strMsg As String, ByRef bCancel As Boolean) Handles m_oProcessor.DisplayMessage
        Console.WriteLine(strMsg)
    End Sub

    Private Sub OnProcessingBatch(ByVal strBatchName As String, ByVal strBatchClassName As String, ByRef bCancel As Boolean) Handles m_oProcessor.ProcessingBatch
        Console.WriteLine("Batch {0} ({1})", strBatchName, strBatchClassName)
    End Sub

    Private Sub OnProcessingFile(ByVal lCurrent As Integer, ByVal lMax As Integer, ByRef bCancel As Boolean) Handles m_oProcessor.ProcessingFile
        Console.WriteLine("Page file {0} of {1}", lCurrent, lMax)
    End Sub
End Module
