' Stand-in for SQL Server (see README): one client connection. It speaks TDS 7.4 without
' encryption (pre-login, login, SQL batches, RPC, attention) and hands the work to MariaDB on a
' connection opened with the login's own user name and password.
Imports System.Collections.Concurrent
Imports System.Diagnostics
Imports System.IO
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports MySqlConnector

''' <summary>
''' Serves one TDS client. Run answers the pre-login and login messages in that order and opens a
''' MariaDB connection with the login's credentials. After that, a background reader thread queues
''' each request message, and the loop in Run takes them one at a time. It turns batches and RPC
''' calls into MariaDB commands and writes the answer tokens into _out, which Send splits into
''' packets. The reader sets _attention and cancels the running command when an attention arrives.
''' It queues Nothing when the client goes away, which ends the loop. All token writers share _w and
''' _out, so each response is built whole before Send empties them.
''' </summary>
Friend Class TdsSession

    Private Const PacketSize As Integer = 4096

    Private ReadOnly _client As TcpClient
    Private ReadOnly _stream As NetworkStream
    Private ReadOnly _out As New MemoryStream
    Private ReadOnly _w As BinaryWriter
    Private ReadOnly _requests As New BlockingCollection(Of Message)
    Private _db As MySqlConnection
    Private _login As MySqlConnectionStringBuilder
    Private _cmd As MySqlCommand
    ' Set by the reader when an attention arrives; the handler answers it in place of the cut response.
    Private _attention As Integer
    Private _attentionsAnswered As Integer

    Private Class Message
        Public Type As Byte
        Public Data As Byte()
    End Class

    Friend Class RpcArg
        Public Name As String
        Public IsOutput As Boolean
        Public Type As TdsType
        Public Value As Object
    End Class

    Public Sub New(client As TcpClient)
        _client = client
        _stream = client.GetStream()
        _w = New BinaryWriter(_out, Encoding.Unicode)
    End Sub

#Region " Connection "

    Public Sub Run()
        Try
            Dim m = ReadMessage()
            If m Is Nothing OrElse m.Type <> &H12 Then Return
            SendPreLogin()
            m = ReadMessage()
            If m Is Nothing OrElse m.Type <> &H10 OrElse Not Login(m.Data) Then Return

            ' Requests are read on their own thread so that an attention can cancel the running command.
            Dim reader As New Thread(AddressOf ReadRequests) With {.IsBackground = True}
            reader.Start()
            Do
                m = _requests.Take()
                If m Is Nothing Then Exit Do
                Try
                    Select Case m.Type
                        Case &H1 : RunBatch(Encoding.Unicode.GetString(m.Data, HeadersLength(m.Data), m.Data.Length - HeadersLength(m.Data)))
                        Case &H3 : RunRpc(m.Data)
                        Case &H6
                            If _attentionsAnswered > 0 Then _attentionsAnswered -= 1 : Continue Do
                            Interlocked.Exchange(_attention, 0)
                            Done(&HFD, &H20, 0, 0)
                        Case Else
                            ErrorToken(40514, 16, $"'TDS request type {m.Type}' is not supported by this SQL Server stand-in.")
                            Done(&HFD, 2, 0, 0)
                    End Select
                Catch ex As Exception When TypeOf ex IsNot IOException
                    _out.SetLength(0)
                    ErrorToken(If(TypeOf ex Is MySqlException, Number(DirectCast(ex, MySqlException)), If(TypeOf ex Is NotSupportedException, 40514, 50000)), 16, ex.Message)
                    Done(If(m.Type = &H3, &HFE, &HFD), 2, 0, 0)
                End Try
                If m.Type <> &H6 AndAlso Interlocked.Exchange(_attention, 0) = 1 Then
                    _out.SetLength(0)
                    Done(&HFD, &H20, 0, 0)
                    _attentionsAnswered += 1
                End If
                Send()
                ' A lost MariaDB connection closes this one too, as a lost server would.
                If _db.State <> ConnectionState.Open Then Exit Do
            Loop
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is ObjectDisposedException
        Catch ex As Exception
            Console.Error.WriteLine(ex)
        Finally
            _db?.Dispose()
            ' Ended here, the session closes gracefully so that what it sent last arrives (see Program).
            If _client.Connected Then _client.LingerState = New LingerOption(False, 0)
            _client.Close()
        End Try
    End Sub

    Private Sub ReadRequests()
        Try
            Do
                Dim m = ReadMessage()
                If m Is Nothing Then Exit Do
                If m.Type = &H6 Then
                    Interlocked.Exchange(_attention, 1)
                    CancelCommand()
                End If
                _requests.Add(m)
            Loop
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is ObjectDisposedException
        End Try
        ' A client gone away leaves nothing to wait for.
        CancelCommand()
        _requests.Add(Nothing)
    End Sub

    Private Sub CancelCommand()
        Try
            _cmd?.Cancel()
        Catch ex As Exception
        End Try
    End Sub

    Private Function ReadMessage() As Message
        Dim data As New MemoryStream, header(7) As Byte, type As Byte
        Do
            If Not ReadExactly(header) Then Return Nothing
            type = header(0)
            Dim body(header(2) * 256 + header(3) - 9) As Byte
            If Not ReadExactly(body) Then Return Nothing
            data.Write(body, 0, body.Length)
        Loop Until (header(1) And 1) = 1
        Return New Message With {.Type = type, .Data = data.ToArray()}
    End Function

    Private Function ReadExactly(buffer As Byte()) As Boolean
        Dim n = 0
        While n < buffer.Length
            Dim r = _stream.Read(buffer, n, buffer.Length - n)
            If r <= 0 Then Return False
            n += r
        End While
        Return True
    End Function

    ' Sends what the tokens wrote as one response message, in packets of the default size.
    Private Sub Send()
        _w.Flush()
        Dim data = _out.ToArray()
        _out.SetLength(0)
        Dim pos = 0, id As Byte = 1
        Do
            Dim n = Math.Min(PacketSize - 8, data.Length - pos)
            ' Bytes 4 and 5 of each header, which SQL Server fills with the session's SPID, stay
            ' zero here. Every message is cut at 4096-byte packets whatever packet size the login
            ' asked for.
            Dim header As Byte() = {4, CByte(If(pos + n >= data.Length, 1, 0)), CByte((n + 8) >> 8), CByte((n + 8) And &HFF), 0, 0, id, 0}
            _stream.Write(header, 0, 8)
            _stream.Write(data, pos, n)
            pos += n
            id = CByte((id + 1) Mod 256)
        Loop While pos < data.Length
    End Sub

    Private Shared Function HeadersLength(data As Byte()) As Integer
        Return BitConverter.ToInt32(data, 0)
    End Function

#End Region

#Region " Pre-login and login "

    Private Sub SendPreLogin()
        ' VERSION 15.0.2000, ENCRYPTION not supported, INSTOPT, THREADID (empty), MARS off.
        Dim payload As Byte() = {0, 0, 26, 0, 6, 1, 0, 32, 0, 1, 2, 0, 33, 0, 1, 3, 0, 34, 0, 0, 4, 0, 34, 0, 1, &HFF,
                                 15, 0, &H7, &HD0, 0, 0, 2, 0, 0}
        _w.Write(payload)
        Send()
    End Sub

    Private Function Login(data As Byte()) As Boolean
        Dim field = Function(at As Integer) As Byte()
                        Dim bytes(BitConverter.ToUInt16(data, at + 2) * 2 - 1) As Byte
                        Array.Copy(data, BitConverter.ToUInt16(data, at), bytes, 0, bytes.Length)
                        Return bytes
                    End Function
        Dim user = Encoding.Unicode.GetString(field(40))
        Dim database = Encoding.Unicode.GetString(field(68))
        ' The password is sent with each byte's nibbles swapped and XORed with A5.
        Dim password = Encoding.Unicode.GetString(field(44).Select(Function(b) CByte((((b Xor &HA5) << 4) Or ((b Xor &HA5) >> 4)) And &HFF)).ToArray())
        Console.WriteLine($"Login of '{user}' to '{database}' (TDS {BitConverter.ToUInt32(data, 4):X8})")

        Dim csb As New MySqlConnectionStringBuilder With {
            .Server = MariaDbHost, .Port = CUInt(MariaDbPort), .UserID = user, .Password = password,
            .AllowUserVariables = True, .GuidFormat = MySqlGuidFormat.None, .SslMode = MySqlSslMode.None,
            .DefaultCommandTimeout = 0, .ConvertZeroDateTime = True, .Pooling = False}
        If database <> "" AndAlso Not database.Equals("master", StringComparison.OrdinalIgnoreCase) Then csb.Database = database
        _login = csb
        Try
            _db = New MySqlConnection(csb.ConnectionString)
            AddHandler _db.InfoMessage, AddressOf OnInfoMessage
            _db.Open()
        Catch ex As MySqlException
            Console.WriteLine($"Login of '{user}' refused: {ex.Message}")
            If ex.Number = 1049 OrElse ex.Number = 1044 Then ErrorToken(4060, 11, $"Cannot open database ""{database}"" requested by the login. The login failed.")
            ErrorToken(18456, 14, $"Login failed for user '{user}'." & If(ex.Number = 1045, "", " " & ex.Message))
            Done(&HFD, 2, 0, 0)
            Send()
            Return False
        End Try

        Dim progName = "Microsoft SQL Server"
        _w.Write(CByte(&HAD)) : _w.Write(CUShort(10 + progName.Length * 2))
        ' LOGINACK always reports TDS version 74000004, whatever the login's version field holds;
        ' SQL Server answers with the version it settled on with the client.
        _w.Write(CByte(1)) : _w.Write(New Byte() {&H74, 0, 0, 4})
        BVarChar(progName) : _w.Write(New Byte() {15, 0, &H7, &HD0})
        ' Only database and collation ENVCHANGEs are sent; SQL Server's login response also
        ' carries language and packet-size changes.
        EnvChange(1, If(csb.Database = "", "master", csb.Database), "master")
        _w.Write(CByte(&HE3)) : _w.Write(CUShort(8)) : _w.Write(CByte(7)) : _w.Write(CByte(5)) : _w.Write(TdsType.Collation) : _w.Write(CByte(0))
        ' As SQL Server 2014 and later, session recovery is acknowledged when the login asks for it, so the
        ' client logs a pooled connection in again when its session is gone (this stand-in restarted) rather
        ' than failing on it with "Snix_Read".
        If SessionRecoveryRequested(data) Then _w.Write(CByte(&HAE)) : _w.Write(CByte(1)) : _w.Write(0) : _w.Write(CByte(&HFF))
        Done(&HFD, 0, 0, 0)
        Send()
        Return True
    End Function

    ' The login's feature extension (flag 0x10 of OptionFlags3; ibExtension points at its offset) names feature 1.
    Private Shared Function SessionRecoveryRequested(data As Byte()) As Boolean
        If (data(27) And &H10) = 0 Then Return False
        Dim at = BitConverter.ToInt32(data, BitConverter.ToUInt16(data, 56))
        While at < data.Length AndAlso data(at) <> &HFF
            If data(at) = 1 Then Return True
            at += 5 + BitConverter.ToInt32(data, at + 1)
        End While
        Return False
    End Function

#End Region

#Region " Requests "

    Private Sub RunRpc(data As Byte())
        Dim r As New BinaryReader(New MemoryStream(data), Encoding.Unicode)
        r.BaseStream.Position = HeadersLength(data)
        Dim nameLength = r.ReadUInt16()
        If nameLength = &HFFFF Then Throw New NotSupportedException("This SQL Server stand-in runs stored procedures by name only (no sp_executesql).")
        Dim name = Encoding.Unicode.GetString(r.ReadBytes(nameLength * 2))
        r.ReadUInt16()
        Dim args As New List(Of RpcArg)
        While r.BaseStream.Position < data.Length
            Dim n = r.ReadByte()
            If n = &H80 OrElse n = &HFF Then Exit While
            ' An argument sent without a name gets an empty name, and RunProc refuses it with
            ' error 8145. SQL Server binds unnamed RPC parameters by position.
            Dim arg As New RpcArg With {.Name = Encoding.Unicode.GetString(r.ReadBytes(n * 2)), .IsOutput = (r.ReadByte() And 1) = 1}
            arg.Type = TdsType.Read(r)
            arg.Value = arg.Type.ReadValue(r)
            args.Add(arg)
        End While
        RunProc(name, args, True)
    End Sub

    ''' <summary>
    ''' usp_X @A, @B OUTPUT becomes CALL usp_X(?, @var) with the values bound in the procedure's
    ''' parameter order; INOUT and OUT parameters go through user variables read back afterwards.
    ''' </summary>
    Private Sub RunProc(name As String, args As List(Of RpcArg), isRpc As Boolean)
        ' Schema and database parts of the name are dropped, so the procedure is looked up only in
        ' the session's current database, unlike SQL Server, which resolves the qualified name.
        Dim proc = name.Split("."c).Last().Trim("["c, "]"c)
        Dim formal = Query("SELECT p.PARAMETER_NAME, p.PARAMETER_MODE FROM information_schema.ROUTINES r " &
                           "LEFT JOIN information_schema.PARAMETERS p ON p.SPECIFIC_SCHEMA = r.ROUTINE_SCHEMA AND p.SPECIFIC_NAME = r.ROUTINE_NAME " &
                           "WHERE r.ROUTINE_SCHEMA = DATABASE() AND r.ROUTINE_NAME = @p0 AND r.ROUTINE_TYPE = 'PROCEDURE' ORDER BY p.ORDINAL_POSITION", proc)
        Dim finish = If(isRpc, &HFE, &HFD)
        If formal.Count = 0 Then
            ErrorToken(2812, 16, $"Could not find stored procedure '{proc}'.")
            Done(finish, 2, 0, 0)
            Return
        End If
        formal.RemoveAll(Function(f) TypeOf f(0) Is DBNull)
        For Each arg In args
            If Not formal.Any(Function(f) Same(f(0), arg.Name)) Then
                ErrorToken(8145, 16, $"{arg.Name} is not a parameter for procedure {proc}.")
                Done(finish, 2, 0, 0)
                Return
            End If
        Next

        Dim cmd As New MySqlCommand With {.Connection = _db}
        Dim sets As New List(Of String), callArgs As New List(Of String), outs As New List(Of RpcArg)
        For i = 0 To formal.Count - 1
            Dim f = formal(i)
            Dim arg = args.FirstOrDefault(Function(a) Same(f(0), a.Name))
            cmd.Parameters.AddWithValue("@p" & i, If(arg?.Value, DBNull.Value))
            If CStr(f(1)) = "IN" Then
                callArgs.Add("@p" & i)
            Else
                sets.Add($"@__tds{i} = @p{i}")
                callArgs.Add("@__tds" & i)
                If arg IsNot Nothing AndAlso arg.IsOutput Then outs.Add(arg)
            End If
        Next
        cmd.CommandText = If(sets.Count > 0, "SET " & String.Join(", ", sets) & "; ", "") & $"CALL `{proc.Replace("`", "``")}`({String.Join(", ", callArgs)})"

        Dim affected As Long
        If Not Execute(cmd, isRpc, affected) OrElse
           (proc.Equals("usp_Admin_ProcessDatabaseBackup", StringComparison.OrdinalIgnoreCase) AndAlso Not Backup(args)) Then
            Done(finish, 2, 0, 0)
            Return
        End If
        If isRpc Then
            ' The return status is always 0 here, where SQL Server sends the procedure's RETURN
            ' value.
            _w.Write(CByte(&H79)) : _w.Write(0)
            If outs.Count > 0 Then
                Dim values = Query("SELECT " & String.Join(", ", outs.Select(Function(a) "@__tds" & formal.FindIndex(Function(f) Same(f(0), a.Name)))))(0)
                For i = 0 To outs.Count - 1
                    _w.Write(CByte(&HAC)) : _w.Write(CUShort(args.IndexOf(outs(i)))) : BVarChar(outs(i).Name)
                    _w.Write(CByte(1)) : _w.Write(0) : _w.Write(CUShort(1))
                    outs(i).Type.WriteInfo(_w)
                    outs(i).Type.WriteValue(_w, values(i))
                Next
            End If
        End If
        Done(finish, If(affected > 0, &H10, 0), 0, affected)
    End Sub

    ''' <summary>
    ''' What BACKUP DATABASE does in usp_Admin_ProcessDatabaseBackup on SQL Server, done once the
    ''' procedure's own checks have passed: mariadb-dump writes the session's database, as the
    ''' session's login, into the file @DatabaseBackupFileName names.
    ''' </summary>
    Private Function Backup(args As List(Of RpcArg)) As Boolean
        Dim file = CStr(args.FirstOrDefault(Function(a) Same("DatabaseBackupFileName", a.Name))?.Value)
        Dim dumpArgs = {$"--host={_login.Server}", $"--port={_login.Port}", $"--user={_login.UserID}", "--single-transaction",
                        "--routines", "--triggers", $"--result-file={file}", _db.Database}
        Dim dump As New ProcessStartInfo("mariadb-dump", String.Join(" ", dumpArgs.Select(Function(a) $"""{a.Replace("""", "\""")}"""))) With {
            .UseShellExecute = False, .RedirectStandardError = True}
        dump.Environment("MYSQL_PWD") = _login.Password
        Using p = Process.Start(dump)
            Dim errors = p.StandardError.ReadToEnd()
            p.WaitForExit()
            If p.ExitCode = 0 Then Return True
            ErrorToken(3201, 16, $"Cannot open backup device '{file}'. {errors.Trim()}")
            ErrorToken(3013, 16, "BACKUP DATABASE is terminating abnormally.")
            Return False
        End Using
    End Function

    Private Shared Function Same(formalName As Object, argName As String) As Boolean
        Return String.Equals(CStr(formalName), argName.TrimStart("@"c), StringComparison.OrdinalIgnoreCase)
    End Function

    Private Sub RunBatch(sql As String)
        Dim shape = SqlShapes.Translate(sql)
        If shape.ErrorText IsNot Nothing Then
            ErrorToken(shape.ErrorNumber, 16, shape.ErrorText)
            Done(&HFD, 2, 0, 0)
        ElseIf shape.ProcName IsNot Nothing Then
            RunProc(shape.ProcName, shape.Args, False)
        ElseIf shape.DropUser IsNot Nothing Then
            ' A database user is its login's rights on the database (EXECUTE, as CREATE USER ... FOR LOGIN grants
            ' them), so dropping it revokes them.
            Dim logins = Query(SqlShapes.UserLogins, shape.DropUser)
            If logins.Count = 0 Then
                ErrorToken(15151, 16, $"Cannot drop the user '{shape.DropUser}', because it does not exist or you do not have permission.")
                Done(&HFD, 2, 0, 0)
                Return
            End If
            For Each account In logins
                Dim revoke As New MySqlCommand("REVOKE EXECUTE ON * FROM @p0", _db), affected As Long
                revoke.Parameters.AddWithValue("@p0", account(0))
                If Not Execute(revoke, False, affected) Then
                    Done(&HFD, 2, 0, 0)
                    Return
                End If
            Next
            Done(&HFD, 0, 0, 0)
        Else
            Dim cmd As New MySqlCommand(shape.Sql, _db)
            For i = 0 To shape.Values.Count - 1
                cmd.Parameters.AddWithValue("@p" & i, shape.Values(i))
            Next
            Dim affected As Long
            Dim ok = Execute(cmd, False, affected)
            Done(&HFD, If(ok, If(affected > 0, &H10, 0), 2), 0, affected)
        End If
    End Sub

    ' Runs cmd on MariaDB and writes every result set; a MariaDB error is written as a SQL error.
    Private Function Execute(cmd As MySqlCommand, inProc As Boolean, ByRef affected As Long) As Boolean
        _cmd = cmd
        Try
            Using r = cmd.ExecuteReader()
                Do
                    If r.FieldCount > 0 Then WriteResult(r, inProc)
                Loop While r.NextResult()
                affected = Math.Max(r.RecordsAffected, 0)
            End Using
            Return True
        Catch ex As MySqlException
            ErrorToken(Number(ex), If(_db.State = ConnectionState.Open, 16, 20), ex.Message)
            Return False
        Finally
            _cmd = Nothing
        End Try
    End Function

    ' SIGNAL SQLSTATE '45000' is a raised error (50000), an unknown procedure 2812; others keep MariaDB's number.
    Private Shared Function Number(ex As MySqlException) As Integer
        Return If(ex.SqlState = "45000", 50000, If(ex.Number = 1305, 2812, ex.Number))
    End Function

    Private Sub WriteResult(r As MySqlDataReader, inProc As Boolean)
        Dim schema = r.GetSchemaTable()
        Dim types(r.FieldCount - 1) As TdsType, values(r.FieldCount - 1) As Object
        _w.Write(CByte(&H81)) : _w.Write(CUShort(r.FieldCount))
        For i = 0 To r.FieldCount - 1
            types(i) = TdsType.ForColumn(r.GetFieldType(i), r.GetDataTypeName(i), schema.Rows(i)("NumericPrecision"), schema.Rows(i)("NumericScale"))
            ' Every column is declared with user type 0 and flags 1 (nullable), whatever MariaDB
            ' reports, where SQL Server sends each column's real nullability.
            _w.Write(0) : _w.Write(CUShort(1))
            types(i).WriteInfo(_w)
            BVarChar(r.GetName(i))
        Next
        Dim count = 0L
        While r.Read()
            r.GetValues(values)
            _w.Write(CByte(&HD1))
            For i = 0 To values.Length - 1
                types(i).WriteValue(_w, values(i))
            Next
            count += 1
        End While
        Done(If(inProc, &HFF, &HFD), &H11, &HC1, count)
    End Sub

    Private Function Query(sql As String, ParamArray values As Object()) As List(Of Object())
        Dim rows As New List(Of Object())
        Using cmd As New MySqlCommand(sql, _db)
            For i = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, values(i))
            Next
            Using r = cmd.ExecuteReader()
                While r.Read()
                    Dim row(r.FieldCount - 1) As Object
                    r.GetValues(row)
                    rows.Add(row)
                End While
            End Using
        End Using
        Return rows
    End Function

    ' MariaDB notes and warnings reach SqlConnection.InfoMessage.
    Private Sub OnInfoMessage(sender As Object, e As MySqlInfoMessageEventArgs)
        For Each m In e.Errors
            ErrorToken(m.Code, If(m.Level = "Note", 0, 10), m.Message)
        Next
    End Sub

#End Region

#Region " Tokens "

    Private Sub BVarChar(s As String)
        _w.Write(CByte(s.Length)) : _w.Write(Encoding.Unicode.GetBytes(s))
    End Sub

    Private Sub EnvChange(type As Byte, newValue As String, oldValue As String)
        _w.Write(CByte(&HE3)) : _w.Write(CUShort(3 + (newValue.Length + oldValue.Length) * 2))
        _w.Write(type) : BVarChar(newValue) : BVarChar(oldValue)
    End Sub

    ' ERROR for class 11 and up, INFO below.
    Private Sub ErrorToken(number As Integer, cls As Integer, text As String)
        text = If(text.Length > 4000, text.Substring(0, 4000), text)
        Dim server = Environment.MachineName
        _w.Write(CByte(If(cls > 10, &HAA, &HAB)))
        _w.Write(CUShort(4 + 1 + 1 + 2 + text.Length * 2 + 1 + server.Length * 2 + 1 + 4))
        ' Every error carries state 1, an empty procedure name and line number 0, where SQL Server
        ' reports the real state, procedure and line.
        _w.Write(number) : _w.Write(CByte(1)) : _w.Write(CByte(cls))
        _w.Write(CUShort(text.Length)) : _w.Write(Encoding.Unicode.GetBytes(text))
        BVarChar(server) : BVarChar("") : _w.Write(0)
    End Sub

    Private Sub Done(token As Integer, status As Integer, curCmd As Integer, count As Long)
        _w.Write(CByte(token)) : _w.Write(CUShort(status)) : _w.Write(CUShort(curCmd)) : _w.Write(count)
    End Sub

#End Region

End Class
