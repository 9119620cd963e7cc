' Tests of the SQL Server stand-in (stubs/SqlServer), driven through the DAL's own silos and
' connection against the fixture's small MariaDB schema.
Imports Xunit
Imports ZALRONOR.Common.DAL
Imports ZALRONOR.Common.DAL.Constants.Enums
Imports ZALRONOR.Common.DAL.Framework

Namespace SqlServer

    ''' <summary>
    ''' xUnit builds the StandInFixture once for the collection and hands the same instance to every
    ''' test.
    ''' </summary>
    <Collection("SqlServer")>
    Public Class StandInTests

        Private ReadOnly _fixture As StandInFixture

        Public Sub New(fixture As StandInFixture)
            _fixture = fixture
        End Sub

        <Fact>
        Public Sub SaveReturnsItsNewIdThroughTheInputOutputParameter()
            ' The id passes as Nothing into the INOUT parameter, and the procedure sets it to
            ' LAST_INSERT_ID.
            Dim api As New Silos.CabType.API(_fixture.Credentials)

            Dim result As ProcResult = api.Save(Nothing, "Day cab", True)

            Assert.True(result.Success, result.ErrorMessage)
            ' Get(False) returns inactive and active rows alike. Single also fails if no row, or
            ' more than one, has the returned id.
            Dim saved As DataRow = api.Get(False).Data.Rows.Cast(Of DataRow)().Single(Function(r) CInt(r("CabTypeID")) = result.ReturnValue.Value)
            Assert.Equal("Day cab", saved("CabTypeName"))
            Assert.Equal(True, saved("IsActive"))
        End Sub

        <Fact>
        Public Sub RefusedLoginIsLoginFailed()
            Using connection As New Connection With {.SuppressFeedback = True}
                ' A wrong password should make OpenConn return False, not throw, and leave the
                ' message in ConnectionError.
                Assert.False(connection.OpenConn(_fixture.Credentials.Server, StandInFixture.Database, StandInFixture.UserName, "not the password"))
                Assert.StartsWith("Login failed for user 'standin_test'.", connection.ConnectionError)
            End Using
        End Sub

        <Fact>
        Public Sub ValidationSignalledByTheProcedureIsSqlValidation()
            ' An empty name reaches the SIGNAL in usp_SaveCabType. Its MYSQL_ERRNO 50000 should
            ' come back as the error number and be classed as validation.
            Dim result As ProcResult = New Silos.CabType.API(_fixture.Credentials).Save(Nothing, "", True)

            Assert.Equal(50000, result.ErrorNumber)
            Assert.Equal(ErrorType.SQLValidation, result.ErrorTypeID)
            Assert.Contains("Cab type name is required", result.ErrorMessage)
        End Sub

        <Fact>
        Public Sub UnknownProcedureIsError2812()
            ' The schema deliberately creates no usp_DeleteCabType, so this call must fail as a
            ' missing procedure.
            Dim result As ProcResult = New Silos.CabType.API(_fixture.Credentials).Delete(1)

            Assert.True(result.IsProcedureNotFound)
            Assert.Contains("Could not find stored procedure 'usp_DeleteCabType'", result.ErrorMessage)
        End Sub

        <Fact>
        Public Sub ScriptRollsBackWhenOneOfItsBatchesFails()
            Dim service As New AppDBService(_fixture.Credentials)

            ' GO splits the script into two batches, and the second hits a missing table, which is
            ' server error 1146. The insert from the first batch must not survive.
            Dim result As ProcResult = service.ExecuteSqlScript("INSERT INTO CabType (CabTypeName, IsActive) SELECT 'Script cab', 1" & vbCrLf & "GO" & vbCrLf & "SELECT * FROM NoSuchTable")

            Assert.Equal(1146, result.ErrorNumber)
            Assert.DoesNotContain(New Silos.CabType.API(_fixture.Credentials).Get(False).Data.Rows.Cast(Of DataRow)(), Function(r) CStr(r("CabTypeName")) = "Script cab")
        End Sub

        <Fact>
        Public Sub ServerWarningsReachTheResultAsInformation()
            ' On a missing table this statement succeeds with only a server note, which should
            ' arrive in Information.
            Dim result As ProcResult = New AppDBService(_fixture.Credentials).ExecuteSqlCommand("DROP TABLE IF EXISTS NoSuchTable")

            Assert.True(result.Success, result.ErrorMessage)
            Assert.Contains("Unknown table", result.Information.ToString())
        End Sub

        <Fact>
        Public Sub CreatedLoginIsListedBySqlLoginsUntilDropped()
            Dim service As New AppDBService(_fixture.Credentials)
            ' The name is upper case while the login is created lower case. The COLLATE clause
            ' makes the match depend on the database's collation.
            Const listed As String = "SELECT is_policy_checked FROM sys.sql_logins WHERE name COLLATE DATABASE_DEFAULT = N'STANDIN_TEST_LOGIN'"

            ' With CHECK_POLICY OFF, is_policy_checked is expected to read 0.
            Dim created As ProcResult = service.ExecuteSqlCommand("CREATE LOGIN [standin_test_login] WITH PASSWORD = N'Login-1', CHECK_POLICY = OFF")

            Assert.True(created.Success, created.ErrorMessage)
            Assert.Equal(0, Convert.ToInt32(service.ExecuteSqlSelect(listed).Data.Rows.Cast(Of DataRow)().Single()(0)))
            Assert.True(service.ExecuteSqlCommand("DROP LOGIN [standin_test_login]").Success)
            ' After DROP LOGIN the listing query must return no rows. A login left over by a
            ' failed run is dropped by the fixture's schema on the next run.
            Assert.Empty(service.ExecuteSqlSelect(listed).Data.Rows)
        End Sub
    End Class

End Namespace
