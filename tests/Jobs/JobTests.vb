' Tests of the background jobs, run as a scheduler runs them (JobManager.Execute with the job's
' JobDefID and a schedule): database work through the SQL Server stand-in, blobs in azurite, mail
' in the maildev sink (all started by JobsFixture).
Imports System.IO
Imports System.IO.Compression
Imports Xunit
Imports ZALRONOR.Common.DAL
Imports ZALRONOR.Common.DAL.Constants.Enums
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Jobs

Namespace Jobs

    ''' <summary>
    ''' Tests in the "Jobs" collection share one JobsFixture and run one at a time, because the
    ''' fixture replaces the shared data layer while they run.
    ''' </summary>
    <Collection("Jobs")>
    Public Class JobTests

        Private ReadOnly _f As JobsFixture

        Public Sub New(fixture As JobsFixture)
            _f = fixture
        End Sub

        ''' <summary>
        ''' Runs a job the way a scheduler does, always with schedule 1, scheduler 1 and the name
        ''' "Overnight". The result carries the outcome, messages and the ID of the EventLog row
        ''' written for the run.
        ''' </summary>
        Private Shared Function Schedule(jobDefID As Integer) As Models.JobExecutionResult
            Return JobManager.Execute(jobDefID:=jobDefID, scheduleID:=1, schedulerID:=1, scheduleName:="Overnight")
        End Function

        ' RefreshIndexes, ErrorLog_Retry, DBUser_DeleteUnverified, ErrorLog_Overnight, EventLog_Overnight,
        ' LoginSession_Overnight, Address_DeleteOrphans, StockAllocation_StockRequired, Overnight,
        ' DBUser_DeleteIsNotVerified, Movement_PopulateCurrentStock (subtype 54).
        <Theory>
        <InlineData(282)> <InlineData(279)> <InlineData(277)> <InlineData(281)>
        <InlineData(280)> <InlineData(278)> <InlineData(286)> <InlineData(582)>
        <InlineData(600)> <InlineData(601)> <InlineData(602)>
        Public Sub ExecProcJobCompletesAndLogsItsOutcome(jobDefID As Integer)
            Dim result = Schedule(jobDefID)

            Assert.True(result.Result = EventStatus.Completed, result.ResultText())
            ' The completed status must also be stored in the job's EventLog row, found through
            ' the result's EventLogID.
            Assert.Equal(CInt(EventStatus.Completed), CInt(New Silos.EventLog.API(_f.Credentials).Get(result.EventLogID).Data.Rows(0)("EVENTSTATUSID")))
        End Sub

        <Fact>
        Public Sub ProcedureInformationLandsInTheJobLog()
            ' A row 91 days old is one past the 90-day limit. The database is freshly loaded, so
            ' the message is expected to report exactly 1 deleted row.
            _f.Sql("INSERT INTO ErrorLog (ErrorTypeID, EventName, ErrorDateTime) VALUES (8, 'old', NOW() - INTERVAL 91 DAY);")

            Assert.Contains("1 error log row(s) older than 90 days deleted", Schedule(281).Information)
        End Sub

        <Fact>
        Public Sub MissingJobAbortsWithoutRunning()
            ' No job row has this JobDefID, so the run aborts before doing any work.
            Dim result = Schedule(12345)

            Assert.Equal(EventStatus.AbortedWithCriticalError, result.Result)
            Assert.StartsWith("Failed to find the DBScheduleJob record for JobDefID = 12345", result.JobErrorMessage)
        End Sub

        <Fact>
        Public Sub UnlistedExecProcJobAbortsAndAlertsByMail()
            ' The per-run suffix keeps the name unique. The sink keeps mail from earlier runs, so
            ' the assertion only matches mail sent by this run.
            Dim name As String = "Unlisted" & _f.Run
            ' The row uses the same operation type and subtype as the listed procedure jobs, but
            ' the Job Manager does not recognise its name.
            _f.Sql($"INSERT INTO DBScheduleJob (JobID, JobDefID, JobName, JobDisplayName, AdminName, OperationTypeID, OperationSubTypeID, SchedulerID, ScheduleID) VALUES (9001, 9001, '{name}', '{name}', '{name}', 1, 54, 1, 1);")

            Dim result = Schedule(9001)

            Assert.Equal(EventStatus.AbortedWithCriticalError, result.Result)
            Assert.Equal($"The Exec Proc Job '{name}' was not recognised by the Job Manager", result.JobErrorMessage)
            Assert.Contains($"Aborted With Critical Error - {name}", _f.Mail())
        End Sub

        <Fact>
        Public Sub BakBackupLeavesOnlyItsCompressedBackup()
            ' The fixture points each job's backup folder at Folder/JobID. Folder 393 is the one
            ' made writable for the database server, and this job writes there.
            Dim result = Schedule(494)

            Assert.True(result.Result = EventStatus.Completed, result.ResultText())
            ' Assert.Single fails if an uncompressed copy is left next to the .gz, and it returns
            ' the one path.
            Dim backup As String = Assert.Single(Directory.GetFiles(JobsFixture.Folder & "/393"))
            Assert.EndsWith(".bak.gz", backup)
            ' The backup is decompressed and read as text, and it must contain the dump's inserts.
            Using reader As New StreamReader(New GZipStream(File.OpenRead(backup), CompressionMode.Decompress))
                Assert.Contains("INSERT INTO `DBScheduleJob` VALUES (", reader.ReadToEnd())
            End Using
        End Sub

        <Fact>
        Public Sub BakBackupToAFolderWithASpaceLeavesItsCompressedBackupThere()
            Dim dir As String = JobsFixture.Folder & "/Backups 9002"
            ' The path is quoted for the shell because it has a space. Mode 1777 lets the database
            ' server write to the folder.
            Process.Start("bash", $"-c ""mkdir -p '{dir}' && chmod 1777 '{dir}'""").WaitForExit()
            ' Job 9002 runs the same backup procedure with this folder and a 14-day retention.
            _f.Sql($"INSERT INTO DBScheduleJob (JobID, JobDefID, JobName, JobDisplayName, AdminName, OperationTypeID, OperationSubTypeID, ProcName, SchedulerID, ScheduleID, BackupFileFolder, BackupRetentionDays) VALUES (9002, 9002, 'Backup{_f.Run}', 'Backup', 'Backup{_f.Run}', 5, 30, 'usp_Admin_ProcessDatabaseBackup', 1, 1, '{dir}', 14);")

            Dim result = Schedule(9002)

            Assert.True(result.Result = EventStatus.Completed, result.ResultText())
            Assert.EndsWith(".bak.gz", Assert.Single(Directory.GetFiles(dir)))
        End Sub

        <Fact>
        Public Sub ManageBackupsDeletesBackupsPastTheRetentionDays()
            Dim dir As String = Directory.CreateDirectory(JobsFixture.Folder & "/472").FullName
            For Each name In {"old.bak.gz", "old.txt", "new.bak.gz"}
                File.WriteAllText(Path.Combine(dir, name), name)
                ' The files starting with "old" are dated 15 days back and the others are left at
                ' now.
                If name.StartsWith("old") Then File.SetLastWriteTime(Path.Combine(dir, name), Date.Now.AddDays(-15))
            Next

            ' Only old.bak.gz is deleted. old.txt is just as old but survives because it is not a
            ' .bak.gz backup, and new.bak.gz is within retention.
            Assert.True(Schedule(511).Result = EventStatus.Completed)

            Assert.Equal({"new.bak.gz", "old.txt"}, Directory.GetFiles(dir).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(n) n))
        End Sub

        <Fact>
        Public Sub BackupToBlobUploadsEachCompressedBackupOnceAndAtMostFiveARun()
            Dim dir As String = Directory.CreateDirectory(JobsFixture.Folder & "/757").FullName
            ' There are six .gz files and one .bak, which is never uploaded.
            For Each name In {"1.gz", "2.gz", "3.gz", "4.gz", "5.gz", "6.gz", "7.bak"}
                File.WriteAllText(Path.Combine(dir, name), name)
            Next
            ' The fixture sets BackupContainerName to t{Run}-JobID, so job 2 uploads into the 757
            ' container.
            Dim container As String = $"t{_f.Run}-757"

            ' The first run stops at 5 uploads and says so in Information.
            Assert.Contains("The maximum number of uploads (5) has been reached", Schedule(2).Information)
            Assert.Equal(5, New BlobStorageHelper(2).GetBlobList(container).blobs.Count)
            Dim again = Schedule(2)

            Assert.True(again.Result = EventStatus.Completed, again.ResultText())
            ' The second run adds only the sixth .gz. The first five are not uploaded twice, and
            ' 7.bak is never uploaded.
            Assert.Equal({"1.gz", "2.gz", "3.gz", "4.gz", "5.gz", "6.gz"}, New BlobStorageHelper(2).GetBlobList(container).blobs.OrderBy(Function(n) n))
        End Sub

        <Fact>
        Public Sub ManageBlobBackupsDeletesBlobsPastTheRetentionDays()
            Dim container As String = $"t{_f.Run}-758"
            Dim blobs As New BlobStorageHelper(2)
            For Each age In {31, 29}
                ' Each blob's age comes from the creationdatetime metadata, set 31 and 29 days
                ' back, not from when it was uploaded.
                blobs.UploadFile($"{age}.gz", Nothing, New MemoryStream({CByte(age)}), container,
                                 New List(Of BlobStorageHelper.MetadataItem) From {New BlobStorageHelper.MetadataItem("creationdatetime", Date.Now.AddDays(-age).ToString())})
            Next

            Dim result = Schedule(518)

            Assert.True(result.Result = EventStatus.Completed, result.ResultText())
            ' Only the 31-day blob is deleted. The 29-day one stays.
            Assert.Equal({"29.gz"}, blobs.GetBlobList(container).blobs)
        End Sub

        <Fact>
        Public Sub SQLTimeoutAlertMailsTheRecipientsOnceTheThresholdIsReached()
            Dim eventName As String = "usp_Timeout" & _f.Run
            ' Five timeout rows, each one minute old, share this event name. The mail is expected
            ' to show the name with a count of 5.
            _f.Sql(String.Concat(Enumerable.Repeat($"INSERT INTO ErrorLog (ErrorTypeID, EventName, ErrorDateTime) VALUES (15, '{eventName}', NOW() - INTERVAL 1 MINUTE);", 5)))

            Dim result = Schedule(603)

            Assert.True(result.Result = EventStatus.Completed, result.ResultText())
            Assert.Contains($"{eventName}: 5", _f.Mail())
        End Sub

        <Fact>
        Public Sub SecurityRefreshMailsANewUserTheNameAndTemporaryPasswordItLogsInWith()
            Dim name As String = "new" & _f.Run
            Dim users As New Silos.DBUser.API(_f.Credentials)
            Dim saved = users.Save(Nothing, "New Person", name & "@example.com", True, Nothing, Nothing, "NP", name, 1, Nothing, False, False)
            Assert.True(saved.Success, saved.ErrorMessage)
            ' The temporary password is read after the save. It is the one the job is expected to
            ' mail and the one used to log in below.
            Dim password As String = users.Get(saved.ReturnValue).Data.Rows(0)("TEMPORARYPASSWORD")

            Dim result = Schedule(596)

            Assert.True(result.Result = EventStatus.Completed, result.ResultText())
            Assert.Contains($"Username: {name}</li><li>Password: {password}</li>", _f.Mail())
            ' The login dialog's way in (MainForm.Connect): the namespace prefixed to the mailed name.
            Dim login As New AppDBService()
            ' Logs in the way the login dialog does: the mailed name with the "ZALRONOR_" prefix
            ' and the mailed password.
            Assert.True(login.OpenConn(_f.Credentials.Server, JobsFixture.Database, "ZALRONOR_" & name, password), login.DBConnection.ConnectionError)
            login.CloseConn()
            ' Drops the server login this test created so that it does not outlive the test.
            _f.Sql($"DROP USER 'ZALRONOR_{name}'@'%';")
        End Sub

    End Class

End Namespace
