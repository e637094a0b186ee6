''' <summary>A named procedure or query, or SQL text, with its parameters (@name in the SQL).</summary>
Public Class KdoCommandClass
    Implements KdoCommand

    ''' <summary>
    ''' Set by GetNewCommand. Execute and OpenRecordset cast it to KdoDatabaseClass, so it must be
    ''' that class and must be set before either runs.
    ''' </summary>
    Private m_oDatabase As KdoDatabase
    Private m_strCommand As String
    ''' <summary>
    ''' Stored only for callers to read back. KdoDatabaseClass.ResolveSql decides from the text
    ''' alone whether it is a name or SQL, whatever this holds.
    ''' </summary>
    Private m_eType As CommandType
    ''' <summary>
    ''' Parameters in the order they were added; ParameterValue indexes it from 0.
    ''' </summary>
    Private ReadOnly m_oParameters As New List(Of KdoParameter)

    Public Function AddParameter(bstrName As String, varValue As Object, Optional lLength As Integer = 0) As KdoParameter Implements IKdoCommand.AddParameter
        Return AddParameter(bstrName, varValue, lLength, ParameterType.AutoType)
    End Function

    ''' <summary>
    ''' Length and type are not kept. Only the name, without @, and the value are stored; NewCommand
    ''' adds the @ and converts the value with ToDb.
    ''' </summary>
    Public Function AddParameter(bstrName As String, varValue As Object, lLength As Integer, eType As ParameterType) As KdoParameter Implements IKdoCommand.AddParameter
        Dim oParameter As New KdoParameter(bstrName, varValue)
        m_oParameters.Add(oParameter)
        Return oParameter
    End Function

    Public Function Execute(Optional bWantReturn As Boolean = False) As Integer Implements IKdoCommand.Execute
        ' bWantReturn plays no part; the result is ExecuteSql's count of changed rows.
        Return DirectCast(m_oDatabase, KdoDatabaseClass).ExecuteSql(m_strCommand, m_oParameters)
    End Function

    Public Property Database As KdoDatabase Implements IKdoCommand.Database
        Get
            Return m_oDatabase
        End Get
        Set(value As KdoDatabase)
            m_oDatabase = value
        End Set
    End Property

    Public Property Command As String Implements IKdoCommand.Command
        Get
            Return m_strCommand
        End Get
        Set(value As String)
            m_strCommand = value
        End Set
    End Property

    Public Property CommandType As CommandType Implements IKdoCommand.CommandType
        Get
            Return m_eType
        End Get
        Set(value As CommandType)
            m_eType = value
        End Set
    End Property

    Public WriteOnly Property StoredProcedure As String Implements IKdoCommand.StoredProcedure
        Set(value As String)
            ' Shares the field with Command, so whichever of the two is set last wins.
            m_strCommand = value
        End Set
    End Property

    Public Function OpenRecordset() As KdoRecordset Implements IKdoCommand.OpenRecordset
        ' Passes a copy of the list, so parameters added to this command afterwards never reach
        ' this recordset.
        Return New KdoRecordsetClass(DirectCast(m_oDatabase, KdoDatabaseClass), m_strCommand, New List(Of KdoParameter)(m_oParameters), Nothing)
    End Function

    Public ReadOnly Property ParameterValue(lParameter As Integer) As Object Implements IKdoCommand.ParameterValue
        Get
            Return m_oParameters(lParameter).Value
        End Get
    End Property

    Public ReadOnly Property ParameterCount As Integer Implements IKdoCommand.ParameterCount
        Get
            Return m_oParameters.Count
        End Get
    End Property
End Class
