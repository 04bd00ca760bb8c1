' Stand-in for SQL Server (see README): the plain SQL texts the program sends, recognised by shape
' and carried out on MariaDB's own terms. A SQL login is a MariaDB account ('name'@'%'), a database
' user is its login's rights on the database, a database role is a MariaDB role. Any other text
' goes to MariaDB as it stands. A login's CHECK_POLICY is its password expiry (OFF: never expires).
Imports System.Globalization
Imports System.Text.RegularExpressions

Friend Module SqlShapes

    Friend Class Shape
        Public ErrorNumber As Integer
        Public ErrorText As String
        Public ProcName As String
        Public Args As List(Of TdsSession.RpcArg)
        Public DropUser As String
        Public Sql As String
        Public Values As New List(Of Object)
    End Class

    Private Const Ident As String = "(\[(?:[^\]]|\]\])+\]|\w+)"
    Private Const Literal As String = "N?'((?:[^']|'')*)'"
    Private Const Opts As RegexOptions = RegexOptions.IgnoreCase Or RegexOptions.Singleline

    ' The accounts whose rights on the current database make up the database user @p0 ('{ns}_{user}').
    Friend Const UserLogins As String = "SELECT DISTINCT User FROM mysql.db WHERE Db = DATABASE() AND (User = @p0 OR RIGHT(User, CHAR_LENGTH(@p0) + 1) = CONCAT('_', @p0))"

    Private ReadOnly Unsupported As New Regex("\bBACKUP\s+DATABASE\b|\bRESTORE\s+DATABASE\b|\bAS\s+COPY\s+OF\b|\bSERVICE_OBJECTIVE\b|\bsys\.database_service_objectives\b|\bsys\.dm_database_copies\b", Opts)
    Private ReadOnly ProcCall As New Regex("^(EXEC(?:UTE)?\s+)?((?:\[?dbo\]?\.)?\[?\w+\]?)((?:(?:\s+|\s*,\s*)@\w+\s*=\s*(?:N?'(?:[^']|'')*'|-?[\d.]+|NULL))*)$", Opts)
    Private ReadOnly ProcArg As New Regex("@(\w+)\s*=\s*(?:" & Literal & "|(-?[\d.]+)|NULL)", Opts)

    ''' <summary>
    ''' CREATE USER … FOR LOGIN, which in SQL Server makes a database user mapped to the login, here
    ''' only grants the login EXECUTE on the current database; the user name and DEFAULT_SCHEMA are
    ''' ignored.
    ''' </summary>
    Private ReadOnly Rules As New List(Of (Pattern As Regex, Build As Func(Of Match, Shape))) From {
        (New Regex("SERVERPROPERTY\s*\(\s*'edition'\s*\).*\bAS\s+\[?(\w+)\]?$", Opts),
            Function(m) Sql($"SELECT CONCAT('MariaDB ', VERSION(), ' (SQL Server stand-in)') AS `{m.Groups(1).Value}`")),
        (New Regex("^SELECT\s+(\*|name\s+AS\s+(\w+))\s+FROM\s+sys\.sql_logins\s+WHERE\s+(.*?)\bname\s+COLLATE\s+DATABASE_DEFAULT\s*(=|LIKE)\s*\(?\s*" & Literal & "\s*\)?$", Opts),
            Function(m) Sql($"SELECT User AS `{If(m.Groups(2).Success, m.Groups(2).Value, "name")}` FROM mysql.global_priv WHERE Host = '%' AND LOWER(User) {m.Groups(4).Value} LOWER(@p0)" &
                            If(m.Groups(3).Value.ToLower().Contains("is_policy_checked"), " AND IFNULL(JSON_VALUE(Priv, '$.password_lifetime'), -1) <> 0", ""), Unquote(m.Groups(5)))),
        (New Regex("^SELECT\s+\*\s+FROM\s+sys\.database_principals\s+WHERE\s+name\s*=\s*" & Literal & "$", Opts),
            Function(m) Sql($"SELECT @p0 AS name FROM DUAL WHERE EXISTS ({UserLogins}) OR EXISTS (SELECT 1 FROM mysql.user WHERE is_role = 'Y' AND User = @p0)", Unquote(m.Groups(1)))),
        (New Regex("^CREATE\s+LOGIN\s+" & Ident & "\s+WITH\s+PASSWORD\s*=\s*" & Literal & "(\s*,\s*CHECK_POLICY\s*=\s*OFF)?$", Opts),
            Function(m) Sql("CREATE USER @p0 IDENTIFIED BY @p1" & If(m.Groups(3).Success, " PASSWORD EXPIRE NEVER", ""), Unbracket(m.Groups(1)), Unquote(m.Groups(2)))),
        (New Regex("^ALTER\s+LOGIN\s+" & Ident & "\s+WITH\s+PASSWORD\s*=\s*" & Literal & "$", Opts),
            Function(m) Sql("ALTER USER @p0 IDENTIFIED BY @p1", Unbracket(m.Groups(1)), Unquote(m.Groups(2)))),
        (New Regex("^ALTER\s+LOGIN\s+" & Ident & "\s+WITH\s+CHECK_POLICY\s*=\s*(ON|OFF)$", Opts),
            Function(m) Sql("ALTER USER @p0 PASSWORD EXPIRE " & If(m.Groups(2).Value.ToUpper() = "OFF", "NEVER", "DEFAULT"), Unbracket(m.Groups(1)))),
        (New Regex("^DROP\s+LOGIN\s+" & Ident & "$", Opts),
            Function(m) Sql("DROP USER @p0", Unbracket(m.Groups(1)))),
        (New Regex("^CREATE\s+USER\s+" & Ident & "\s+FOR\s+LOGIN\s+" & Ident & "(\s+WITH\s+DEFAULT_SCHEMA\s*=\s*\[?dbo\]?)?$", Opts),
            Function(m) Sql("GRANT EXECUTE ON * TO @p0", Unbracket(m.Groups(2)))),
        (New Regex("^DROP\s+USER\s+" & Ident & "$", Opts),
            Function(m) New Shape With {.DropUser = Unbracket(m.Groups(1))}),
        (New Regex("^(CREATE|DROP)\s+ROLE\s+" & Ident & "$", Opts),
            Function(m) Sql(m.Groups(1).Value.ToUpper() & " ROLE @p0", Unbracket(m.Groups(2)))),
        (New Regex("^IF\s+EXISTS\s*\(\s*SELECT\s+name\s+FROM\s+master\.dbo\.sysdatabases\s+WHERE\s+name\s*=\s*" & Literal & "\s*\)\s*DROP\s+DATABASE\s+" & Ident & "$", Opts),
            Function(m) Sql($"DROP DATABASE IF EXISTS `{Unbracket(m.Groups(2)).Replace("`", "``")}`"))
    }

    Friend Function Translate(text As String) As Shape
        text = text.Trim().TrimEnd(";"c).Trim()
        Dim m = Unsupported.Match(text)
        ' SQL Server itself runs BACKUP DATABASE and RESTORE DATABASE; here any text that names
        ' either is refused with error 40514 and nothing is run.
        If m.Success Then Return New Shape With {.ErrorNumber = 40514, .ErrorText = $"'{m.Value.ToUpper()}' is not supported by this SQL Server stand-in (MariaDB)."}

        m = ProcCall.Match(text)
        ' SQL Server also runs a bare procedure name that starts a batch; here a name with neither
        ' EXEC nor a dot is not taken as a call.
        If m.Success AndAlso (m.Groups(1).Success OrElse m.Groups(2).Value.ToLower().Contains(".")) Then
            Dim args = ProcArg.Matches(m.Groups(3).Value).Cast(Of Match).Select(
                Function(a) New TdsSession.RpcArg With {.Name = "@" & a.Groups(1).Value,
                    .Value = If(a.Groups(2).Success, Unquote(a.Groups(2)), If(a.Groups(3).Success, CObj(Decimal.Parse(a.Groups(3).Value, CultureInfo.InvariantCulture)), DBNull.Value))})
            Return New Shape With {.ProcName = m.Groups(2).Value, .Args = args.ToList()}
        End If

        For Each rule In Rules
            m = rule.Pattern.Match(text)
            If m.Success Then Return rule.Build(m)
        Next
        Return New Shape With {.Sql = text}
    End Function

    Private Function Sql(text As String, ParamArray values As Object()) As Shape
        Return New Shape With {.Sql = text, .Values = values.ToList()}
    End Function

    Private Function Unquote(g As Group) As String
        Return g.Value.Replace("''", "'")
    End Function

    Private Function Unbracket(g As Group) As String
        Return If(g.Value.StartsWith("["), g.Value.Substring(1, g.Value.Length - 2).Replace("]]", "]"), g.Value)
    End Function

End Module
