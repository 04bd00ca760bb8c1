' Stand-in for SQL Server (see README): a TDS 7.4 listener that Mono's System.Data.SqlClient logs
' in to without encryption; each connection's work is handed to MariaDB (Debian's mariadb-server)
' through MySqlConnector. Settings are in App.config.
Imports System.Configuration
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Module Program

    Friend ReadOnly Property MariaDbHost As String = If(ConfigurationManager.AppSettings("MariaDbHost"), "127.0.0.1")
    Friend ReadOnly Property MariaDbPort As Integer = CInt(If(ConfigurationManager.AppSettings("MariaDbPort"), "3306"))

    Sub Main()
        Dim address = IPAddress.Parse(If(ConfigurationManager.AppSettings("ListenAddress"), "127.0.0.1"))
        Dim port = CInt(If(ConfigurationManager.AppSettings("ListenPort"), "1433"))
        Dim listener As New TcpListener(address, port)
        listener.Start()
        Console.WriteLine($"SQL Server stand-in listening on {address}:{port}, handing the work to MariaDB at {MariaDbHost}:{MariaDbPort}")
        Do
            Dim client = listener.AcceptTcpClient()
            ' Closed with a reset, also when this process ends, so that the client sees a pooled connection
            ' is gone before it sends on it and logs in again (the session recovery that TdsSession acknowledges).
            client.LingerState = New LingerOption(True, 0)
            Dim session As New TdsSession(client)
            Dim worker As New Thread(AddressOf session.Run) With {.IsBackground = True}
            worker.Start()
        Loop
    End Sub

End Module
