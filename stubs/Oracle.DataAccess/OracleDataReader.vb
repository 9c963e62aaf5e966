' Stand-in for ODP.NET's OracleDataReader: wraps Npgsql's reader and gives the column names in
' upper case, as Oracle gives them for unquoted aliases.
Imports System.Collections
Imports System.Data.Common

Public Class OracleDataReader
    Inherits DbDataReader

    Private ReadOnly mrdr As NpgsqlDataReader

    Friend Sub New(ByVal reader As NpgsqlDataReader)
        mrdr = reader
    End Sub

    ''' <summary>
    ''' Every name is upper-cased here, even a quoted lower-case alias, which Oracle would return in
    ''' the case it was written.
    ''' </summary>
    Public Overrides Function GetName(ByVal ordinal As Integer) As String
        Return mrdr.GetName(ordinal).ToUpperInvariant()
    End Function

    Public Overrides Function GetOrdinal(ByVal name As String) As Integer
        Return mrdr.GetOrdinal(name.ToLowerInvariant())
    End Function

    ' The columns DataTable.Load reads to map the result onto its own columns.
    Public Overrides Function GetSchemaTable() As DataTable
        Dim schema As New DataTable()
        schema.Columns.Add("ColumnName", GetType(String))
        schema.Columns.Add("ColumnOrdinal", GetType(Integer))
        schema.Columns.Add("ColumnSize", GetType(Integer))
        schema.Columns.Add("DataType", GetType(Type))
        schema.Columns.Add("AllowDBNull", GetType(Boolean))
        For i As Integer = 0 To FieldCount - 1
            ' Every column gets ColumnSize -1 and AllowDBNull True, and no key, precision or
            ' base-table columns are given, whereas ODP.NET reports each column's real size,
            ' nullability and key information.
            schema.Rows.Add(GetName(i), i, -1, GetFieldType(i), True)
        Next
        Return schema
    End Function

    Default Public Overrides ReadOnly Property Item(ByVal ordinal As Integer) As Object
        Get
            Return mrdr.GetValue(ordinal)
        End Get
    End Property

    Default Public Overrides ReadOnly Property Item(ByVal name As String) As Object
        Get
            Return mrdr.GetValue(GetOrdinal(name))
        End Get
    End Property

    Public Overrides ReadOnly Property HasRows As Boolean
        Get
            Return mrdr.HasRows
        End Get
    End Property

    Public Overrides ReadOnly Property FieldCount As Integer
        Get
            Return mrdr.FieldCount
        End Get
    End Property

    Public Overrides ReadOnly Property IsClosed As Boolean
        Get
            Return mrdr.IsClosed
        End Get
    End Property

    Public Overrides ReadOnly Property Depth As Integer
        Get
            Return mrdr.Depth
        End Get
    End Property

    Public Overrides ReadOnly Property RecordsAffected As Integer
        Get
            Return mrdr.RecordsAffected
        End Get
    End Property

    Public Overrides Function Read() As Boolean
        Return mrdr.Read()
    End Function

    Public Overrides Function NextResult() As Boolean
        Return mrdr.NextResult()
    End Function

    Public Overrides Sub Close()
        mrdr.Close()
    End Sub

    Public Overrides Function GetValue(ByVal ordinal As Integer) As Object
        Return mrdr.GetValue(ordinal)
    End Function

    Public Overrides Function GetValues(ByVal values() As Object) As Integer
        Return mrdr.GetValues(values)
    End Function

    Public Overrides Function IsDBNull(ByVal ordinal As Integer) As Boolean
        Return mrdr.IsDBNull(ordinal)
    End Function

    ''' <summary>
    ''' Types come from PostgreSQL's columns, so a NUMBER column that ODP.NET would give as Decimal
    ''' may come back here as Integer, Long or another type.
    ''' </summary>
    Public Overrides Function GetFieldType(ByVal ordinal As Integer) As Type
        Return mrdr.GetFieldType(ordinal)
    End Function

    Public Overrides Function GetDataTypeName(ByVal ordinal As Integer) As String
        Return mrdr.GetDataTypeName(ordinal)
    End Function

    Public Overrides Function GetBoolean(ByVal ordinal As Integer) As Boolean
        Return mrdr.GetBoolean(ordinal)
    End Function

    Public Overrides Function GetByte(ByVal ordinal As Integer) As Byte
        Return mrdr.GetByte(ordinal)
    End Function

    Public Overrides Function GetBytes(ByVal ordinal As Integer, ByVal dataOffset As Long, ByVal buffer() As Byte, ByVal bufferOffset As Integer, ByVal length As Integer) As Long
        Return mrdr.GetBytes(ordinal, dataOffset, buffer, bufferOffset, length)
    End Function

    Public Overrides Function GetChar(ByVal ordinal As Integer) As Char
        Return mrdr.GetChar(ordinal)
    End Function

    Public Overrides Function GetChars(ByVal ordinal As Integer, ByVal dataOffset As Long, ByVal buffer() As Char, ByVal bufferOffset As Integer, ByVal length As Integer) As Long
        Return mrdr.GetChars(ordinal, dataOffset, buffer, bufferOffset, length)
    End Function

    Public Overrides Function GetDateTime(ByVal ordinal As Integer) As Date
        Return mrdr.GetDateTime(ordinal)
    End Function

    Public Overrides Function GetDecimal(ByVal ordinal As Integer) As Decimal
        Return mrdr.GetDecimal(ordinal)
    End Function

    Public Overrides Function GetDouble(ByVal ordinal As Integer) As Double
        Return mrdr.GetDouble(ordinal)
    End Function

    Public Overrides Function GetFloat(ByVal ordinal As Integer) As Single
        Return mrdr.GetFloat(ordinal)
    End Function

    Public Overrides Function GetGuid(ByVal ordinal As Integer) As Guid
        Return mrdr.GetGuid(ordinal)
    End Function

    Public Overrides Function GetInt16(ByVal ordinal As Integer) As Short
        Return mrdr.GetInt16(ordinal)
    End Function

    Public Overrides Function GetInt32(ByVal ordinal As Integer) As Integer
        Return mrdr.GetInt32(ordinal)
    End Function

    Public Overrides Function GetInt64(ByVal ordinal As Integer) As Long
        Return mrdr.GetInt64(ordinal)
    End Function

    Public Overrides Function GetString(ByVal ordinal As Integer) As String
        Return mrdr.GetString(ordinal)
    End Function

    Public Overrides Function GetEnumerator() As IEnumerator
        Return mrdr.GetEnumerator()
    End Function

End Class
