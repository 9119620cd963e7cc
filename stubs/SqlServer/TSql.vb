' Stand-in for SQL Server: the few T-SQL forms that the program sends in plain SQL batches and
' that MariaDB words differently (a procedure call by name, a login's new password, CONVERT to a
' character type, the server's edition, the security statements and catalog views for logins,
' database users and roles). Everything else goes to MariaDB as it is.
Imports System.Text.RegularExpressions
Imports MySqlConnector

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

    ''' <summary>A bracketed or plain name in the named group.</summary>
    Private Function Named(group As String) As String
        Return String.Format("(?:\[(?<{0}>(?:[^\]]|\]\])*)\]|(?<{0}>\w+))", group)
    End Function

    Private ReadOnly CreateLogin As New Regex("^\s*CREATE\s+LOGIN\s+" & Named("name") & "\s+WITH\s+PASSWORD\s*=\s*N?'(?<password>(?:[^']|'')*)'" &
        "(?:\s*,\s*CHECK_POLICY\s*=\s*(?<policy>ON|OFF))?\s*;?\s*$", RegexOptions.IgnoreCase)
    Private ReadOnly AlterLoginPolicy As New Regex("^\s*ALTER\s+LOGIN\s+" & Named("name") & "\s+WITH\s+CHECK_POLICY\s*=\s*(?<policy>ON|OFF)\s*;?\s*$", RegexOptions.IgnoreCase)
    Private ReadOnly DropPrincipal As New Regex("^\s*DROP\s+(?<kind>LOGIN|USER|ROLE)\s+" & Named("name") & "\s*;?\s*$", RegexOptions.IgnoreCase)
    Private ReadOnly CreateRole As New Regex("^\s*CREATE\s+ROLE\s+" & Named("name") & "\s*;?\s*$", RegexOptions.IgnoreCase)
    Private ReadOnly CreateUser As New Regex("^\s*CREATE\s+USER\s+" & Named("name") & "\s+(?:FOR|FROM)\s+LOGIN\s+" & Named("login") &
        "(?:\s+WITH\s+DEFAULT_SCHEMA\s*=\s*" & Named("schema") & ")?\s*;?\s*$", RegexOptions.IgnoreCase)

    ''' <summary>
    ''' A database user is its login's grants on the current database (CREATE USER gives the
    ''' least one, SHOW VIEW, as SQL Server's CONNECT); DROP USER takes them away and leaves the
    ''' login, which other databases may use. Only an unknown login is an error (15151).
    ''' </summary>
    Private Const DropUserBlock As String =
        "BEGIN NOT ATOMIC" & vbLf &
        "  IF NOT EXISTS (SELECT 1 FROM mysql.global_priv WHERE User = @name AND Host = '%') THEN" & vbLf &
        "    SIGNAL SQLSTATE '42000' SET MYSQL_ERRNO = 15151, MESSAGE_TEXT = @message;" & vbLf &
        "  END IF;" & vbLf &
        "  IF EXISTS (SELECT 1 FROM mysql.db WHERE User = @name AND Host = '%' AND Db = DATABASE()) THEN" & vbLf &
        "    REVOKE ALL PRIVILEGES ON * FROM {0};" & vbLf &
        "  END IF;" & vbLf &
        "END"

    ''' <summary>
    ''' A new role is also administered by the database's owner, the definer its procedures run as
    ''' (SQL Server's dbo), so that they can give it members.
    ''' </summary>
    Private Const CreateRoleBlock As String =
        "BEGIN NOT ATOMIC" & vbLf &
        "  DECLARE owner VARCHAR(400) DEFAULT (SELECT DEFINER FROM information_schema.ROUTINES WHERE ROUTINE_SCHEMA = DATABASE() ORDER BY ROUTINE_NAME LIMIT 1);" & vbLf &
        "  CREATE ROLE {0};" & vbLf &
        "  IF owner IS NOT NULL AND owner <> CURRENT_USER() THEN" & vbLf &
        "    SET @standin_sql = CONCAT('GRANT ', QUOTE(@name), ' TO ', QUOTE(SUBSTRING_INDEX(owner, '@', 1)), '@', QUOTE(SUBSTRING_INDEX(owner, '@', -1)), ' WITH ADMIN OPTION');" & vbLf &
        "    PREPARE standin_stmt FROM @standin_sql; EXECUTE standin_stmt; DEALLOCATE PREPARE standin_stmt;" & vbLf &
        "  END IF;" & vbLf &
        "END"

    ''' <summary>
    ''' sys.sql_logins: the accounts at any host ('%'); a login's password policy is checked while
    ''' its password follows the server's lifetime (CHECK_POLICY = OFF is PASSWORD EXPIRE NEVER).
    ''' sys.database_principals: the accounts (SQL_USER) and roles (DATABASE_ROLE) with grants on
    ''' the current database. Names compare without case, as under SQL Server's default collation.
    ''' </summary>
    Private ReadOnly SqlLogins As New Regex("\bsys\.sql_logins\b", RegexOptions.IgnoreCase)
    Private Const SqlLoginsTable As String =
        "(SELECT CONVERT(User USING utf8mb4) COLLATE utf8mb4_general_ci AS name, 'S' AS type, 'SQL_LOGIN' AS type_desc, " &
        "IF(JSON_VALUE(Priv, '$.account_locked') = 'true', 1, 0) AS is_disabled, " &
        "IF(COALESCE(JSON_VALUE(Priv, '$.password_lifetime'), -1) <> 0, 1, 0) AS is_policy_checked, " &
        "IF(COALESCE(JSON_VALUE(Priv, '$.password_lifetime'), -1) <> 0, 1, 0) AS is_expiration_checked " &
        "FROM mysql.global_priv WHERE Host = '%') AS sql_logins"
    Private ReadOnly DatabasePrincipals As New Regex("\bsys\.database_principals\b", RegexOptions.IgnoreCase)
    Private Const DatabasePrincipalsTable As String =
        "(SELECT CONVERT(User USING utf8mb4) COLLATE utf8mb4_general_ci AS name, IF(Host = '', 'R', 'S') AS type, " &
        "IF(Host = '', 'DATABASE_ROLE', 'SQL_USER') AS type_desc, IF(Host = '', NULL, 'dbo') AS default_schema_name " &
        "FROM mysql.db WHERE Db = DATABASE() AND Host IN ('%', '')) AS database_principals"
    Private ReadOnly CollateDatabaseDefault As New Regex("\s+COLLATE\s+DATABASE_DEFAULT\b", RegexOptions.IgnoreCase)

    ''' <summary>
    ''' The MariaDB command for a batch: a security statement (CREATE/ALTER/DROP LOGIN, CREATE/DROP
    ''' USER, CREATE/DROP ROLE) as its MariaDB statement with values as parameters, anything else
    ''' as ToMariaDb words it. A login is the account 'name'@'%', a role a MariaDB role.
    ''' </summary>
    Friend Function Command(sql As String, db As MySqlConnection) As MySqlCommand
        Dim cmd As New MySqlCommand(Nothing, db)
        Dim m As Match = CreateLogin.Match(sql)
        If m.Success Then
            cmd.CommandText = "CREATE USER " & Account(Unbracket(m, "name")) & " IDENTIFIED BY @password" &
                If(String.Equals(m.Groups("policy").Value, "OFF", StringComparison.OrdinalIgnoreCase), " PASSWORD EXPIRE NEVER", "")
            cmd.Parameters.AddWithValue("@password", m.Groups("password").Value.Replace("''", "'"))
            Return cmd
        End If
        m = AlterLoginPolicy.Match(sql)
        If m.Success Then
            cmd.CommandText = "ALTER USER " & Account(Unbracket(m, "name")) &
                If(String.Equals(m.Groups("policy").Value, "OFF", StringComparison.OrdinalIgnoreCase), " PASSWORD EXPIRE NEVER", " PASSWORD EXPIRE DEFAULT")
            Return cmd
        End If
        m = CreateRole.Match(sql)
        If m.Success Then
            cmd.CommandText = String.Format(CreateRoleBlock, Quoted(Unbracket(m, "name")))
            cmd.Parameters.AddWithValue("@name", Unbracket(m, "name"))
            Return cmd
        End If
        m = CreateUser.Match(sql)
        If m.Success Then
            cmd.CommandText = "GRANT SHOW VIEW ON * TO " & Account(Unbracket(m, "login"))
            Return cmd
        End If
        m = DropPrincipal.Match(sql)
        If m.Success Then
            Dim name As String = Unbracket(m, "name")
            Select Case m.Groups("kind").Value.ToUpperInvariant()
                Case "LOGIN"
                    cmd.CommandText = "DROP USER " & Account(name)
                Case "ROLE"
                    cmd.CommandText = "DROP ROLE " & Quoted(name)
                Case Else
                    cmd.CommandText = String.Format(DropUserBlock, Account(name))
                    cmd.Parameters.AddWithValue("@name", name)
                    cmd.Parameters.AddWithValue("@message", String.Format("Cannot drop the user '{0}', because it does not exist or you do not have permission.", name))
            End Select
            Return cmd
        End If
        cmd.CommandText = ToMariaDb(sql)
        Return cmd
    End Function

    Private Function Unbracket(m As Match, group As String) As String
        Return m.Groups(group).Value.Replace("]]", "]")
    End Function

    Private ReadOnly CharConvert As New Regex("\bCONVERT\s*\(\s*N?(VAR)?CHAR\s*(\(\s*(MAX|\d+)\s*\))?\s*,", RegexOptions.IgnoreCase)
    Private ReadOnly Edition As New Regex("\bSERVERPROPERTY\s*\(\s*N?'edition'\s*\)", RegexOptions.IgnoreCase)

    ''' <summary>
    ''' CONVERT(VARCHAR(MAX), x) (T-SQL's type-first CONVERT to a character type) becomes
    ''' CAST(x AS CHAR); SERVERPROPERTY('edition') becomes MariaDB's own @@version_comment.
    ''' </summary>
    Friend Function ToMariaDb(sql As String) As String
        sql = Edition.Replace(sql, "@@version_comment")
        sql = SqlLogins.Replace(sql, SqlLoginsTable)
        sql = DatabasePrincipals.Replace(sql, DatabasePrincipalsTable)
        sql = CollateDatabaseDefault.Replace(sql, "")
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
        Return Quoted(login) & "@'%'"
    End Function

    ''' <summary>A name as a MariaDB quoted string (a role, or the user part of an account).</summary>
    Private Function Quoted(name As String) As String
        Return "'" & name.Replace("\", "\\").Replace("'", "''") & "'"
    End Function
End Module
