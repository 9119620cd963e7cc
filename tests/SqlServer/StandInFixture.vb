' Fixture for the tests of the SQL Server stand-in (stubs/SqlServer): makes a small throwaway
' MariaDB database (CabType with its get and save procedures; no delete procedure) and a login for
' it (with the right to make logins) through the mysql client as root, starts the built stand-in under Mono on its own port, and
' points the DAL at it while the collection runs on its own (RENNONOR.DataLayer is shared).
Imports System.IO
Imports System.Net.Sockets
Imports Xunit
Imports ZALRONOR.Common.DAL
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers

Namespace SqlServer

    <CollectionDefinition("SqlServer", DisableParallelization:=True)>
    Public Class StandInCollection
        Implements ICollectionFixture(Of StandInFixture)
    End Class

    Public Class StandInFixture
        Implements IDisposable

        Public Const Port As Integer = 14339
        Public Const Database As String = "ZALRONOR_STANDIN_TEST"
        Public Const UserName As String = "standin_test"
        Public Const Password As String = "Stand-in-Test-1"

        ''' <summary>
        ''' This text goes through the mysql client, not the DAL, because DELIMITER is a client
        ''' command. Dropping the database and the test login means every run starts empty. ALTER
        ''' USER after CREATE USER IF NOT EXISTS resets the password even when the user already
        ''' exists. In usp_GetCabType the bare IsActive is the parameter, so passing 0 returns every
        ''' row. usp_SaveCabType ignores the incoming id and always inserts, and an empty name
        ''' raises error 50000.
        ''' </summary>
        Private Const Schema As String =
"DROP DATABASE IF EXISTS ZALRONOR_STANDIN_TEST;
CREATE DATABASE ZALRONOR_STANDIN_TEST;
CREATE USER IF NOT EXISTS 'standin_test'@'localhost';
ALTER USER 'standin_test'@'localhost' IDENTIFIED BY 'Stand-in-Test-1';
GRANT ALL ON ZALRONOR_STANDIN_TEST.* TO 'standin_test'@'localhost';
GRANT CREATE USER ON *.* TO 'standin_test'@'localhost';
GRANT SELECT ON mysql.global_priv TO 'standin_test'@'localhost';
DROP USER IF EXISTS 'standin_test_login'@'%';
USE ZALRONOR_STANDIN_TEST;
CREATE TABLE CabType (CabTypeID INT AUTO_INCREMENT PRIMARY KEY, CabTypeName VARCHAR(50) NOT NULL, IsActive BIT NOT NULL);
DELIMITER //
CREATE PROCEDURE usp_GetCabType(IN IsActive BIT)
BEGIN
  SELECT c.CabTypeID, c.CabTypeName, c.IsActive FROM CabType c WHERE c.IsActive = 1 OR IsActive = 0;
END//
CREATE PROCEDURE usp_SaveCabType(INOUT CabTypeID INT, IN CabTypeName VARCHAR(50), IN IsActive BIT)
BEGIN
  IF IFNULL(CabTypeName, '') = '' THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*Cab type name is required';
  END IF;
  INSERT INTO CabType (CabTypeName, IsActive) VALUES (CabTypeName, IsActive);
  SET CabTypeID = LAST_INSERT_ID();
END//
DELIMITER ;
"

        Private ReadOnly _standIn As Process
        ''' <summary>
        ''' The DAL is captured here, before the constructor replaces it, so that Dispose can put it
        ''' back.
        ''' </summary>
        Private ReadOnly _dataLayer As AppDBService = RENNONOR.DataLayer

        Public ReadOnly Property Credentials As New AppDBCredentials With {
            .Server = "127.0.0.1," & Port, .Database = Database, .UserName = UserName, .Password = Password}

        Public Sub New()
            ' The schema is written to the client's standard input. Closing the input ends the
            ' script, and waiting for exit makes ExitCode valid.
            Using mysql As Process = Process.Start(New ProcessStartInfo("mysql", "-uroot") With {
                    .UseShellExecute = False, .RedirectStandardInput = True})
                mysql.StandardInput.Write(Schema)
                mysql.StandardInput.Close()
                mysql.WaitForExit()
                If mysql.ExitCode <> 0 Then Throw New InvalidOperationException("mysql -uroot could not make the test database")
            End Using

            _standIn = Process.Start(New ProcessStartInfo("mono", String.Format("""{0}"" --port {1}", FindStandIn(), Port)) With {
                .UseShellExecute = False, .RedirectStandardOutput = True})
            _standIn.BeginOutputReadLine()
            ' The port is probed every 200 ms. After 20 seconds the exception filter turns false
            ' and the SocketException escapes the constructor.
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

        ''' <summary>The stand-in as built (stubs/SqlServer/bin/...), found from the test's folder upwards.</summary>
        Private Shared Function FindStandIn() As String
            ' The search climbs from the test binaries' folder to each parent until a
            ' stubs/SqlServer/bin with the exe turns up.
            Dim dir As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
            While dir IsNot Nothing
                Dim bin As String = Path.Combine(dir.FullName, "stubs", "SqlServer", "bin")
                If Directory.Exists(bin) Then
                    ' When several build configurations hold the exe, the most recently written
                    ' one is used.
                    Dim exe = Directory.GetFiles(bin, "SqlServerStandIn.exe", SearchOption.AllDirectories).
                        OrderByDescending(Function(f) File.GetLastWriteTimeUtc(f)).FirstOrDefault()
                    If exe IsNot Nothing Then Return exe
                End If
                dir = dir.Parent
            End While
            Throw New FileNotFoundException("Build stubs/SqlServer/SqlServer.vbproj first: SqlServerStandIn.exe was not found.")
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            RENNONOR.DataLayer = _dataLayer
            ' The process is killed only while it still runs, because Kill on an exited process
            ' throws.
            If Not _standIn.HasExited Then _standIn.Kill() : _standIn.WaitForExit()
            _standIn.Dispose()
        End Sub
    End Class

End Namespace
