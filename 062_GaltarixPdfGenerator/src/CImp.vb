Imports System.Drawing.Imaging
Imports System.IO
Imports Galtarix.Ascent
Imports Galtarix.UnattendedModules
Imports PdfSharp.Drawing
Imports PdfSharp.Pdf

''' <summary>
''' Makes the PDF files of the batches that wait for the module, over one session: each document
''' of a batch becomes one PDF file, a page for each of its page images at the image's size, in the
''' batch's image folder (&lt;image folder of the batch class&gt;\&lt;BatchID as 8 hex digits&gt;\&lt;DocID
''' as 8 hex digits&gt;.pdf), and the batch is closed. A document whose PDF file cannot be made is
''' logged and the batch goes on. Each document checks for a cancel, which leaves the batch waiting.
''' </summary>
Friend Class CImp

    Private m_oSession As Session
    Private m_bCancel As Boolean

    ''' <summary>The PDF Generator module's process ID, by which the capture system hands it batches.</summary>
    Public ReadOnly Property Pid() As Short
        Get
            Return 8
        End Get
    End Property

    Public Sub Create(ByVal oSession As AscentSession)
        m_oSession = oSession.Session
    End Sub

    Public Sub Cancel()
        m_bCancel = True
    End Sub

    ''' <summary>True when a batch was done without a cancel, so that the caller looks for the next.</summary>
    Public Function StartNextBatch() As Boolean
        Dim oBatch As Batch = m_oSession.OpenNextBatch()
        If oBatch Is Nothing Then
            Return False
        End If
        Try
            With ApplicationState.Instance
                .BatchName = oBatch.Name
                .BatchClass = oBatch.BatchClass.Name
                .DocumentTotal = oBatch.DocumentCount
                .PageTotal = oBatch.TotalDocumentPageCount
            End With
            SetBatch(oBatch)
            My.Application.Log.WriteEntry(String.Format("{0}, {1} ""{2}"", {3} ""{4}""", My.Resources.strBatchOpened, My.Resources.strBatchName, oBatch.Name, My.Resources.strClass, oBatch.BatchClass.Name))

            Dim strFolder As String = Path.Combine(oBatch.BatchClass.ImageDir, oBatch.Id.ToString("X8"))
            Dim nPages As Integer = 0
            For Each oDocument As KCDocument In oBatch.Documents
                If CheckEvents() Then
                    Return False
                End If
                ApplicationState.Instance.DocumentCount = oDocument.Index
                Dim strFile As String = Path.Combine(strFolder, oDocument.Id.ToString("X8") & ".pdf")
                Try
                    Using oPdf As New PdfDocument
                        ' Under Mono the library's deflate streams end unfinished: the pages' drawing is kept plain.
                        oPdf.Options.CompressContentStreams = False
                        For Each strImage As String In oDocument.ImageFiles
                            AddPage(oPdf, strImage)
                        Next
                        Directory.CreateDirectory(strFolder)
                        oPdf.Save(strFile)
                    End Using
                    My.Application.Log.WriteEntry(String.Format("{0} #{1}: {2}", My.Resources.strDocumentGenerated, oDocument.Index, strFile))
                Catch ex As Exception
                    My.Application.Log.WriteEntry(String.Format("{0}#{1}: {2}", My.Resources.strGeneralError, oDocument.Index, ex.Message), TraceEventType.Error)
                End Try
                nPages += oDocument.PageCount
                ApplicationState.Instance.PageCount = nPages
            Next

            oBatch.Close()
            My.Application.Log.WriteEntry(My.Resources.strBatchClosed)
            Return Not CheckEvents()
        Finally
            SetBatch(Nothing)
            ResetBatch()
        End Try
    End Function

    ''' <summary>
    ''' A page of the image's size (from its resolution) that the image fills; any image file that
    ''' GDI+ reads, stored as JPEG (the library's deflated images end unfinished under Mono).
    ''' </summary>
    Private Shared Sub AddPage(ByVal oPdf As PdfDocument, ByVal strImage As String)
        Using oBitmap As Image = Image.FromFile(strImage), oJpeg As New MemoryStream
            oBitmap.Save(oJpeg, ImageFormat.Jpeg)
            oJpeg.Position = 0
            Using oImage As XImage = XImage.FromStream(oJpeg)
                Dim oPage As PdfPage = oPdf.AddPage()
                ' An image that names no resolution is taken at 96 dpi, as GDI+ on Windows gives it (Mono's gives 0).
                oPage.Width = XUnit.FromInch(oBitmap.Width / If(oBitmap.HorizontalResolution > 0, oBitmap.HorizontalResolution, 96))
                oPage.Height = XUnit.FromInch(oBitmap.Height / If(oBitmap.VerticalResolution > 0, oBitmap.VerticalResolution, 96))
                Using oGraphics As XGraphics = XGraphics.FromPdfPage(oPage)
                    oGraphics.DrawImage(oImage, 0, 0, oPage.Width.Point, oPage.Height.Point)
                End Using
            End Using
        End Using
    End Sub

    ''' <summary>Ties the log list's listener to the open batch (its log file); Nothing detaches it.</summary>
    Private Sub SetBatch(ByVal oBatch As Batch)
        For Each oListener As ListLogTraceListener In My.Application.Log.TraceSource.Listeners.OfType(Of ListLogTraceListener)()
            oListener.Batch = oBatch
        Next
    End Sub

    Private Sub ResetBatch()
        With ApplicationState.Instance
            .BatchClass = String.Empty
            .BatchName = String.Empty
            .PageCount = 0
            .PageTotal = 0
            .DocumentCount = 0
            .DocumentTotal = 0
        End With
    End Sub

    ''' <summary>Lets the window handle its messages (a cancel among them); True when cancelled.</summary>
    Private Function CheckEvents() As Boolean
        If AppStateHolder.AllowDoEvents Then
            Application.DoEvents()
        End If
        Return m_bCancel
    End Function
End Class
