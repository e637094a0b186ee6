Imports System.Globalization
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

''' <summary>
''' The rows of a query, read when it opens. Update writes the changed fields of the current row
''' (or the row AddNew began) to the recordset's table: the one table its fields come from, or the
''' one Table names; the row is found by the table's primary key. Moving off a row drops changes
''' that were not updated. A procedure whose SQL starts with "--Index key, parent, order" opens
''' with that index.
''' </summary>
Public Class KdoRecordsetClass
    Implements KdoRecordset

    Private ReadOnly m_oDb As KdoDatabaseClass
    Private ReadOnly m_strText As String
    Private ReadOnly m_oParameters As List(Of KdoParameter)
    ''' <summary>
    ''' m_astrNames, m_astrTables and m_astrColumns run in parallel by field position: the name the
    ''' query gives field i, and the base table and column the reader's schema reports for it. The
    ''' table and column are an empty string where the schema gives none, as for an expression.
    ''' </summary>
    Private m_astrNames() As String = {}
    Private m_astrTables() As String = {}
    Private m_astrColumns() As String = {}
    ''' <summary>
    ''' Each row holds the raw database values in field order. FieldValue converts them through
    ''' FromDb only when they are read.
    ''' </summary>
    Private m_oRows As New List(Of Object())
    ''' <summary>
    ''' Position of the current row; a value equal to m_oRows.Count means EOF, and MoveNext never
    ''' goes past it.
    ''' </summary>
    Private m_nRow As Integer
    Private m_strTable As String
    ''' <summary>
    ''' Row begun by AddNew and not yet in m_oRows. While it is set, it is the current row whatever
    ''' m_nRow says.
    ''' </summary>
    Private m_aoNew() As Object
    ''' <summary>
    ''' Copy of the current row taken at its first change, so Update can find the stored row by its
    ''' values before the edits, even when a key field was edited.
    ''' </summary>
    Private m_aoOriginal() As Object
    ''' <summary>
    ''' Positions of the changed fields, in the order they were first set and without duplicates.
    ''' Update writes exactly these.
    ''' </summary>
    Private ReadOnly m_oChanged As New List(Of Integer)
    ''' <summary>
    ''' Key, parent and order field names; Nothing until the --Index line or Index sets them.
    ''' </summary>
    Private m_astrIndex() As String

    Friend Sub New(oDb As KdoDatabaseClass, strText As String, oParameters As List(Of KdoParameter), strTable As String)
        m_oDb = oDb
        m_strText = strText
        m_oParameters = oParameters
        ' The match is anchored at the start of the resolved SQL, so the index line must come
        ' first. "--Index ID, ParentID, SortOrder" gives {"ID", "ParentID", "SortOrder"}.
        Dim oMatch As Match = Regex.Match(oDb.ResolveSql(strText), "^--\s*Index\s+(\w+)\s*,\s*(\w+)\s*,\s*(\w+)")
        If oMatch.Success Then m_astrIndex = {oMatch.Groups(1).Value, oMatch.Groups(2).Value, oMatch.Groups(3).Value}
        Using oCommand As SqliteCommand = oDb.NewCommand(strText, oParameters)
            Try
                Using oReader As SqliteDataReader = oCommand.ExecuteReader()
                    Dim n As Integer = oReader.FieldCount
                    If n > 0 Then
                        Dim oSchema As System.Data.DataTable = oReader.GetSchemaTable()
                        m_astrNames = Enumerable.Range(0, n).Select(Function(i) oReader.GetName(i)).ToArray()
                        m_astrTables = Enumerable.Range(0, n).Select(Function(i) oSchema.Rows(i)("BaseTableName").ToString()).ToArray()
                        m_astrColumns = Enumerable.Range(0, n).Select(Function(i) oSchema.Rows(i)("BaseColumnName").ToString()).ToArray()
                    End If
                    While oReader.Read()
                        ' A fresh array for each row, since every row is kept and GetValues fills
                        ' the array it is given.
                        Dim aoRow(n - 1) As Object
                        oReader.GetValues(aoRow)
                        m_oRows.Add(aoRow)
                    End While
                End Using
            Catch ex As SqliteException
                ' Only SqliteException is turned into a KdoError; other exceptions pass through as
                ' they are.
                Throw KdoError(ex)
            End Try
        End Using
        ' Table names are compared ignoring case, so fields from "Orders" and "orders" count as
        ' one table. A join over two tables, or fields from no table, gives more or fewer than one
        ' name and so no table.
        Dim astrTables() As String = m_astrTables.Where(Function(s) s.Length > 0).Distinct(StringComparer.OrdinalIgnoreCase).ToArray()
        ' A table passed in wins over the derived one. With neither, m_strTable is Nothing and
        ' Update throws until Table is set.
        m_strTable = If(strTable, If(astrTables.Length = 1, astrTables(0), Nothing))
    End Sub

    ''' <summary>Another recordset over some of these rows.</summary>
    Private Sub New(oFrom As KdoRecordsetClass, oRows As List(Of Object()))
        m_oDb = oFrom.m_oDb
        m_strText = oFrom.m_strText
        m_oParameters = oFrom.m_oParameters
        m_astrNames = oFrom.m_astrNames
        m_astrTables = oFrom.m_astrTables
        m_astrColumns = oFrom.m_astrColumns
        m_strTable = oFrom.m_strTable
        m_astrIndex = oFrom.m_astrIndex
        ' The list is used as given, and m_nRow starts at 0 with no pending changes. From
        ' IndexedOpenRecursiveRecordset the row arrays are this recordset's own, so a field set in
        ' one recordset shows in the other.
        m_oRows = oRows
    End Sub

    Public ReadOnly Property EOF As Boolean Implements IKdoRecordset.EOF
        Get
            Return m_nRow >= m_oRows.Count
        End Get
    End Property

    Public ReadOnly Property RowCount As Integer Implements IKdoRecordset.RowCount
        Get
            Return m_oRows.Count
        End Get
    End Property

    ''' <summary>
    ''' Values already written into the row array stay there; only the pre-edit copy, the list of
    ''' what to write and any AddNew row are dropped.
    ''' </summary>
    Private Sub DropChanges()
        m_aoNew = Nothing
        m_aoOriginal = Nothing
        m_oChanged.Clear()
    End Sub

    Public Sub MoveFirst() Implements IKdoRecordset.MoveFirst
        DropChanges()
        m_nRow = 0
    End Sub

    Public Sub MoveNext() Implements IKdoRecordset.MoveNext
        DropChanges()
        If m_nRow < m_oRows.Count Then m_nRow += 1
    End Sub

    ''' <summary>
    ''' With the rows emptied, EOF is True and reading a field afterwards throws ErrNoRecord.
    ''' </summary>
    Public Sub Close() Implements IKdoRecordset.Close
        DropChanges()
        m_oRows = New List(Of Object())
        m_nRow = 0
    End Sub

    ''' <summary>
    ''' A string is looked up by name ignoring case, and the first match wins when two fields share
    ''' a name, so "customer" finds "Customer". Any other value is taken as a position through CInt.
    ''' </summary>
    Private Function Field(vIndex As Object) As Integer
        If TypeOf vIndex Is String Then
            For i As Integer = 0 To m_astrNames.Length - 1
                If String.Equals(m_astrNames(i), CStr(vIndex), StringComparison.OrdinalIgnoreCase) Then Return i
            Next
            Throw KdoError(ErrNoField, "The recordset has no field " & CStr(vIndex))
        End If
        Return CInt(vIndex)
    End Function

    Private Function CurrentRow() As Object()
        If m_aoNew IsNot Nothing Then Return m_aoNew
        If EOF Then Throw KdoError(ErrNoRecord, "There is no current record")
        Return m_oRows(m_nRow)
    End Function

    Public Property FieldValue(vIndex As Object) As Object Implements IKdoRecordset.FieldValue
        Get
            Return FromDb(CurrentRow()(Field(vIndex)))
        End Get
        Set(value As Object)
            Dim aoRow() As Object = CurrentRow()
            Dim i As Integer = Field(vIndex)
            ' The copy is made only for an existing row and only at its first change, so later
            ' sets cannot overwrite the pre-edit values.
            If m_aoNew Is Nothing AndAlso m_aoOriginal Is Nothing Then m_aoOriginal = DirectCast(aoRow.Clone(), Object())
            ' The value goes straight into the live row array, so it is readable at once, before
            ' Update.
            aoRow(i) = ToDb(value)
            If Not m_oChanged.Contains(i) Then m_oChanged.Add(i)
        End Set
    End Property

    Public ReadOnly Property FieldValueString(vIndex As Object) As String Implements IKdoRecordset.FieldValueString
        Get
            Dim o As Object = FieldValue(vIndex)
            ' A Nothing value gives "". Numbers are formatted in the invariant culture, so 1.5
            ' gives "1.5" whatever the locale.
            Return If(o Is Nothing, "", Convert.ToString(o, CultureInfo.InvariantCulture))
        End Get
    End Property

    Public ReadOnly Property FieldValueLong(vIndex As Object) As Integer Implements IKdoRecordset.FieldValueLong
        Get
            Dim o As Object = FieldValue(vIndex)
            ' Convert.ToInt32 rounds a fractional value to even, so 2.5 gives 2, and a value
            ' outside the Integer range throws OverflowException.
            Return If(o Is Nothing, 0, Convert.ToInt32(o, CultureInfo.InvariantCulture))
        End Get
    End Property

    Public ReadOnly Property FieldValueShort(vIndex As Object) As Short Implements IKdoRecordset.FieldValueShort
        Get
            Dim o As Object = FieldValue(vIndex)
            Return If(o Is Nothing, 0S, Convert.ToInt16(o, CultureInfo.InvariantCulture))
        End Get
    End Property

    Public WriteOnly Property Table As String Implements IKdoRecordset.Table
        Set(value As String)
            m_strTable = value
        End Set
    End Property

    Public Sub AddNew() Implements IKdoRecordset.AddNew
        DropChanges()
        ' Every field starts as DBNull. Fields never set are left out of the INSERT, so the
        ' database gives them their defaults.
        m_aoNew = Enumerable.Repeat(Of Object)(DBNull.Value, m_astrNames.Length).ToArray()
    End Sub

    ''' <summary>
    ''' FieldValue tracks changes by itself, so Edit has nothing to do.
    ''' </summary>
    Public Sub Edit() Implements IKdoRecordset.Edit
    End Sub

    ''' <summary>The table column a field reads, or Nothing when it reads none of the recordset's table.</summary>
    Private Function TableColumn(i As Integer) As String
        ' A field from another table of a join, or an expression, gives Nothing. The table name is
        ' compared ignoring case.
        If m_astrColumns(i).Length > 0 AndAlso String.Equals(m_astrTables(i), m_strTable, StringComparison.OrdinalIgnoreCase) Then Return m_astrColumns(i)
        Return Nothing
    End Function

    Public Sub Update() Implements IKdoRecordset.Update
        ' With nothing to write this returns at once, even when there is no table.
        If m_aoNew Is Nothing AndAlso m_oChanged.Count = 0 Then Return
        If m_strTable Is Nothing Then Throw KdoError(ErrNotUpdatable, "The recordset has no table to update")
        Dim aoRow() As Object = CurrentRow()
        Dim oParameters As New List(Of KdoParameter)
        Dim astrColumns As New List(Of String)
        For Each i As Integer In m_oChanged
            ' A changed field that is not a column of the table throws before any SQL runs.
            If TableColumn(i) Is Nothing Then Throw KdoError(ErrNoField, "The field " & m_astrNames(i) & " is no column of " & m_strTable)
            astrColumns.Add(Quote(TableColumn(i)))
            ' Parameters are named p0, p1, … in the same order as astrColumns, which the INSERT
            ' and the UPDATE SET both rely on.
            oParameters.Add(New KdoParameter("p" & oParameters.Count, aoRow(i)))
        Next
        Dim strTable As String = Quote(m_strTable)
        If m_aoNew IsNot Nothing Then
            m_oDb.ExecuteSql(If(astrColumns.Count = 0, "INSERT INTO " & strTable & " DEFAULT VALUES",
                "INSERT INTO " & strTable & " (" & String.Join(", ", astrColumns) & ") VALUES (" &
                String.Join(", ", oParameters.Select(Function(p) "@" & p.Name)) & ")"), oParameters)
            ' The new row as stored, with the key and defaults the database gave it.
            Dim oStored As System.Data.DataTable = m_oDb.QueryTable("SELECT * FROM " & strTable & " WHERE rowid = last_insert_rowid()", Nothing)
            For i As Integer = 0 To aoRow.Length - 1
                ' Only fields that are columns of the table take the stored values; any other
                ' field keeps what it had. When no stored row is found, the values stay as they
                ' were given.
                If TableColumn(i) IsNot Nothing AndAlso oStored.Rows.Count > 0 Then aoRow(i) = oStored.Rows(0)(TableColumn(i))
            Next
            ' The new row is appended at the end and made current, whatever order the query had.
            m_oRows.Add(aoRow)
            m_nRow = m_oRows.Count - 1
        Else
            ' With m_aoOriginal set, the key values come from before the edits, so a row whose key
            ' field was changed is still found by its old key.
            Dim aoKey() As Object = If(m_aoOriginal, aoRow)
            Dim astrKey As List(Of String) = m_oDb.KeyColumns(m_strTable)
            Dim aiKey As List(Of Integer) = Enumerable.Range(0, aoRow.Length).Where(Function(i) TableColumn(i) IsNot Nothing AndAlso astrKey.Contains(TableColumn(i), StringComparer.OrdinalIgnoreCase)).ToList()
            ' A table without a key, or a recordset without it, finds the row by all its fields.
            If astrKey.Count = 0 OrElse aiKey.Count < astrKey.Count Then aiKey = Enumerable.Range(0, aoRow.Length).Where(Function(i) TableColumn(i) IsNot Nothing).ToList()
            ' Suppose the key is OrderID and Line but the recordset has only OrderID. Then aiKey
            ' holds 1 of 2 key fields, and every field of the table goes into the WHERE instead.
            Dim astrWhere As New List(Of String)
            For Each i As Integer In aiKey
                ' IS rather than = lets a NULL field match a NULL column. Parameters are named by
                ' field position, such as @k3.
                astrWhere.Add(Quote(TableColumn(i)) & " IS @k" & i)
                oParameters.Add(New KdoParameter("k" & i, aoKey(i)))
            Next
            ' Every row that matches the WHERE is updated, and the SET pairs each column with its
            ' @p parameter by position j.
            m_oDb.ExecuteSql("UPDATE " & strTable & " SET " & String.Join(", ", astrColumns.Select(Function(c, j) c & " = @p" & j)) &
                             " WHERE " & String.Join(" AND ", astrWhere), oParameters)
        End If
        ' Changes are dropped only after the SQL succeeds. If ExecuteSql throws, they are kept and
        ' Update can run again.
        DropChanges()
    End Sub

    Public Sub Index(strKey As String, strParent As String, strOrder As String) Implements IKdoRecordset.Index
        m_astrIndex = {strKey, strParent, strOrder}
    End Sub

    Private Shared Function KeyOf(oValue As Object) As Long
        ' DBNull gives 0, so a row with no parent is a child of parent 0.
        Return If(TypeOf oValue Is DBNull, 0L, Convert.ToInt64(oValue, CultureInfo.InvariantCulture))
    End Function

    ''' <summary>
    ''' This needs m_astrIndex set. OrderBy is stable, so rows with the same order value keep their
    ''' query order.
    ''' </summary>
    Private Function Children(oRows As IEnumerable(Of Object()), lParent As Long) As IEnumerable(Of Object())
        Dim nParent As Integer = Field(m_astrIndex(1))
        Dim nOrder As Integer = Field(m_astrIndex(2))
        Return oRows.Where(Function(r) KeyOf(r(nParent)) = lParent).OrderBy(Function(r) KeyOf(r(nOrder)))
    End Function

    ''' <summary>
    ''' The tree comes out depth first, each row followed by its subtree. Rows 1 (parent 0), 2
    ''' (parent 1) and 3 (parent 0) with lParent 0 give 1, 2, 3. The parent links must form no
    ''' cycle, or AddTree never returns.
    ''' </summary>
    Public Function IndexedOpenRecursiveRecordset(lParent As Integer) As KdoRecordset Implements IKdoRecordset.IndexedOpenRecursiveRecordset
        Dim oTree As New List(Of Object())
        AddTree(oTree, lParent)
        Return New KdoRecordsetClass(Me, oTree)
    End Function

    Private Sub AddTree(oTree As List(Of Object()), lParent As Long)
        For Each aoRow As Object() In Children(m_oRows, lParent).ToList()
            oTree.Add(aoRow)
            ' The child's key field becomes the parent to look for on the next level down.
            AddTree(oTree, KeyOf(aoRow(Field(m_astrIndex(0)))))
        Next
    End Sub

    Public Function IndexedOpenChildRecordset(lParent As Integer) As KdoRecordset Implements IKdoRecordset.IndexedOpenChildRecordset
        ' The query runs again, so the children reflect the database now rather than the rows read
        ' at open. The current table, including one set through Table, is passed on.
        Dim oNow As New KdoRecordsetClass(m_oDb, m_strText, m_oParameters, m_strTable)
        Return New KdoRecordsetClass(Me, Children(oNow.m_oRows, lParent).ToList())
    End Function
End Class
