' Stand-in for SQL Server: the few T-SQL forms that the program sends in plain SQL batches and
' that MariaDB words differently. Everything else goes to MariaDB as it is.
Imports System.Text.RegularExpressions

Friend Module TSql
    ''' <summary>ALTER LOGIN [name] WITH PASSWORD = N'new' [OLD_PASSWORD = N'old'] (a login is a MariaDB user).</summary>
    Friend ReadOnly AlterLoginPassword As New Regex(
        "^\s*ALTER\s+LOGIN\s+(\[(?<name>(?:[^\]]|\]\])*)\]|(?<name>\w+))\s+WITH\s+PASSWORD\s*=\s*N?'(?<new>(?:[^']|'')*)'" &
        "(\s*,?\s*OLD_PASSWORD\s*=\s*N?'(?<old>(?:[^']|'')*)')?\s*;?\s*$", RegexOptions.IgnoreCase)

    Private ReadOnly CharConvert As New Regex("\bCONVERT\s*\(\s*N?(VAR)?CHAR\s*(\(\s*(MAX|\d+)\s*\))?\s*,", RegexOptions.IgnoreCase)
    Private ReadOnly Edition As New Regex("\bSERVERPROPERTY\s*\(\s*N?'edition'\s*\)", RegexOptions.IgnoreCase)

    ''' <summary>
    ''' CONVERT(VARCHAR(MAX), x) (T-SQL's type-first CONVERT to a character type) becomes
    ''' CAST(x AS CHAR); SERVERPROPERTY('edition') becomes MariaDB's own @@version_comment.
    ''' </summary>
    Friend Function ToMariaDb(sql As String) As String
        sql = Edition.Replace(sql, "@@version_comment")
        Dim m As Match = CharConvert.Match(sql)
        While m.Success
            Dim start As Integer = m.Index + m.Length
            Dim comma As Integer = -1
            Dim close As Integer = ClosingParen(sql, start, comma)
            If close < 0 Then Exit While
            Dim expression As String = sql.Substring(start, If(comma >= 0, comma, close) - start).Trim()
            sql = sql.Substring(0, m.Index) & "CAST(" & expression & " AS CHAR)" & sql.Substring(close + 1)
            m = CharConvert.Match(sql, m.Index + 5)
        End While
        Return sql
    End Function

    ''' <summary>The ')' that closes the call whose arguments start at start, and its first top-level comma.</summary>
    Private Function ClosingParen(sql As String, start As Integer, ByRef comma As Integer) As Integer
        Dim depth As Integer = 0
        Dim quote As Char = Nothing
        For i As Integer = start To sql.Length - 1
            Dim c As Char = sql(i)
            If quote <> Nothing Then
                If c = quote Then quote = Nothing
            ElseIf c = "'"c OrElse c = """"c Then
                quote = c
            ElseIf c = "("c Then
                depth += 1
            ElseIf c = ")"c Then
                If depth = 0 Then Return i
                depth -= 1
            ElseIf c = ","c AndAlso depth = 0 AndAlso comma < 0 Then
                comma = i
            End If
        Next
        Return -1
    End Function

    ''' <summary>A MariaDB account name for a login: a quoted user at localhost, where the stand-in connects from.</summary>
    Friend Function Account(login As String) As String
        Return "'" & login.Replace("\", "\\").Replace("'", "''") & "'@'localhost'"
    End Function
End Module
