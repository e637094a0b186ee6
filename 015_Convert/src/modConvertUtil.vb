''' <summary>
''' Builds the file path of a batch's database from the batch ID.
''' </summary>
Friend Module modConvertUtil

    Private Const THIS_FILE As String = "modConvertUtil"
    ' standard sub-directory names.
    Private Const cm_strBatchDB As String = "BatchDB\"
    Private Const cm_strCatalog As String = "Catalog\"

    ''' <summary>
    ''' Hex$ does not pad, so eight zeros are prefixed and the rightmost eight kept; for example, 26
    ''' gives 0000001A.
    ''' </summary>
    Public Function HexBatchNumber(ByVal lBatchID As Integer) As String

        ' return hex batch number in 8-digit format.

        HexBatchNumber = Right$("00000000" & Hex$(lBatchID), 8)
    End Function

    ''' <summary>
    ''' strACPath must already end with a backslash, because "BatchDB\" is appended directly.
    ''' </summary>
    Public Function GetBatchDBPath(ByVal strACPath As String, ByVal lBatchID As Integer) As String

        GetBatchDBPath = strACPath & cm_strBatchDB & HexBatchNumber(lBatchID) & ".mdb"

    End Function

End Module
