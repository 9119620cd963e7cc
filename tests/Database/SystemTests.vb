' Tests of the system procedures (database/procedures/system.sql) through the DAL's silos.
Imports Xunit
Imports ZALRONOR.Common.DAL
Imports ZALRONOR.Common.DAL.Framework

Namespace Database

    <Collection("Database")>
    Public Class SystemTests

        Private ReadOnly _db As SystemDatabaseFixture

        Public Sub New(fixture As SystemDatabaseFixture)
            _db = fixture
        End Sub

        <Fact>
        Public Sub SavedErrorIsListedWithItsTypeAndUser()
            Dim saved = New Silos.ErrorLog.API(_db.Credentials).Save(Nothing, 50000, "*Test error", 9, "usp_Test", 12, "@A = 1", Nothing)
            Assert.True(saved.Success, saved.ErrorMessage)

            Dim row = New Silos.ErrorLog.API(_db.Credentials).Get(ErrorLogID:=saved.ReturnValue).Data.Rows(0)

            Assert.Equal("SQL Validation", row.Field(Of String)("ERRORTYPENAME"))
            Assert.Equal("ZALRONOR_admin", row.Field(Of String)("USERNAME"))
        End Sub

        <Fact>
        Public Sub CompletedEventLeavesTheNotCompletedList()
            Dim saved = New Silos.EventLog.API(_db.Credentials).Save(Nothing, "Test event", 389, Nothing, Nothing, 1, Nothing, 3)
            Assert.True(saved.Success, saved.ErrorMessage)
            Assert.Contains(saved.ReturnValue, NotCompletedIDs())

            Assert.True(New Silos.EventLog_Complete.API(_db.Credentials).Execute(saved.ReturnValue, 2, False, "done", False).Success)

            Assert.DoesNotContain(saved.ReturnValue, NotCompletedIDs())
            Assert.Equal("done", New Silos.EventLog.API(_db.Credentials).Get(saved.ReturnValue).Data.Rows(0).Field(Of String)("NOTES"))
        End Sub

        Private Function NotCompletedIDs() As List(Of Integer?)
            Return New Silos.EventLog_List.API(_db.Credentials).Get(FilterEventStatusID:=-1).Data.AsEnumerable().
                Select(Function(r) r.Field(Of Integer?)("EVENTLOGID")).ToList()
        End Function

        <Fact>
        Public Sub JobManagerFindsOneJobForItsDefinition()
            Dim item = New Silos.DBScheduleJob.API(_db.Credentials).Get(False, 282, Nothing, Nothing)

            Assert.True(item.IsSingleRow)
            Assert.Equal(389, item.Data.Rows(0).Field(Of Integer)("JOBID"))
            Assert.Equal(54, item.Data.Rows(0).Field(Of Integer)("OPERATIONSUBTYPEID"))
        End Sub

        <Fact>
        Public Sub JobRequestedTwiceIsRefusedUntilReset()
            Dim api As New Silos.DBSchedule_Immediate.API(_db.Credentials)
            Assert.True(api.Execute(279, Nothing).Success)

            Assert.Contains("already been requested", api.Execute(279, Nothing).ErrorMessage)

            Assert.True(New Silos.DBScheduleJob_Reset.API(_db.Credentials).Execute(846).Success)
            Assert.True(api.Execute(279, Nothing).Success)
        End Sub

    End Class

End Namespace
