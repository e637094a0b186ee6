Imports System.Runtime.InteropServices
Imports Galtarix.IDorvolinDb

''' <summary>A database: the system (admin) database, a batch database or an older version's.</summary>
Public Interface IKdoDatabase
    ''' <summary>Accepted as given; it unlocks nothing.</summary>
    WriteOnly Property ActivatePassword As String
    Sub Open()
    Sub Close()
    ReadOnly Property IsOpen As Boolean
    ReadOnly Property IsInTransaction As Boolean
    Sub BeginTransaction()
    Sub CommitTransaction()
    Sub RollbackTransaction()
    Function GetNewCommand(strCommand As String, Optional eType As CommandType = CommandType.KDO_COMMAND_DEFAULT) As KdoCommand
    Function OpenRecordset(strSql As String) As KdoRecordset
    Function OpenCommandRecordset(oCommand As KdoCommand) As KdoRecordset
    Function OpenTable(strTable As String) As KdoRecordset
    Function OpenTableForInsert(strTable As String) As KdoRecordset
    Function Execute(strSql As String, Optional bWantReturn As Boolean = False) As Integer
    Function FormatValue(strTable As String, strColumn As String, oValue As Object) As String
    Function GetSemaphore(eType As SemaphoreType, strName As String) As IKdoSemaphore
    Function ReadSchemaVersion() As DorvolinSchemaVersion
    Sub CreateBatch(oSystemDatabase As KdoDatabase, lPubBatchDefID As Integer, lBatchID As Integer, strBatchName As String)
    Sub DeleteBatch(lBatchID As Integer)
    Function SetPUtil(lPUtil As Integer) As Boolean
    Sub OpenOldAdmin(strFolder As String, eVersion As ACVersionsEnum)
    Sub OpenOldBatch(oSystemDatabase As KdoDatabase, lBatchID As Integer)
    Sub OpenOldBatchMdb(strFile As String, eVersion As ACVersionsEnum)
    Sub OpenOldBatchCat(strFolder As String)
End Interface

<ComImport(), Guid("3C0E5B4A-9F61-4D8E-B2A7-5E1D0C7F6A21"), CoClass(GetType(KdoDatabaseClass))>
Public Interface KdoDatabase
    Inherits IKdoDatabase
End Interface

Public Interface IKdoCommand
    Function AddParameter(bstrName As String, varValue As Object, Optional lLength As Integer = 0) As KdoParameter
    Function AddParameter(bstrName As String, varValue As Object, lLength As Integer, eType As ParameterType) As KdoParameter
    ''' <summary>Runs the command; returns the number of rows it changed.</summary>
    Function Execute(Optional bWantReturn As Boolean = False) As Integer
    Property Database As KdoDatabase
    Property Command As String
    Property CommandType As CommandType
    WriteOnly Property StoredProcedure As String
    Function OpenRecordset() As KdoRecordset
    ReadOnly Property ParameterValue(lParameter As Integer) As Object
    ReadOnly Property ParameterCount As Integer
End Interface

Public Interface KdoCommand
    Inherits IKdoCommand
End Interface

''' <summary>
''' The rows of a query, read when it opens. A field is named or numbered from 0. A recordset whose
''' fields come from one table, or whose Table is set, is updatable: set fields, then Update; AddNew
''' starts a new row.
''' </summary>
Public Interface IKdoRecordset
    ReadOnly Property EOF As Boolean
    ReadOnly Property RowCount As Integer
    Sub MoveFirst()
    Sub MoveNext()
    Sub Close()
    Property FieldValue(vIndex As Object) As Object
    ReadOnly Property FieldValueString(vIndex As Object) As String
    ReadOnly Property FieldValueLong(vIndex As Object) As Integer
    ReadOnly Property FieldValueShort(vIndex As Object) As Short
    ''' <summary>The table that Update writes, for a query over several tables.</summary>
    WriteOnly Property Table As String
    Sub AddNew()
    Sub Edit()
    Sub Update()
    ''' <summary>Names the key, parent-key and order fields of a tree of rows.</summary>
    Sub Index(strKey As String, strParent As String, strOrder As String)
    ''' <summary>The rows under the parent key, each followed by its own, in order.</summary>
    Function IndexedOpenRecursiveRecordset(lParent As Integer) As KdoRecordset
    ''' <summary>The rows whose parent key is lParent, read again from the database.</summary>
    Function IndexedOpenChildRecordset(lParent As Integer) As KdoRecordset
End Interface

Public Interface KdoRecordset
    Inherits IKdoRecordset
End Interface

Public Interface IKdoSemaphore
    ''' <summary>Takes the semaphore, trying again nRetries times nInterval ms apart when bWait;
    ''' raises an error when another holder keeps it.</summary>
    Sub Seize(bWait As Boolean, nRetries As Integer, nInterval As Integer)
    ReadOnly Property IsSeized As Boolean
    Sub Relinquish()
End Interface

Public Class KdoParameter
    Friend ReadOnly Name As String
    Friend ReadOnly Value As Object

    Friend Sub New(strName As String, oValue As Object)
        Name = strName
        Value = oValue
    End Sub
End Class

Public Module KdoCommandExtensions
    ''' <summary>The form with a direction: parameters are input only.</summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Function AddParameter(oCommand As IKdoCommand, bstrName As String, varValue As Object, eDirection As ParameterDirection, eType As ParameterType) As KdoParameter
        Return oCommand.AddParameter(bstrName, varValue, 0, eType)
    End Function
End Module
