' Stand-in for SQL Server: the few T-SQL forms that the program sends in plain SQL batches and
' that MariaDB words differently (a procedure call by name, a login's new password, CONVERT to a
' character type, the server's edition). Everything else goes to MariaDB as it is.
Imports System.Text.RegularExpressions

Friend Module TSql
    ''' <summary>ALTER LOGIN [name] WITH PASSWORD = N'new' [OLD_PASSWORD = N'old'] (a login is a MariaDB user).</summary>
    Friend ReadOnly AlterLoginPassword As New Regex(
        "^\s*ALTER\s+LOGIN\s+(\[(?<name>(?:[^\]]|\]\])*)\]|(?<name>\w+))\s+WITH\s+PASSWORD\s*=\s*N?'(?<new>(?:[^']|'')*)'" &
        "(\s*,?\s*OLD_PASSWORD\s*=\s*N?'(?<old>(?:[^']|'')*)')?\s*;?\s*$", RegexOptions.IgnoreCase)

    ''' <summary>A procedure call: EXEC name @a = 'x', @b = 1, or the bare name first in the batch.</summary>
    Private ReadOnly ExecProcedure As New Regex(
        "^\s*(?:EXEC(?:UTE)?\s+(?<proc>[\w.\[\]]+)(?:\s+(?<args>\S.*?))?|(?!(?:SELECT|SET|DECLARE|PRINT|INSERT|UPDATE|DELETE)\s)(?<proc>[\w.\[\]]+)\s+(?<args>@.*?))\s*;?\s*$",
        RegexOptions.IgnoreCase Or RegexOptions.Singleline)
    Private ReadOnly ExecArgument As New Regex(
        "\G\s*,?\s*(?<name>@\w+)\s*=\s*(?:N?'(?<text>(?:[^']|'')*)'|(?<number>-?\d+(?:\.\d+)?)|(?<null>NULL))\s*", RegexOptions.IgnoreCase)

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

    ''' <summary>
    ''' The procedure and its named literal arguments when the batch is one procedure call;
    ''' Nothing otherwise.
    ''' </summary>
    Friend Function ProcedureCall(sql As String, ByRef args As List(Of RpcParam)) As String
        Dim m As Match = ExecProcedure.Match(sql)
        If Not m.Success Then Return Nothing
        args = New List(Of RpcParam)
        Dim text As String = m.Groups("args").Value
        Dim pos As Integer = 0
        While pos < text.Length
            Dim a As Match = ExecArgument.Match(text, pos)
            If Not a.Success Then Return Nothing
            Dim value As Object = DBNull.Value
            If a.Groups("text").Success Then
                value = a.Groups("text").Value.Replace("''", "'")
            ElseIf a.Groups("number").Success Then
                value = Decimal.Parse(a.Groups("number").Value, Globalization.CultureInfo.InvariantCulture)
            End If
            args.Add(New RpcParam With {.Ordinal = args.Count, .Name = a.Groups("name").Value, .Value = value})
            pos = a.Index + a.Length
        End While
        Return m.Groups("proc").Value
    End Function

    ''' <summary>A MariaDB account name for a login: the quoted user at any host ('%'), as database/ makes them.</summary>
    Friend Function Account(login As String) As String
        Return "'" & login.Replace("\", "\\").Replace("'", "''") & "'@'%'"
    End Function
End Module
