' Uploads compressed backup files from a folder to a blob container as a scheduled job. The folder
' and container come from the schedule row, and the upload limit comes from the first config row.
' A failed config read or an unset limit fails the job before any file is touched. Files are
' walked in reverse of the order GetFiles returns, only .gz files are sent, and each new upload is
' logged and counted until the limit is reached. Any exception while listing or uploading fails
' the job with the time and message.
Imports ZALRONOR.Common.DAL
Imports ZALRONOR.Common.Framework
Imports ZALRONOR.Common.Models
Imports ZALRONOR.Common.Constants
Imports System.IO
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.DAL.Silos
Imports ZALRONOR.Common.Structures
Imports ZALRONOR.Common.Collections
Imports ZALRONOR.Common.DAL.Silos.Report
Imports ZALRONOR.Common.Jobs.Models
Imports ZALRONOR.Common.Enumerations
Imports RalnoRo.Reporting.Collections
Imports ZALRONOR.Common.UserInput
Imports ZALRONOR.Common.Permissions
Imports ZALRONOR.Common.DAL.Parameters
Imports ZALRONOR.Common.Exceptions
Imports ZALRONOR.Common.Logic
Imports ZALRONOR.Common.Interfaces
Imports ZALRONOR.Common.Structures.Attributes

Namespace Global.ZALRONOR.Common.Jobs

    Public Class BackupToBlob
        Inherits BaseJob

        Public Sub New(ByVal jobExecution As JobExecution)
            MyBase.New(jobExecution)
        End Sub

        Public Overrides Function Execute() As JobExecutionResult

            Dim backupFileFolder As String = _jobExecution.DBScheduleJobDataRow.Field(Of String)(DBScheduleJob.Fields.BACKUPFILEFOLDER)
            Dim containerName As String = _jobExecution.DBScheduleJobDataRow.Field(Of String)(DBScheduleJob.Fields.BACKUPCONTAINERNAME)

            Dim configResult As ZALRONOR.Common.DAL.Framework.CacheItem = RENNONOR.DataLayer.Config.Get(Nothing)
            If Not configResult.Success Then
                Return Me.Failed(configResult.ExtendedErrorMessage, Nothing)
            End If

            Dim backupMaxNoOfUpload As Integer? = configResult.Data.Rows(0).Field(Of Integer?)(Config.Fields.BACKUPMAXNOOFUPLOAD)
            If Not backupMaxNoOfUpload.HasValue Then
                Return Me.Failed("Maximum number of backup uploads has not been set", Nothing)
            End If

            Dim blobHelper As New BlobStorageHelper(BlobStorageHelper.BlobStorageConnection.ZALRONOR)

            Try
                Dim di As New DirectoryInfo(backupFileFolder)
                ' Counts only uploads that succeeded; files skipped because they already exist do
                ' not count.
                Dim counter As Integer? = 0
                Dim files As IO.FileInfo() = di.GetFiles()
                For Each fi As IO.FileInfo In files.Reverse
                    'before each cycle check if upload is complete
                    If counter = backupMaxNoOfUpload Then
                        AddInfo($"The maximum number of uploads ({backupMaxNoOfUpload}) has been reached", True, False)
                        Exit For
                    End If

                    If fi.Extension = ".gz" Then
                        ' Each upload carries the file's creation time as metadata and reports
                        ' progress through AddInfo.
                        Dim uploadResult As JobHelperResult =
                            blobHelper.UploadFile(fi.Name, fi.FullName,
                                                  Nothing,
                                                  containerName,
                                                  New List(Of BlobStorageHelper.MetadataItem)({
                                                    New BlobStorageHelper.MetadataItem("creationdatetime", fi.CreationTime.ToString)
                                                  }),
                                                  False, False, False, Nothing,
                                                  New Action(Of String, Boolean)(AddressOf AddInfo))
                        ' A return value of 1 is checked before the critical-error flag, so such a
                        ' result is skipped even if it is also marked critical.
                        If uploadResult.ReturnValue = 1 Then 'the back up file already exists => skip
                            Continue For
                        ElseIf uploadResult.IsCriticalError Then
                            Return Me.Failed(String.Format("An error occurred while uploading the backup file: @{0}{1}{2}{3}",
                                                            RENNONOR.LocalDateTime, vbCrLf, vbCrLf, uploadResult.CriticalErrorMessage), Nothing)
                        Else 'The upload just succeeded
                            AddInfo(String.Format("Upload completed for {0} - {1} ... @{2}", containerName, fi.Name, RENNONOR.LocalDateTime), False, False)
                            counter = counter + 1
                        End If
                    End If
                Next
            Catch ex As Exception
                Return Me.Failed(String.Format("An error occurred while processing the backup file: @{0}{1}{2}{3}",
                                               RENNONOR.LocalDateTime, vbCrLf, vbCrLf, ex.Message), Nothing)
            End Try

            Return MyBase.JobCompletionResult

        End Function

    End Class

End Namespace
