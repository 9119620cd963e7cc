' Fixture for the background job tests: runs scripts/services.sh (starts azurite and the maildev
' SMTP sink unless they already listen), loads database/ into a throwaway database, gives each
' seeded job its own backup folder (393's, the database backup's, writable by the MariaDB server)
' and blob container, starts the built SQL Server stand-in on its
' own port and points the DAL (RENNONOR.DataLayer, which the jobs use) at it while the collection
' runs on its own.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports Xunit
Imports ZALRONOR.Common.DAL
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers

Namespace Jobs

    <CollectionDefinition("Jobs", DisableParallelization:=True)>
    Public Class JobsCollection
        Implements ICollectionFixture(Of JobsFixture)
    End Class

    Public Class JobsFixture
        Implements IDisposable

        Public Const Port As Integer = 14352
        Public Const Database As String = "ZALRONOR_JOBTEST"
        Public Const Folder As String = "/tmp/ZALRONOR_JOBTEST"
        Public ReadOnly Property Run As String = DateTime.Now.Ticks.ToString()

        Private ReadOnly _standIn As Process
        Private ReadOnly _dataLayer As AppDBService = RENNONOR.DataLayer

        Public ReadOnly Property Credentials As New AppDBCredentials With {
            .APPNAMESPACE = RENNONOR.AppNamespace, .Server = "127.0.0.1," & Port, .Database = Database, .UserName = "ZALRONOR_admin", .Password = "Zalronor-Admin-2026"}

        Public Sub New()
            Dim root As String = FindRoot()
            Exec("bash", String.Format("""{0}""", Path.Combine(root, "scripts", "services.sh")), Nothing)
            Exec("bash", String.Format("""{0}"" {1}", Path.Combine(root, "database", "load.sh"), Database), Nothing)
            Exec("bash", String.Format("-c ""rm -rf {0} && mkdir -p {0}/393 && chmod -R 1777 {0}""", Folder), Nothing)
            Sql(String.Format("UPDATE DBScheduleJob SET BackupFileFolder = CONCAT('{0}/', JobID), BackupContainerName = CONCAT('t{1}-', JobID);", Folder, Run))

            Dim exe = Directory.GetFiles(Path.Combine(root, "stubs", "SqlServer", "bin"), "SqlServerStandIn.exe", SearchOption.AllDirectories).
                OrderByDescending(Function(f) File.GetLastWriteTimeUtc(f)).First()
            _standIn = Process.Start(New ProcessStartInfo("mono", String.Format("""{0}"" --port {1}", exe, Port)) With {
                .UseShellExecute = False, .RedirectStandardOutput = True})
            _standIn.BeginOutputReadLine()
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
            RENNONOR.DataLayer = New AppDBService(Credentials)
        End Sub

        ''' <summary>Runs SQL as root in the test database.</summary>
        Public Sub Sql(text As String)
            Exec("mysql", "-uroot " & Database, text)
        End Sub

        ''' <summary>The mail the SMTP sink has received, as maildev's REST API lists it (JSON).</summary>
        Public Function Mail() As String
            Using client As New WebClient()
                Return client.DownloadString("http://127.0.0.1:1080/api/email")
            End Using
        End Function

        Private Shared Sub Exec(fileName As String, arguments As String, input As String)
            Using p As Process = Process.Start(New ProcessStartInfo(fileName, arguments) With {
                    .UseShellExecute = False, .RedirectStandardInput = True})
                If input IsNot Nothing Then p.StandardInput.Write(input)
                p.StandardInput.Close()
                p.WaitForExit()
                If p.ExitCode <> 0 Then Throw New InvalidOperationException(fileName & " " & arguments & " failed")
            End Using
        End Sub

        Private Shared Function FindRoot() As String
            Dim dir As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
            While dir IsNot Nothing AndAlso Not File.Exists(Path.Combine(dir.FullName, "scripts", "services.sh"))
                dir = dir.Parent
            End While
            If dir Is Nothing Then Throw New FileNotFoundException("scripts/services.sh was not found above the test folder")
            Return dir.FullName
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            RENNONOR.DataLayer = _dataLayer
            If Not _standIn.HasExited Then _standIn.Kill() : _standIn.WaitForExit()
            _standIn.Dispose()
        End Sub
    End Class

End Namespace
