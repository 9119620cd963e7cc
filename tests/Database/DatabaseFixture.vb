' Fixture for the tests on the seeded database (each domain's procedures, the DAL's cache and
' error log): loads database/ with its load.sh into a throwaway database, adds products to hold
' stock, two jobs needing one and a third needing two others, starts the built SQL Server
' stand-in on its own port and signs the DAL in as the seeded administrator.
Imports System.IO
Imports System.Net.Sockets
Imports Xunit
Imports ZALRONOR.Common.DAL
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers

Namespace Database

    ''' <summary>
    ''' All classes marked Collection("Database") share one DatabaseFixture, created before the
    ''' first of them runs and disposed after the last, and they do not run in parallel.
    ''' </summary>
    <CollectionDefinition("Database")>
    Public Class DatabaseCollection
        Implements ICollectionFixture(Of DatabaseFixture)
    End Class

    Public Class DatabaseFixture
        Implements IDisposable

        ''' <summary>
        ''' The server process listens on this port, and Credentials point at it.
        ''' </summary>
        Public Const Port As Integer = 14341
        Public Const Database As String = "ZALRONOR_DBTEST"

        ''' <summary>
        ''' Runs after load.sh, with fixed IDs so that the tests can refer to these rows directly.
        ''' </summary>
        Private Const TestData As String =
"INSERT INTO ProductType (ProductTypeID, ProductTypeName) VALUES (1, 'Panels');
INSERT INTO Product (ProductID, ProductNo, ProductName, ProductTypeID) VALUES (1, 1, 'Side Panel', 1), (2, 2, 'Door', 1), (3, 3, 'Steel Plate', 1), (4, 4, 'Box Section', 1);
INSERT INTO StockLocation (StockLocationID, LocationID, StockLocationName) VALUES (2, 1, 'Bay 2');
INSERT INTO Client (ClientID, ClientName) VALUES (1, 'Bus Co');
INSERT INTO Job (JobID, JobNo, ClientID, JobStatusID) VALUES (1, 100, 1, 1), (2, 101, 1, 1), (3, 102, 1, 1);
INSERT INTO JobProduct (JobProductID, JobID, ProductID, ItemQty) VALUES (1, 1, 2, 1), (2, 2, 2, 1), (3, 3, 3, 1), (4, 3, 4, 1);
INSERT INTO JobProductItem (JobProductID, ProductID, ItemQty) VALUES (1, 2, 4), (2, 2, 3), (3, 3, 10), (4, 4, 2);"

        Private ReadOnly _standIn As Process

        ''' <summary>
        ''' "host,port" is the SQL Server form for a server address on a given port.
        ''' </summary>
        Public ReadOnly Property Credentials As New AppDBCredentials With {
            .Server = "127.0.0.1," & Port, .Database = Database, .UserName = "ZALRONOR_admin", .Password = "Zalronor-Admin-2026"}

        ''' <summary>
        ''' The order matters: the schema loads before the seed rows, and the server must accept
        ''' connections before the DAL is signed in.
        ''' </summary>
        Public Sub New()
            Dim root As String = FindRoot()
            Run("bash", String.Format("""{0}"" {1}", Path.Combine(root, "database", "load.sh"), Database), Nothing)
            Run("mysql", "-uroot " & Database, TestData)

            ' When several builds exist under bin, the newest one is used.
            Dim exe = Directory.GetFiles(Path.Combine(root, "stubs", "SqlServer", "bin"), "SqlServerStandIn.exe", SearchOption.AllDirectories).
                OrderByDescending(Function(f) File.GetLastWriteTimeUtc(f)).First()
            _standIn = Process.Start(New ProcessStartInfo("mono", String.Format("""{0}"" --port {1}", exe, Port)) With {
                .UseShellExecute = False, .RedirectStandardOutput = True})
            ' Reading stdout asynchronously keeps the redirected pipe drained, so the server
            ' cannot block on a full buffer.
            _standIn.BeginOutputReadLine()
            ' Probes every 200 ms for up to 20 seconds; after that the SocketException is no
            ' longer caught and the fixture fails.
            Dim until As Date = Date.Now.AddSeconds(20)
            Do
                Try
                    Using probe As New TcpClient("127.0.0.1", Port)
                    End Using
                    Exit Do
                Catch ex As SocketException When Date.Now < until
                    Threading.Thread.Sleep(200)
                End Try
            Loop
            ' A data layer already set is kept.
            If RENNONOR.DataLayer Is Nothing Then RENNONOR.DataLayer = New AppDBService(Credentials)
        End Sub

        ''' <summary>
        ''' Stdin is closed even when there is no input, so a tool reading stdin reaches its end. A
        ''' non-zero exit code throws and stops the fixture.
        ''' </summary>
        Private Shared Sub Run(fileName As String, arguments As String, input As String)
            Using p As Process = Process.Start(New ProcessStartInfo(fileName, arguments) With {
                    .UseShellExecute = False, .RedirectStandardInput = True})
                If input IsNot Nothing Then p.StandardInput.Write(input)
                p.StandardInput.Close()
                p.WaitForExit()
                If p.ExitCode <> 0 Then Throw New InvalidOperationException(fileName & " " & arguments & " failed")
            End Using
        End Sub

        ''' <summary>
        ''' Walks up from the test output folder to the first folder that holds database/load.sh.
        ''' </summary>
        Private Shared Function FindRoot() As String
            Dim dir As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
            While dir IsNot Nothing AndAlso Not File.Exists(Path.Combine(dir.FullName, "database", "load.sh"))
                dir = dir.Parent
            End While
            If dir Is Nothing Then Throw New FileNotFoundException("database/load.sh was not found above the test folder")
            Return dir.FullName
        End Function

        ''' <summary>
        ''' Kills the server only if it is still running, then waits for it to exit so the port is
        ''' released.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            If Not _standIn.HasExited Then _standIn.Kill() : _standIn.WaitForExit()
            _standIn.Dispose()
        End Sub
    End Class

End Namespace
