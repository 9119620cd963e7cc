' Runs database backup jobs against a target database and prunes old backup files from a folder.
' An instance holds the target credentials, a database service and the backup folder, taken either
' from credentials or from a schedule-job data row. BACPACBackup and BAKBackup each build
' timestamped file names, make sure the folder exists, produce the backup, gzip it and delete the
' intermediate file, reporting progress through the caller's AddInfo callback. Each step returns a
' JobHelperResult, and the first one carrying a critical error message is returned at once, so
' later steps do not run after a failure. ManageBackups is shared and works on any folder by file
' age, and SetAzureLevel changes the target's service objective over the service's connection.
Imports ZALRONOR.Common.DAL
Imports ZALRONOR.Common.DAL.Silos
Imports ZALRONOR.Common.DAL.Framework

Namespace Global.ZALRONOR.Common.Helpers
Public Class JobHelper

#Region " Fields "

	Protected _fromDatabase As AppDBCredentials
	Protected _toDatabase As AppDBCredentials
	''' <summary>
	''' Service whose connection runs the .bak procedure and the Azure level change, so it must be
	''' set before BAKBackup or SetAzureLevel is called.
	''' </summary>
	Protected _toAppDbService As AppDBService
	''' <summary>
	''' Root folder for all backup output; when it is Nothing, both backup methods return an error
	''' result before touching anything.
	''' </summary>
	Protected _backupFileFolder As String
	''' <summary>
	''' Target database name used in every backup file name; it comes from the credentials or from
	''' the schedule row, depending on the constructor.
	''' </summary>
	Protected _toDatabaseName As String
	Protected _fromDatabaseName As String
	Protected _fromServerShortName As String

#End Region ' " Fields "

#Region " Constructors "

	''' <summary>
	''' The folder is given directly and the names are read from the credentials; each name stays
	''' Nothing when its credentials are Nothing.
	''' </summary>
	Public Sub New(ByVal fromDatabase As AppDBCredentials, ByVal toDatabase As AppDBCredentials, ByVal toAppDbService As AppDBService, ByVal backupFileFolder As String)

		_fromDatabase = fromDatabase
		_toDatabase = toDatabase
		_toAppDbService = toAppDbService
		_backupFileFolder = backupFileFolder

		If toDatabase IsNot Nothing Then
			_toDatabaseName = toDatabase.Database
		End If

		If fromDatabase IsNot Nothing Then
			_fromDatabaseName = fromDatabase.Database
			_fromServerShortName = fromDatabase.ServerShortName
		End If

	End Sub

	''' <summary>
	''' The folder and database names come from the schedule-job row rather than from the
	''' credentials; a DBNull column gives Nothing through Field(Of String).
	''' </summary>
	Public Sub New(ByVal dbScheduleJobRow As DataRow, ByVal fromDatabase As AppDBCredentials, ByVal toDatabase As AppDBCredentials, ByVal toAppDbService As AppDBService)

		_fromDatabase = fromDatabase
		_toDatabase = toDatabase
		_toAppDbService = toAppDbService

		_backupFileFolder = dbScheduleJobRow.Field(Of String)(DBScheduleJob.Fields.BACKUPFILEFOLDER)
		_toDatabaseName = dbScheduleJobRow.Field(Of String)(DBScheduleJob.Fields.TODATABASENAME)
		_fromDatabaseName = dbScheduleJobRow.Field(Of String)(DBScheduleJob.Fields.FROMDATABASENAME)
		_fromServerShortName = dbScheduleJobRow.Field(Of String)(DBScheduleJob.Fields.FROMSERVERSHORTNAME)

	End Sub

#End Region ' " Constructors "

#Region " Public Functions "

	''' <summary>
	''' Exports the target to a .bacpac, copies it to a timestamped name, gzips the copy and then
	''' deletes the copy, so the untimestamped export file stays in the folder. For database Sales
	''' and folder D:\Bk it exports D:\Bk\Sales.bacpac, copies that to
	''' D:\Bk\Sales_yyyy_MM_dd_HHmm.bacpac and writes that name plus .gz. AddInfo must not be
	''' Nothing, and only DacServicesException becomes a result; other exceptions from the export
	''' propagate.
	''' </summary>
	Public Function BACPACBackup(ByVal AddInfo As Action(Of String)) As Common.Structures.JobHelperResult

		' Validate
		If _backupFileFolder Is Nothing Then
			Return New Common.Structures.JobHelperResult With {
				.CriticalErrorMessage = "Backup File Folder has not been set"
			}
		End If

		' Create file (and folder) names
		Dim timeStamp As String = RENNONOR.LocalDateTime.ToString("yyyy_MM_dd_HHmm")
		Dim backupFileName As String = IO.Path.Combine(_backupFileFolder, String.Format("{0}.bacpac", _toDatabaseName))
		' The export reads from the database named <name>_SNAPSHOT rather than the target name
		' itself, so that database must exist on the server that GetDacServices connects to.
		Dim snapshotName As String = String.Format("{0}_SNAPSHOT", _toDatabaseName)
		Dim compressedFileName As String = IO.Path.Combine(_backupFileFolder, String.Format("{0}_{1}.bacpac", _toDatabaseName, timeStamp))

		' Create the backup directory if it does not exist
		Dim result = CreateDirectory(_backupFileFolder)
		If result.IsCriticalError Then
			Return New Common.Structures.JobHelperResult With {
				.CriticalErrorMessage = result.CriticalErrorMessage
			}
		End If

		' Create BACPAC and deflate into the backup directory...

		' Create DAC Services
		AddInfo.Invoke(String.Format("Initialising DAC Services... @{0}", RENNONOR.LocalDateTime))

		Try

			Dim dacServices As Microsoft.SqlServer.Dac.DacServices = Me.GetDacServices

			AddInfo.Invoke(String.Format("Backing up {0} to file: {1} ... @{2}", snapshotName, backupFileName, RENNONOR.LocalDateTime))

			' The second argument is the database to export, which is why the non-Azure connection
			' string needs no Database keyword.
			dacServices.ExportBacpac(backupFileName, snapshotName)

		Catch dacEx As Microsoft.SqlServer.Dac.DacServicesException

			Return New Common.Structures.JobHelperResult With {
				.CriticalErrorMessage = String.Format("An error occurred while performing the BACPAC Export: @{0}{1}{2}{3}", RENNONOR.LocalDateTime, vbCrLf, vbCrLf, dacEx.Message & If(dacEx.InnerException IsNot Nothing, vbCrLf & vbCrLf & dacEx.InnerException.Message, ""))
			}

		End Try

		' Compress and Remove BACPAC file
		Dim deflateResult = CopyFile(backupFileName, compressedFileName)

		' File.Copy is called without overwrite, so a second run within the same minute finds the
		' timestamped name already taken and returns the copy error.
		If deflateResult.IsCriticalError Then

			Return New Common.Structures.JobHelperResult With {
				.CriticalErrorMessage = deflateResult.CriticalErrorMessage
			}

		Else

			AddInfo.Invoke(String.Format("Creating compressed file: {0} ... @{1}", compressedFileName, RENNONOR.LocalDateTime))

			If IO.File.Exists(compressedFileName) Then

				' The gzip file gets the timestamped name with spaces turned to underscores plus
				' .gz; the uncompressed copy is deleted only after this succeeds, so a failed
				' compress leaves the copy on disk.
				Dim compressResult = CompressFile(New IO.FileInfo(compressedFileName))

				If compressResult.IsCriticalError Then

					Return New Common.Structures.JobHelperResult With {
						.CriticalErrorMessage = compressResult.CriticalErrorMessage
					}

				End If

				Dim deleteResult = DeleteFile(compressedFileName)

				If deleteResult.IsCriticalError Then

					Return New Common.Structures.JobHelperResult With {
						.CriticalErrorMessage = deleteResult.CriticalErrorMessage
					}

				End If

			Else

				Return New Common.Structures.JobHelperResult With {
					.CriticalErrorMessage = String.Format("An error occurred while performing the BACPAC Export: File '{0}' does not exist", backupFileName)
				}

			End If

		End If

		Return New Common.Structures.JobHelperResult


	End Function

	''' <summary>
	''' Backs up through a stored procedure to &lt;name&gt;_&lt;stamp&gt;.bak. In deployment mode
	''' the folder is not created and the file is neither compressed nor deleted. A compress failure
	''' keeps the .bak file and returns an error result. A delete failure is only reported through
	''' AddInfo.
	''' </summary>
	Public Function BAKBackup(ByVal AddInfo As Action(Of String, Boolean), Optional isDeployment As Boolean = False) As Common.Structures.JobHelperResult

		' Validate
		If _backupFileFolder Is Nothing Then
			Return New Common.Structures.JobHelperResult With {
				.CriticalErrorMessage = "An error occurred while performing backup: Backup File Folder has not been set"
			}
		End If

		' Create file (and folder) names
		Dim backupFolder As String = _backupFileFolder
		Dim timeStamp As String = RENNONOR.LocalDateTime.ToString("yyyy_MM_dd_HHmm")
		' Folder D:\Bk and database Sales give D:\Bk\Sales_yyyy_MM_dd_HHmm.bak; the stamp has
		' minute resolution, so two runs in one minute aim at the same file.
		Dim backupFileName As String = IO.Path.Combine(backupFolder, _toDatabaseName & "_" & timeStamp & ".bak")

		' Create the backup directory if it does not exist

		AddInfo.Invoke("Setting Backup location: " & backupFileName & " @" & RENNONOR.LocalDateTime.ToString, False)
		' In deployment mode no folder is created here, so the path must already exist wherever
		' the procedure writes the file.
		If Not isDeployment Then
			Dim result = CreateDirectory(backupFolder)

			If result.IsCriticalError Then
				Return result
			End If
		End If
		' Backup Database
		AddInfo.Invoke("Executing usp_Admin_ProcessDatabaseBackup ... @" & RENNONOR.LocalDateTime.ToString, False)

		' The file name is inlined as a T-SQL string literal, and doubling single quotes keeps a
		' path such as D:\O'Brien\Sales.bak a single literal.
		Dim backupResult As ProcResult = _toAppDbService.ExecuteSqlCommand("dbo.usp_Admin_ProcessDatabaseBackup @DatabaseBackupFileName='" & backupFileName.Replace("'", "''") & "'", 3600, False)

		If Not backupResult.Success Then

			Return New Common.Structures.JobHelperResult With {
				.CriticalErrorMessage = backupResult.ExtendedErrorMessage
			}

		End If
		If Not isDeployment Then
			' Compress Backup
			AddInfo.Invoke("Creating compressed file ... @" & RENNONOR.LocalDateTime.ToString, False)
			' Writes the .bak name, with spaces as underscores, plus .gz beside the original.
			Dim compressResult = CompressFile(New IO.FileInfo(backupFileName))

			If compressResult.IsCriticalError Then
				Return compressResult
			End If

			' Only reached after compression succeeded.
			Dim deleteResult = DeleteFile(backupFileName)

			' A delete failure still ends in success, leaving both the .bak and the .gz on disk.
			If deleteResult.IsCriticalError Then
				AddInfo.Invoke(deleteResult.CriticalErrorMessage, False)
			End If
		End If
		Return New Common.Structures.JobHelperResult

	End Function

	''' <summary>
	''' Deletes files ending in .bacpac, .bak, .zip or .gz (any case) in the top level of one folder
	''' once both the creation time and the last write time are at least backupRetentionDays whole
	''' days old. TimeSpan.Days truncates, so with retention 7 a file 6 days 23 hours old is kept,
	''' and so is one created 10 days ago but rewritten 2 days ago. A retention of 0 or less deletes
	''' every matching file, and a missing folder returns success.
	''' </summary>
	Public Shared Function ManageBackups(ByVal AddInfo As Action(Of String, Boolean), ByVal backupFileFolder As String, ByVal backupRetentionDays As Integer) As Common.Structures.JobHelperResult

		Try

			If IO.Directory.Exists(backupFileFolder) Then

				For Each backupFileName In IO.Directory.GetFiles(backupFileFolder)

					Dim extension As String = IO.Path.GetExtension(backupFileName).ToUpper

					If extension = ".BACPAC" Or extension = ".BAK" Or extension = ".ZIP" Or extension = ".GZ" Then

						Dim fileInfo As New IO.FileInfo(backupFileName)

						If (Date.Now - fileInfo.CreationTime).Days >= backupRetentionDays Then

							If (Date.Now - fileInfo.LastWriteTime).Days >= backupRetentionDays Then

								' Sets a file to read write otherwise file cannot be deleted
								IO.File.SetAttributes(backupFileName, IO.FileAttributes.Normal)

								AddInfo.Invoke("Deleting Backup File " & IO.Path.GetFileName(backupFileName) & " ...", False)

								IO.File.Delete(backupFileName)

							End If

						End If

					End If

				Next

			End If

		Catch ex As Exception

			' The first exception stops the loop; files already deleted stay deleted, and the rest
			' are left as they were.
			Return New Common.Structures.JobHelperResult With {
				.CriticalErrorMessage = String.Format("An error occurred while managing backups:{0}{1}{2}", vbCrLf, vbCrLf, ex.Message)
			}

		End Try

		Return New Common.Structures.JobHelperResult

	End Function

	''' <summary>
	''' Sets the Azure service level (service objective) of the target database, e.g. "S3". The
	''' level name is passed as a parameter. Only Azure SQL Database accepts the change; elsewhere
	''' the server's error comes back as a critical error.
	''' </summary>
	Public Function SetAzureLevel(ByVal azureLevelName As String, ByVal AddInfo As Action(Of String, Boolean)) As Common.Structures.JobHelperResult

		' AddInfo may be Nothing here, unlike in the backup methods.
		AddInfo?.Invoke("Setting Azure level: " & azureLevelName & " @" & RENNONOR.LocalDateTime.ToString, False)

		Try
			' Runs on the connection held by _toAppDbService, so CURRENT in the statement means
			' whatever database that connection is using.
			Using cmd As SqlClient.SqlCommand = _toAppDbService.DBConnection.Conn.CreateCommand()
				' QUOTENAME with a single-quote delimiter wraps the parameter as a string literal
				' and doubles any quote inside it, so the level name only ever lands inside the
				' SERVICE_OBJECTIVE literal.
				cmd.CommandText = "DECLARE @sql NVARCHAR(400) = N'ALTER DATABASE CURRENT MODIFY (SERVICE_OBJECTIVE = ' + QUOTENAME(@AzureLevelName, '''') + N')'; EXEC (@sql);"
				cmd.Parameters.Add("@AzureLevelName", SqlDbType.NVarChar, 128).Value = azureLevelName
				cmd.ExecuteNonQuery()
			End Using
		Catch ex As Exception
			Return New Common.Structures.JobHelperResult With {
				.CriticalErrorMessage = "An error occurred while setting the Azure level: " & ex.Message
			}
		End Try

		Return New Common.Structures.JobHelperResult

	End Function

#End Region ' " Public Functions "

#Region " Private Functions "

	''' <summary>
	''' Builds a SQL-login connection string from _toDatabase, which must be set; the Azure form
	''' adds tcp:, the database name and encryption, while the other form names only the server.
	''' </summary>
	Private Function GetDacServices() As Microsoft.SqlServer.Dac.DacServices

		Dim connectionString As String

		If _toDatabase.IsAzure Then

			connectionString = String.Format("Server=tcp:{0};Database={1};User ID={2};Password={3};Trusted_Connection=False;Encrypt=True;Connection Timeout=30;", _toDatabase.Server, _toDatabase.Database, _toDatabase.UserName, _toDatabase.Password)

		Else

			connectionString = String.Format("Server={0};User ID={1};Password={2};Integrated Security=false;", _toDatabase.Server, _toDatabase.UserName, _toDatabase.Password)

		End If

		Return New Microsoft.SqlServer.Dac.DacServices(connectionString)

	End Function

	''' <summary>
	''' Writes the file name with spaces changed to underscores, plus .gz, in the source folder, and
	''' leaves the source file alone. Example: D:\My Backups\Sales Db.bak becomes
	''' D:\My Backups\Sales_Db.bak.gz. Hidden files and files already ending in
	''' lower-case .gz are skipped and still return success.
	''' </summary>
	Private Function CompressFile(ByVal fi As IO.FileInfo) As Common.Structures.JobHelperResult

		Try

			Dim rawFileName As String = IO.Path.Combine(fi.DirectoryName, fi.Name.Replace(" ", "_"))

			Using originalFileStream As System.IO.FileStream = fi.OpenRead()

				' The source is already open at this point, so a missing or locked file fails even
				' when it would have been skipped.
				If (System.IO.File.GetAttributes(fi.FullName) And System.IO.FileAttributes.Hidden) <> System.IO.FileAttributes.Hidden And fi.Extension <> ".gz" Then

					' File.Create overwrites any existing .gz of the same name.
					Using compressedFileStream As System.IO.FileStream = System.IO.File.Create(rawFileName & ".gz")

						' The GZipStream is disposed before its file stream, so the gzip trailer
						' is written before the file closes.
						Using compressionStream As System.IO.Compression.GZipStream = New System.IO.Compression.GZipStream(compressedFileStream, System.IO.Compression.CompressionMode.Compress)

							originalFileStream.CopyTo(compressionStream)

						End Using

					End Using

				End If

			End Using

		Catch ex As Exception

			Return New Common.Structures.JobHelperResult With {
				.CriticalErrorMessage = String.Format("An error occurred while compressing file '{0}':{1}{2}{3}", fi.FullName, vbCrLf, vbCrLf, ex.Message)
			}

		End Try

		Return New Common.Structures.JobHelperResult

	End Function

	''' <summary>
	''' Succeeds without change when the folder exists; Directory.CreateDirectory also makes any
	''' missing parent folders.
	''' </summary>
	Private Function CreateDirectory(ByVal directory As String) As Common.Structures.JobHelperResult

		Try

			If Not IO.Directory.Exists(directory) Then

				IO.Directory.CreateDirectory(directory)

			End If

		Catch ex As Exception

			Return New Common.Structures.JobHelperResult With {
				.CriticalErrorMessage = String.Format("An error occurred while creating directory '{0}':{1}{2}{3}", directory, vbCrLf, vbCrLf, ex.Message)
			}

		End Try

		Return New Common.Structures.JobHelperResult

	End Function

	''' <summary>
	''' File.Delete raises no error for a missing file, so deleting the same path twice still
	''' succeeds.
	''' </summary>
	Private Function DeleteFile(ByVal filePath As String) As Common.Structures.JobHelperResult

		Try

			IO.File.Delete(filePath)

		Catch ex As Exception

			Return New Common.Structures.JobHelperResult With {
				.CriticalErrorMessage = String.Format("An error occurred while deleting file '{0}':{1}{2}{3}", filePath, vbCrLf, vbCrLf, ex.Message)
			}

		End Try

		Return New Common.Structures.JobHelperResult

	End Function

	''' <summary>
	''' The destination must not already exist, because File.Copy is called without overwrite.
	''' </summary>
	Private Function CopyFile(ByVal source As String, ByVal destination As String) As Common.Structures.JobHelperResult

		Try

			IO.File.Copy(source, destination)

		Catch ex As Exception

			Return New Common.Structures.JobHelperResult With {
				.CriticalErrorMessage = String.Format("An error occurred while copying file '{0}' to '{1}':{2}{3}{4}", source, destination, vbCrLf, vbCrLf, ex.Message)
			}

		End Try

		Return New Common.Structures.JobHelperResult

	End Function

#End Region ' " Private Functions "

End Class
End Namespace
