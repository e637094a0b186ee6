Imports Galtarix.DorvolinDb

''' <summary>The layer's error numbers and value conversions.</summary>
Friend Module KdoCommon
    Friend Const ErrNoDatabase As Integer = 1001
    Friend Const ErrNotOpen As Integer = 1002
    Friend Const ErrNoProcedure As Integer = 1003
    Friend Const ErrNoField As Integer = 1004
    Friend Const ErrNoRecord As Integer = 1005
    Friend Const ErrNotUpdatable As Integer = 1006
    Friend Const ErrSemaphoreHeld As Integer = 1007

    Friend Function KdoError(nError As Integer, strMessage As String) As DorvolinDbException
        Return New DorvolinDbException(strMessage, nError)
    End Function

    Friend Function KdoError(ex As Mono.Data.Sqlite.SqliteException) As DorvolinDbException
        Return New DorvolinDbException(ex.Message, CInt(ex.ErrorCode))
    End Function

    ''' <summary>A value as SQLite stores it: Nothing as NULL, a Boolean as 1 or 0, an enum as its number.</summary>
    Friend Function ToDb(oValue As Object) As Object
        If oValue Is Nothing Then Return DBNull.Value
        If TypeOf oValue Is Boolean Then Return If(CBool(oValue), 1, 0)
        If TypeOf oValue Is [Enum] Then Return Convert.ToInt32(oValue)
        Return oValue
    End Function

    ''' <summary>A stored value as callers read it: NULL as Nothing, an integer that fits as Integer.</summary>
    Friend Function FromDb(oValue As Object) As Object
        If TypeOf oValue Is DBNull Then Return Nothing
        If TypeOf oValue Is Long AndAlso CLng(oValue) >= Integer.MinValue AndAlso CLng(oValue) <= Integer.MaxValue Then Return CInt(oValue)
        Return oValue
    End Function

    Friend Function Quote(strName As String) As String
        Return """" & strName.Replace("""", """""") & """"
    End Function
End Module
