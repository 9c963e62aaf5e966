' Stand-in for the Oracle server's SQL dialect: turns the Oracle-only syntax of the project's SQL into
' PostgreSQL's. A full-width space counts as a blank, and the outer-join marker (+) becomes LEFT JOIN.
' Oracle's NVL, DECODE and DUAL come from stubs/oracle.sql, loaded into the database.
Imports System.Text
Imports System.Text.RegularExpressions

Friend Module OracleSql

    Public Function ToPostgres(ByVal sql As String) As String
        Dim depth = Depths(sql)
        Dim blanked = sql.Select(Function(c, i) If(c = ChrW(&H3000) AndAlso depth(i) >= 0, " "c, c)).ToArray()
        Return RewriteLevel(New String(blanked))
    End Function

    ' Rewrites every parenthesised part first, innermost first, then the joins of this level.
    Private Function RewriteLevel(ByVal text As String) As String
        Dim depth = Depths(text)
        Dim result As New StringBuilder(text.Length)
        Dim i As Integer = 0
        While i < text.Length
            If text(i) = "("c AndAlso depth(i) = 1 Then
                Dim close = i + 1
                While text(close) <> ")"c OrElse depth(close) <> 1
                    close += 1
                End While
                Dim inner = text.Substring(i + 1, close - i - 1)
                result.Append("("c).Append(If(inner.Trim() = "+", inner, RewriteLevel(inner))).Append(")"c)
                i = close + 1
            Else
                result.Append(text(i))
                i += 1
            End If
        End While
        Return OuterJoins(result.ToString())
    End Function

    ' For each character, how deep in parentheses it stands, a parenthesis counting as inside the
    ' part it opens or closes; -1 for quotes and what stands between them.
    Private Function Depths(ByVal text As String) As Integer()
        Dim result(text.Length - 1) As Integer
        Dim intDepth As Integer = 0
        Dim quoted As Boolean = False
        For i As Integer = 0 To text.Length - 1
            Dim c = text(i)
            If c = "'"c Then quoted = Not quoted
            If Not quoted AndAlso c = "("c Then intDepth += 1
            result(i) = If(quoted OrElse c = "'"c, -1, intDepth)
            If Not quoted AndAlso c = ")"c Then intDepth -= 1
        Next
        Return result
    End Function

    ' Matches of pattern that stand at this level, from position start on.
    Private Function TopMatches(ByVal text As String, ByVal pattern As String, ByVal start As Integer) As List(Of Match)
        Dim depth = Depths(text)
        Return Regex.Matches(text, pattern, RegexOptions.IgnoreCase).Cast(Of Match)().
            Where(Function(m) m.Index >= start AndAlso depth(m.Index) = 0).ToList()
    End Function

    ' Splits text at the separators of this level. Splitting on AND keeps BETWEEN x AND y whole.
    Private Function SplitTop(ByVal text As String, ByVal pattern As String) As List(Of String)
        Dim parts As New List(Of String)
        Dim start As Integer = 0
        Dim between As Boolean = False
        For Each m In TopMatches(text, pattern & "|\bBETWEEN\b", 0)
            If m.Value.ToUpperInvariant() = "BETWEEN" Then
                between = True
            ElseIf between Then
                between = False
            Else
                parts.Add(text.Substring(start, m.Index - start).Trim())
                start = m.Index + m.Length
            End If
        Next
        parts.Add(text.Substring(start).Trim())
        Return parts
    End Function

    ' In a SELECT of this level, each WHERE condition on alias.column(+) moves, marker dropped, into
    ' the ON of LEFT JOIN <the FROM item of that alias>; the other FROM items are joined with CROSS
    ' JOIN, so that the ON may name any of them.
    Private Function OuterJoins(ByVal text As String) As String
        If Not text.Contains("(+)") Then Return text
        Dim froms = TopMatches(text, "\bFROM\b", 0)
        If froms.Count = 0 Then Return text
        Dim fromAt = froms(0).Index + froms(0).Length
        Dim wheres = TopMatches(text, "\bWHERE\b", fromAt)
        If wheres.Count = 0 Then Return text
        Dim whereAt = wheres(0).Index
        Dim tails = TopMatches(text, "\b(GROUP\s+BY|ORDER\s+BY|HAVING)\b", whereAt)
        Dim endAt = If(tails.Count = 0, text.Length, tails(0).Index)

        Dim joins As New Dictionary(Of String, List(Of String))(StringComparer.OrdinalIgnoreCase)
        Dim rest As New List(Of String)
        For Each condition In SplitTop(text.Substring(whereAt + 5, endAt - whereAt - 5), "\bAND\b")
            Dim marked = Regex.Match(condition, "(\w+)\s*\.\s*\w+\s*\(\s*\+\s*\)")
            If marked.Success Then
                Dim aliasName = marked.Groups(1).Value
                If Not joins.ContainsKey(aliasName) Then joins(aliasName) = New List(Of String)
                joins(aliasName).Add(Regex.Replace(condition, "\(\s*\+\s*\)", ""))
            Else
                rest.Add(condition)
            End If
        Next

        Dim crossed As New List(Of String)
        Dim outer As New StringBuilder
        For Each item In SplitTop(text.Substring(fromAt, whereAt - fromAt), ",")
            Dim aliasName = Regex.Match(item, "(\w+)$").Value
            If joins.ContainsKey(aliasName) Then
                outer.Append(" LEFT JOIN ").Append(item).Append(" ON (").Append(String.Join(" AND ", joins(aliasName))).Append(") ")
            Else
                crossed.Add(item)
            End If
        Next
        Dim where = If(rest.Count = 0, " ", " WHERE " & String.Join(" AND ", rest) & " ")
        Return text.Substring(0, fromAt) & " " & String.Join(" CROSS JOIN ", crossed) & outer.ToString() & where & text.Substring(endAt)
    End Function

End Module
