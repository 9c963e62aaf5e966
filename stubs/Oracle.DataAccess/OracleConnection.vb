' Stand-in for ODP.NET's OracleConnection and OracleTransaction: the Oracle connection string
' (User Id=...;Password=...;Data Source=host[:port]/name) opens a PostgreSQL connection through
' Npgsql instead.
Public Class OracleConnection
    Implements IDisposable

    Friend ReadOnly Npgsql As New NpgsqlConnection()
    Private mstrConnectionString As String = ""

    Public Sub New()
    End Sub

    Public Sub New(ByVal connectionString As String)
        Me.ConnectionString = connectionString
    End Sub

    Public Property ConnectionString As String
        Get
            Return mstrConnectionString
        End Get
        Set(ByVal value As String)
            mstrConnectionString = value
            Npgsql.ConnectionString = ToNpgsql(value)
        End Set
    End Property

    Public ReadOnly Property State As ConnectionState
        Get
            Return Npgsql.State
        End Get
    End Property

    Public Sub Open()
        Npgsql.Open()
    End Sub

    Public Sub Close()
        Npgsql.Close()
    End Sub

    Public Function CreateCommand() As OracleCommand
        Return New OracleCommand() With {.Connection = Me}
    End Function

    Public Function BeginTransaction() As OracleTransaction
        Return New OracleTransaction(Npgsql.BeginTransaction())
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Npgsql.Dispose()
    End Sub

    ' Data Source=host[:port]/name gives PostgreSQL's host, port and database.
    Private Shared Function ToNpgsql(ByVal oracle As String) As String
        Dim builder As New NpgsqlConnectionStringBuilder()
        For Each part In oracle.Split(";"c)
            Dim pair = part.Split(New Char() {"="c}, 2)
            If pair.Length < 2 Then Continue For
            Dim value = pair(1).Trim()
            ' Keys other than User Id, Password and Data Source, such as Pooling or Connection
            ' Timeout, are dropped here, while ODP.NET honours them.
            Select Case pair(0).Trim().ToUpperInvariant()
                Case "USER ID"
                    builder.Username = value
                Case "PASSWORD"
                    builder.Password = value
                Case "DATA SOURCE"
                    ' A Data Source with no slash, such as a TNS alias that ODP.NET would resolve,
                    ' becomes both host and database name here.
                    Dim hostPort = value.Split("/"c)(0).Split(":"c)
                    builder.Host = hostPort(0)
                    If hostPort.Length > 1 Then builder.Port = CInt(hostPort(1))
                    builder.Database = value.Substring(value.IndexOf("/"c) + 1)
            End Select
        Next
        Return builder.ConnectionString
    End Function

End Class

Public Class OracleTransaction

    Friend ReadOnly Npgsql As NpgsqlTransaction

    Friend Sub New(ByVal transaction As NpgsqlTransaction)
        Npgsql = transaction
    End Sub

    Public Sub Commit()
        Npgsql.Commit()
    End Sub

    Public Sub Rollback()
        Npgsql.Rollback()
    End Sub

End Class
