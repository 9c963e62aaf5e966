' Stand-in for ODP.NET's OracleCommand and OracleParameter: runs the statement on PostgreSQL through
' Npgsql, after OracleSql has turned the Oracle-only syntax into PostgreSQL's. With ArrayBindCount
' n, every parameter holds an array and the statement runs n times, element i bound in run i.
Public Class OracleCommand
    Implements IDisposable

    Public Property CommandText As String = ""
    Public Property CommandType As CommandType = CommandType.Text
    Public Property Connection As OracleConnection
    Public Property Transaction As OracleTransaction
    Public Property ArrayBindCount As Integer
    Public ReadOnly Property Parameters As New List(Of OracleParameter)

    Public Function ExecuteReader() As OracleDataReader
        Return New OracleDataReader(Prepare(OracleSql.ToPostgres(CommandText), -1).ExecuteReader())
    End Function

    Public Function ExecuteNonQuery() As Integer
        Dim sql = OracleSql.ToPostgres(CommandText)
        If ArrayBindCount = 0 Then Return Prepare(sql, -1).ExecuteNonQuery()
        Dim intRows As Integer = 0
        For i As Integer = 0 To ArrayBindCount - 1
            intRows += Prepare(sql, i).ExecuteNonQuery()
        Next
        Return intRows
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub

    ' intRun is the array element to bind, or -1 to bind each value as it is.
    Private Function Prepare(ByVal sql As String, ByVal intRun As Integer) As NpgsqlCommand
        Dim cmd As New NpgsqlCommand(sql, Connection.Npgsql)
        ' A transaction that has ended no longer holds a connection, and must not be handed on.
        If Transaction IsNot Nothing AndAlso Transaction.Npgsql.Connection IsNot Nothing Then
            cmd.Transaction = Transaction.Npgsql
        End If
        For Each p In Parameters
            Dim value = p.Value
            If intRun >= 0 AndAlso TypeOf value Is Array Then value = CType(value, Array).GetValue(intRun)
            cmd.Parameters.Add(New NpgsqlParameter(p.ParameterName, p.NpgsqlType) With {.Value = If(value, DBNull.Value)})
        Next
        Return cmd
    End Function

End Class

Public Enum OracleDbType
    Int32
    Int64
End Enum

Public Class OracleParameter

    Public Property ParameterName As String
    Public Property OracleDbType As OracleDbType
    Public Property Direction As ParameterDirection = ParameterDirection.Input
    Public Property Value As Object

    Public Sub New(ByVal parameterName As String, ByVal type As OracleDbType)
        Me.ParameterName = parameterName
        OracleDbType = type
    End Sub

    Public Sub New(ByVal parameterName As String, ByVal type As OracleDbType, ByVal value As Object, ByVal direction As ParameterDirection)
        Me.New(parameterName, type)
        Me.Value = value
        Me.Direction = direction
    End Sub

    Friend ReadOnly Property NpgsqlType As NpgsqlTypes.NpgsqlDbType
        Get
            Return If(OracleDbType = OracleDbType.Int64, NpgsqlTypes.NpgsqlDbType.Bigint, NpgsqlTypes.NpgsqlDbType.Integer)
        End Get
    End Property

End Class
