' Removes expired backup blobs from the storage container named in the schedule row. Each
' top-level block blob's creationdatetime metadata is compared with a cutoff of now minus the
' row's retention days. Blobs without parseable metadata are deleted and reported as errors.
' Failures to initialise storage, find the container or read metadata end the job with a critical
' result.
Imports ZALRONOR.Common.DAL
Imports ZALRONOR.Common.DAL.Silos
Imports ZALRONOR.Common.Helpers
Imports Microsoft.WindowsAzure.Storage.Blob

Namespace Global.ZALRONOR.Common.Jobs
Public Class ManageBlobBackups
    Inherits BaseJob

    Public Sub New(jobExecution As JobExecution)
        MyBase.New(jobExecution)
    End Sub

    Public Overrides Function Execute() As Models.JobExecutionResult
        Dim containerName As String = _jobExecution.DBScheduleJobDataRow.Field(Of String)(DBScheduleJob.Fields.BACKUPCONTAINERNAME)
        Dim retentionDays As Integer = _jobExecution.DBScheduleJobDataRow.Field(Of Integer)(DBScheduleJob.Fields.BACKUPRETENTIONDAYS)
        Dim bsh As New BlobStorageHelper(BlobStorageHelper.BlobStorageConnection.ZALRONOR)
        ' Initialise reports progress through AddInfo, and a critical error from it stops the job
        ' before any container access.
        Dim jobResult = bsh.Initialise(AddressOf AddInfo)
        Dim blobContainer As CloudBlobContainer

        If (jobResult.IsCriticalError) Then Return JobCriticalErrorResult(jobResult.CriticalErrorMessage, Nothing)

        Try
            AddInfo($"Connecting to Storage Container: {containerName} ...", True, False)
            blobContainer = bsh.Client.GetContainerReference(containerName)
        Catch err As Exception
            Return JobCriticalErrorResult($"An error occurred while locating the blob storage container '{containerName}':{vbCrLf}{vbCrLf}{err.Message}", Nothing)
        End Try

        Dim itemFound As Boolean = False

        ' The listing is not flat, so blobs in virtual directories are not visited, and only
        ' CloudBlockBlob items are examined.
        For Each item In blobContainer.ListBlobs(Nothing, False, BlobListingDetails.None, Nothing, Nothing)
            If (item.GetType Is GetType(CloudBlockBlob)) Then
                Dim blob = DirectCast(item, CloudBlockBlob)
                ' Metadata is only populated after FetchAttributes, so the lookup below depends on
                ' this call.
                blob.FetchAttributes(Nothing, Nothing, Nothing)
                Dim dateTimeString As String = Nothing
                Dim blobDateTime As DateTime

                Try
                    blob.Metadata.TryGetValue("creationdatetime", dateTimeString)
                Catch err As Exception
                    Return JobCriticalErrorResult($"An error occurred while retrieving metadata or blob '{blob.Name}':{vbCrLf}{vbCrLf}{err.Message}", Nothing)
                End Try

                ' An absent or unparseable creation time fails TryParse, and the blob is deleted
                ' regardless of age. Such deletions do not set itemFound.
                If (Not DateTime.TryParse(dateTimeString, blobDateTime)) Then
                    'Delete if no meta data - otherwise it won't be deleted
                    blob.DeleteIfExists(DeleteSnapshotsOption.None, Nothing, Nothing, Nothing)
                    AddError($"Deleted Blob with missing metadata: {blob.Name}")
                Else
                    ' A positive Compare means the cutoff is later than the blob time. With 30
                    ' retention days, a blob created 31 days ago is deleted and one created 29
                    ' days ago is kept.
                    If (DateTime.Compare(DateTime.Now.AddDays(-retentionDays), blobDateTime) > 0) Then
                        If (blob.DeleteIfExists(DeleteSnapshotsOption.None, Nothing, Nothing, Nothing)) Then
                            AddInfo($"Deleted Blob: {blob.Name}", False, False)
                        Else
                            AddError($"Unable to delete Blob: {blob.Name}")
                        End If

                        ' The flag is set for every expired blob, including ones whose deletion
                        ' failed.
                        itemFound = True
                    End If
                End If
            End If
        Next

        If (Not itemFound) Then AddInfo("No expired files found in the blob storage container", True, False)

        Return JobCompletionResult
    End Function
End Class
End Namespace
