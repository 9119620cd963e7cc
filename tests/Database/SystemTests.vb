' Tests of the system procedures (database/procedures/system.sql) through the DAL's silos.
Imports Xunit
Imports ZALRONOR.Common.DAL
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers

Namespace Database

    ''' <summary>
    ''' Tests in the "Database" collection run one at a time and share one DatabaseFixture, which
    ''' xUnit passes to the constructor.
    ''' </summary>
    <Collection("Database")>
    Public Class SystemTests

        ''' <summary>
        ''' Every silo API below is built from this fixture's Credentials, so all of them work
        ''' against the same test database.
        ''' </summary>
        Private ReadOnly _db As DatabaseFixture

        Public Sub New(fixture As DatabaseFixture)
            _db = fixture
        End Sub

        <Fact>
        Public Sub ConnectingLoadsTheProcedureSettingsAndTheConfig()
            Dim service As New AppDBService(_db.Credentials)

            ' OpenConn returns False when it fails, and the connection's error text becomes the
            ' assertion message.
            Assert.True(service.OpenConn(_db.Credentials.Server, DatabaseFixture.Database, _db.Credentials.UserName, _db.Credentials.Password), service.DBConnection.ConnectionError)
            ' The threshold is read after OpenConn, so the check sees the value loaded while
            ' connecting. The seeded settings are expected to give 0.
            Assert.Equal(0, service.PerformanceLogThreshold)
            service.CloseConn()
        End Sub

        <Fact>
        Public Sub ServerTimeIsReadAfreshEachTime()
            ' RENNONOR.DataLayer is shared by all code in the process. The old value is kept here
            ' and put back in Finally, even if an assertion fails.
            Dim saved = RENNONOR.DataLayer
            Try
                Dim service As New AppDBService(_db.Credentials)
                Assert.True(service.OpenConn(_db.Credentials.Server, DatabaseFixture.Database, _db.Credentials.UserName, _db.Credentials.Password), service.DBConnection.ConnectionError)
                ' The service is installed as the shared data layer before any time is read.
                RENNONOR.DataLayer = service

                Dim first = service.SysDateTime.Get()
                Assert.True(first.Success, first.ExtendedErrorMessage)
                ' Two Get calls must give two distinct result objects, so neither time is cached
                ' between calls.
                Assert.NotSame(first, service.SysDateTime.Get())
                Assert.NotSame(service.LocalDateTime.Get(), service.LocalDateTime.Get())
            Finally
                RENNONOR.DataLayer = saved
            End Try
        End Sub

        <Fact>
        Public Sub SavedErrorIsListedWithItsTypeAndUser()
            ' Save's ReturnValue is the new row's ID, which the Get below uses.
            Dim saved = New Silos.ErrorLog.API(_db.Credentials).Save(Nothing, 50000, "*Test error", 9, "usp_Test", 12, "@A = 1", Nothing)
            Assert.True(saved.Success, saved.ErrorMessage)

            ' Rows(0) throws if the ID finds no row.
            Dim row = New Silos.ErrorLog.API(_db.Credentials).Get(ErrorLogID:=saved.ReturnValue).Data.Rows(0)

            Assert.Equal("SQL Validation", CStr(row("ERRORTYPENAME")))
            ' USERNAME is not passed to Save. It is the account the fixture's credentials log in
            ' as.
            Assert.Equal("ZALRONOR_admin", CStr(row("USERNAME")))
        End Sub

        <Fact>
        Public Sub CompletedEventLeavesTheNotCompletedList()
            Dim saved = New Silos.EventLog.API(_db.Credentials).Save(Nothing, "Test event", 389, Nothing, Nothing, 1, Nothing, 3)
            Assert.True(saved.Success, saved.ErrorMessage)
            ' The new event must appear in the not-completed list before it is completed;
            ' otherwise the later DoesNotContain would prove nothing.
            Assert.Contains(saved.ReturnValue, NotCompletedIDs())

            ' Completing the event also stores "done" as its notes, which the last assertion reads
            ' back.
            Assert.True(New Silos.EventLog_Complete.API(_db.Credentials).Execute(saved.ReturnValue, 2, False, "done", False).Success)

            Assert.DoesNotContain(saved.ReturnValue, NotCompletedIDs())
            Assert.Equal("done", CStr(New Silos.EventLog.API(_db.Credentials).Get(saved.ReturnValue).Data.Rows(0)("NOTES")))
        End Sub

        ''' <summary>
        ''' Returns the EVENTLOGID of each row that the list procedure gives for the -1 filter. The
        ''' IDs are taken as Integer? so they can be compared with the saved ReturnValue.
        ''' </summary>
        Private Function NotCompletedIDs() As List(Of Integer?)
            Return New Silos.EventLog_List.API(_db.Credentials).Get(FilterEventStatusID:=-1).Data.Rows.Cast(Of DataRow)().
                Select(Function(r) CType(r("EVENTLOGID"), Integer?)).ToList()
        End Function

        <Fact>
        Public Sub SettingsSavedFromAStaleReadAreRefused()
            ' CURRENTDATETIME from config row 1 acts as the version the caller read. Save compares
            ' it with the row's current state.
            Dim read As DateTime? = CType(New Silos.Config.API(_db.Credentials).Get(1).Data.Rows(0)("CURRENTDATETIME"), DateTime?)
            Dim api As New Silos.Config.API(_db.Credentials)

            ' A save that passes the value just read is accepted.
            Assert.True(api.Save("cc@localhost", Nothing, Nothing, Nothing, 1, read, Nothing, Nothing, Nothing, "test@localhost").Success)

            ' A value one day older than any read is reported through HasRowVersionValidation, not
            ' as an ordinary failure. The first save may already have moved the row on, so the
            ' test makes the token older than that.
            Assert.True(api.Save("cc@localhost", Nothing, Nothing, Nothing, 1, read.Value.AddDays(-1), Nothing, Nothing, Nothing, "test@localhost").HasRowVersionValidation)
        End Sub

        <Fact>
        Public Sub JobManagerFindsOneJobForItsDefinition()
            ' IsSingleRow requires exactly one row for these arguments. The next two lines read
            ' that row.
            Dim item = New Silos.DBScheduleJob.API(_db.Credentials).Get(False, 282, Nothing, Nothing)

            Assert.True(item.IsSingleRow)
            Assert.Equal(389, CInt(item.Data.Rows(0)("JOBID")))
            Assert.Equal(54, CInt(item.Data.Rows(0)("OPERATIONSUBTYPEID")))
        End Sub

        <Fact>
        Public Sub JobRequestedTwiceIsRefusedUntilReset()
            Dim api As New Silos.DBSchedule_Immediate.API(_db.Credentials)
            ' The order matters: the first request succeeds, the second is refused, and only a
            ' reset through job 846 lets the request succeed again. The test leaves the job
            ' requested.
            Assert.True(api.Execute(279, Nothing).Success)

            Assert.Contains("already been requested", api.Execute(279, Nothing).ErrorMessage)

            Assert.True(New Silos.DBScheduleJob_Reset.API(_db.Credentials).Execute(846).Success)
            Assert.True(api.Execute(279, Nothing).Success)
        End Sub

    End Class

End Namespace
