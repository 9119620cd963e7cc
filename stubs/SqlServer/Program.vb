' Stand-in for SQL Server: listens on 127.0.0.1 and serves each client connection on its own
' MariaDB session. Settings (App.config appSettings, or the switches --port N, --mariadb-server
' HOST, --mariadb-port N): Port (1433), MariaDbServer (127.0.0.1, or a socket path), MariaDbPort
' (3306).
Imports System.Configuration
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Module Program
    Friend MariaDbServer As String = "127.0.0.1"
    Friend MariaDbPort As Integer = 3306

    Sub Main(args As String())
        Dim port As Integer = 1433
        Dim settings = ConfigurationManager.AppSettings
        If settings("Port") IsNot Nothing Then port = CInt(settings("Port"))
        If settings("MariaDbServer") IsNot Nothing Then MariaDbServer = settings("MariaDbServer")
        If settings("MariaDbPort") IsNot Nothing Then MariaDbPort = CInt(settings("MariaDbPort"))
        For i As Integer = 0 To args.Length - 2
            Select Case args(i).ToLowerInvariant()
                Case "--port" : port = CInt(args(i + 1))
                Case "--mariadb-server" : MariaDbServer = args(i + 1)
                Case "--mariadb-port" : MariaDbPort = CInt(args(i + 1))
            End Select
        Next

        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Console.WriteLine("SQL Server stand-in listening on 127.0.0.1:{0}, working on MariaDB at {1}:{2}", port, MariaDbServer, MariaDbPort)
        Dim spid As Integer = 50
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            spid += 1
            Dim session As New TdsSession(client, spid)
            Dim worker As New Thread(AddressOf session.Run) With {.IsBackground = True}
            worker.Start()
        Loop
    End Sub
End Module
