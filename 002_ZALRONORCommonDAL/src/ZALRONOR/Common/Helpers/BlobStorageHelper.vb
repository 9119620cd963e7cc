' Wraps Azure Storage blob operations (upload, download to a file or to memory, delete, list and
' copy) for one storage account whose connection details come from a remote server data row,
' either passed in directly or loaded by ID. Every public operation checks whether the blob client
' exists and calls Initialise if not, so one helper object connects once and is reused across many
' calls. Initialise must build the storage account before the client, because the client is
' created from that account. Outcomes go back as JobHelperResult, carrying an error message, an
' UploadStatus in ReturnValue, or a downloaded file path in Information. Upload failures and
' missing blobs on download are also written to the error log.
Imports ZALRONOR.Common.DAL
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Silos
Imports ZALRONOR.Common.Structures
Imports Microsoft.WindowsAzure.Storage
Imports Microsoft.WindowsAzure.Storage.Blob
Imports System.IO

Namespace Global.ZALRONOR.Common.Helpers

    Public Class BlobStorageHelper

        ''' <summary>
        ''' Set only by the ID constructor; when it has a value, GetStorageAccount reloads the row
        ''' on each Initialise.
        ''' </summary>
        Private ReadOnly _remoteServerID As Int32?
        ''' <summary>
        ''' Supplied by the DataRow constructor, or filled by GetStorageAccount from the ID lookup.
        ''' </summary>
        Private _remoteServerRow As DataRow

        ''' <summary>
        ''' Container used by every operation when the caller passes no container name.
        ''' </summary>
        Private Const DEFAULT_CONTAINER_NAME As String = "files"
        ''' <summary>
        ''' Shared by both download methods, which return this text as the error and also log it.
        ''' </summary>
        Private Const FILE_NOT_FOUND_ERROR As String = "This file could not be found on the server"

        ''' <summary>
        ''' The remote server rows that hold blob storage connections, by name.
        ''' </summary>
        Public Enum BlobStorageConnection
            ''' <summary>
            ''' Ties the connection name to the RemoteServer enum value, so the name resolves to the
            ''' same integer ID that the Int32? constructor takes.
            ''' </summary>
            ZALRONOR = Global.ZALRONOR.Common.DAL.Constants.Enums.RemoteServer.BackupBlobStorage
        End Enum

        ''' <summary>
        ''' Carried in JobHelperResult.ReturnValue: Success after a finished upload or copy,
        ''' FileExists when the target blob exists and overwriting is not allowed.
        ''' </summary>
        Public Enum UploadStatus
            Success = 0
            FileExists = 1
        End Enum

        ''' <summary>
        ''' Name/value pair applied to blob metadata after an upload; UploadFile checks ContainsKey
        ''' first, so a repeated name replaces the earlier value instead of throwing.
        ''' </summary>
        Public Structure MetadataItem

            Public Sub New(name As String, value As String)
                Me.Name = name
                Me.Value = value
            End Sub

            Public Name As String
            Public Value As String
        End Structure

        ''' <summary>
        ''' Both stay Nothing until Initialise succeeds; the code assigns them through their backing
        ''' fields _CloudStorageAccount and _Client because the properties are ReadOnly.
        ''' </summary>
        Public ReadOnly Property CloudStorageAccount As CloudStorageAccount
        Public ReadOnly Property Client As CloudBlobClient

        ''' <summary>
        ''' The row is looked up later, during Initialise; a Nothing ID with no row makes Initialise
        ''' fail with the not configured message.
        ''' </summary>
        Public Sub New(remoteServerID As Int32?)
            _remoteServerID = remoteServerID
        End Sub

        ''' <summary>
        ''' The row is used as given, with no database lookup.
        ''' </summary>
        Public Sub New(remoteServerRow As DataRow)
            _remoteServerRow = remoteServerRow
        End Sub

        ''' <summary>
        ''' Returns Nothing on success, or the first critical error from the two setup steps;
        ''' progress text goes to AddInfo with True as its second argument.
        ''' </summary>
        Public Function Initialise(Optional ByVal AddInfo As Action(Of String, Boolean) = Nothing) As JobHelperResult

            If AddInfo IsNot Nothing Then
                AddInfo.Invoke("Building Cloud Storage Credentials ...", True)
            End If

            ' Must succeed first, since CreateCloudBlobClient reads the account this step assigns.
            Dim result As JobHelperResult = GetStorageAccount()
            If result.IsCriticalError Then
                Return result
            End If

            If AddInfo IsNot Nothing Then
                AddInfo.Invoke("Connecting to Cloud Storage ...", True)
            End If

            result = CreateCloudBlobClient()
            If result.IsCriticalError Then
                Return result
            End If

            ' Success is signalled by returning Nothing rather than a result object.
            Return Nothing
        End Function


        ''' <summary>
        ''' A non-Nothing sourceFilePath takes precedence over stream; otherwise stream is uploaded
        ''' as given. Returns Success, FileExists with an error message, or the exception message
        ''' after logging it.
        ''' </summary>
        Public Function UploadFile(blobName As String,
                                   Optional ByVal sourceFilePath As String = Nothing,
                                   Optional ByVal stream As Stream = Nothing,
                                   Optional ByVal containerName As String = DEFAULT_CONTAINER_NAME,
                                   Optional ByVal metadataItems As List(Of MetadataItem) = Nothing,
                                   Optional ByVal allowOverwrite As Boolean = False,
                                   Optional ByVal uploadFromCopy As Boolean = False,
                                   Optional ByVal deleteSourceFile As Boolean = False,
                                   Optional ByVal checkSumBase64 As String = Nothing,
                                   Optional ByVal AddInfo As Action(Of String, Boolean) = Nothing) As JobHelperResult

            Try
                ' The Finally block hides the hourglass on every exit, including the early returns
                ' below.
                RENNONOR.ShowProcessHourGlass?.Invoke()

                ' Lazy connection: the first call on this object pays the setup cost and later
                ' calls reuse _Client.
                If _Client Is Nothing Then
                    '<--- If we are processing an entire archive using the same blob storage helper object, then we only need to call Initialise() once.
                    Dim result As JobHelperResult = Initialise(AddInfo)
                    If result.IsCriticalError Then
                        Return result
                    End If
                End If

                ' GetContainerReference only builds a local reference; CreateIfNotExists creates
                ' the container on the server, so uploading to a new container name needs no
                ' separate setup.
                Dim container As CloudBlobContainer = _Client.GetContainerReference(containerName)

                Try
                    container.CreateIfNotExists()
                    Dim blob As CloudBlockBlob = container.GetBlockBlobReference(blobName)

                    ' Checked before any temp copy is made, so a refused upload leaves the local
                    ' files untouched.
                    If blob.Exists() AndAlso Not allowOverwrite Then
                        Return New JobHelperResult With {
                            .CriticalErrorMessage = "A file already exists at this location",
                            .ReturnValue = UploadStatus.FileExists
                        }
                    End If

                    Dim uploadPath As String = Nothing
                    If sourceFilePath IsNot Nothing Then

                        'If file is part of another compound save (e.g. Billing Run PDF Archive), we first take a copy of the file so that 
                        'we don't inadvertently block file in the archive save process
                        If uploadFromCopy Then
                            ' The temp name is fixed, so an earlier copy is deleted first;
                            ' File.Copy without the overwrite flag throws when the target already
                            ' exists.
                            uploadPath = Path.GetTempPath & "blobupload.tmp"
                            If File.Exists(uploadPath) Then
                                File.Delete(uploadPath)
                            End If
                            File.Copy(sourceFilePath, uploadPath)
                        Else
                            ' Without uploadFromCopy the source file is read in place.
                            uploadPath = sourceFilePath
                        End If

                        'Upload blob from file
                        blob.UploadFromFile(uploadPath)
                    Else
                        'Upload blob from stream
                        blob.UploadFromStream(stream)
                    End If

                    ' The caller's checksum is stored as the blob's Content-MD5 after the upload
                    ' through a separate SetProperties call; it is not computed here.
                    If checkSumBase64 IsNot Nothing Then
                        blob.Properties.ContentMD5 = checkSumBase64
                        blob.SetProperties
                    End If

                    ' All items are merged into the local Metadata dictionary and then sent in one
                    ' SetMetadata call; for example items ("a","1") then ("a","2") leave a=2.
                    If metadataItems IsNot Nothing Then
                        For Each item As MetadataItem In metadataItems
                            If blob.Metadata.ContainsKey(item.Name) Then
                                blob.Metadata(item.Name) = item.Value
                            Else
                                blob.Metadata.Add(item.Name, item.Value)
                            End If
                        Next

                        blob.SetMetadata
                    End If

                    'Clean up temp file (if necessary)
                    If uploadPath IsNot Nothing AndAlso (uploadFromCopy OrElse deleteSourceFile) Then
                        File.Delete(uploadPath)
                    End If
                Catch ex As Exception
                    ' Logged as a Warning under "Blob Upload"; for stream uploads the file path in
                    ' the message is empty because sourceFilePath is Nothing.
                    RENNONOR.DataLayer.ErrorLog.Save(Nothing,
                                                 ex.HResult,
                                                 $"An error occurred while uploading the file '{sourceFilePath}' as blob '{blobName}':{vbNewLine}{vbNewLine}{ex.Message}",
                                                 Common.DAL.Silos.ErrorLog.Severities.Warning,
                                                 "Blob Upload",
                                                 Nothing,
                                                 Nothing,
                                                 Nothing)
                    Return New JobHelperResult With {.CriticalErrorMessage = ex.Message}
                End Try

                ' Reached only when the inner block finished without returning early.
                Return New JobHelperResult With {.ReturnValue = UploadStatus.Success}
            Finally
                RENNONOR.HideProcessHourGlass?.Invoke()
            End Try
        End Function

        ''' <summary>
        ''' Saves the blob to fileFolder plus fileName plus fileExtension and returns that full path
        ''' in Information. With the defaults, fileName "temp", extension ".tmp" and container
        ''' "files" give the temp folder, then AppNamespace, then files, then temp.tmp.
        ''' </summary>
        Public Function DownloadFile(blobName As String,
                                     fileName As String,
                                     fileExtension As String,
                                     Optional ByVal fileFolder As String = Nothing,
                                     Optional ByVal containerName As String = DEFAULT_CONTAINER_NAME,
                                     Optional ByVal AddInfo As Action(Of String, Boolean) = Nothing) As JobHelperResult

            Try
                RENNONOR.ShowProcessHourGlass?.Invoke()

                ' The default folder is per container, so same-named blobs from different
                ' containers do not collide; fileExtension is appended directly, so it must
                ' include its dot.
                fileFolder = If(fileFolder, Path.Combine(Path.GetTempPath, RENNONOR.AppNamespace, containerName))
                Dim downloadPath As String = Path.Combine(fileFolder, $"{fileName}{fileExtension}")

                If _Client Is Nothing Then
                    '<--- If we are processing an entire archive using the same blob storage helper object, then we only need to call Initialise() once.
                    Dim result As JobHelperResult = Initialise(AddInfo)
                    If result.IsCriticalError Then
                        Return result
                    End If
                End If

                Dim blockBlob As CloudBlockBlob = Client.GetContainerReference(containerName).GetBlockBlobReference(blobName)

                ' A missing blob is logged and returned before the local file system is touched,
                ' so an existing local copy survives.
                If Not blockBlob.Exists Then
                    RENNONOR.DataLayer.ErrorLog.Save(Nothing,
                                                 Nothing,
                                                 $"An error occurred while downloading the blob '{blobName}':{vbNewLine}{vbNewLine}{FILE_NOT_FOUND_ERROR}",
                                                 Common.DAL.Silos.ErrorLog.Severities.Warning,
                                                 "Blob Upload",
                                                 Nothing,
                                                 Nothing,
                                                 Nothing)
                    Return New JobHelperResult With {.CriticalErrorMessage = FILE_NOT_FOUND_ERROR}
                End If

                Try
                    'Ensure existing file on system is made writable (so that it can be deleted)
                    If File.Exists(downloadPath) Then
                        Dim fi As New FileInfo(downloadPath)
                        fi.IsReadOnly = False
                        File.Delete(downloadPath)
                    End If

                    If Not Directory.Exists(fileFolder) Then
                        Directory.CreateDirectory(fileFolder)
                    End If

                    ' Wait blocks on the async download, and FileMode.Create replaces any file;
                    ' failures raised through Wait arrive wrapped in AggregateException, so they
                    ' reach the general Catch rather than the IOException one.
                    blockBlob.DownloadToFileAsync(downloadPath, FileMode.Create).Wait()
                Catch ex As IOException
                    ' An IOException from deleting or creating the local file is reported as the
                    ' file being open elsewhere.
                    Return New JobHelperResult With {.CriticalErrorMessage = $"This file is currently open: {downloadPath}"}
                Catch ex As Exception
                    Return New JobHelperResult With {.CriticalErrorMessage = ex.Message}
                End Try

                Return New JobHelperResult With {.Information = downloadPath}
            Finally
                RENNONOR.HideProcessHourGlass?.Invoke()
            End Try
        End Function

        ''' <summary>
        ''' Returns (Nothing, stream) on success and (error, Nothing) on failure. After
        ''' DownloadToStream the stream position sits after the written bytes, so a reader must seek
        ''' back to 0 first.
        ''' </summary>
        Public Function DownloadMemoryStream(blobName As String,
                                             Optional ByVal containerName As String = DEFAULT_CONTAINER_NAME,
                                             Optional ByVal AddInfo As Action(Of String, Boolean) = Nothing) As (result As JobHelperResult, stream As MemoryStream)

            Try
                RENNONOR.ShowProcessHourGlass?.Invoke()

                ' Created before setup, but handed back only on the success path.
                Dim ms As New MemoryStream

                If _Client Is Nothing Then
                    '<--- If we are processing an entire archive using the same blob storage helper object, then we only need to call Initialise() once.
                    Dim result As JobHelperResult = Initialise(AddInfo)
                    If result.IsCriticalError Then
                        Return (result, Nothing)
                    End If
                End If

                Dim blockBlob As CloudBlockBlob = Client.GetContainerReference(containerName).GetBlockBlobReference(blobName)

                If Not blockBlob.Exists Then
                    RENNONOR.DataLayer.ErrorLog.Save(Nothing,
                                                 Nothing,
                                                 $"An error occurred while downloading the blob '{blobName}':{vbNewLine}{vbNewLine}{FILE_NOT_FOUND_ERROR}",
                                                 Common.DAL.Silos.ErrorLog.Severities.Warning,
                                                 "Blob Upload",
                                                 Nothing,
                                                 Nothing,
                                                 Nothing)
                    Return (New JobHelperResult With {.CriticalErrorMessage = FILE_NOT_FOUND_ERROR}, Nothing)
                End If

                Try
                    blockBlob.DownloadToStream(ms)
                Catch ex As Exception
                    Return (New JobHelperResult With {.CriticalErrorMessage = ex.Message}, Nothing)
                End Try

                Return (Nothing, ms)
            Finally
                RENNONOR.HideProcessHourGlass?.Invoke()
            End Try
        End Function

        ''' <summary>
        ''' DeleteIfExists makes a missing blob a silent no-op. This method has no Try, so service
        ''' exceptions reach the caller unchanged; it returns Nothing on success.
        ''' </summary>
        Public Function DeleteFile(blobName As String,
                                   Optional ByVal containerName As String = DEFAULT_CONTAINER_NAME,
                                   Optional ByVal AddInfo As Action(Of String, Boolean) = Nothing) As JobHelperResult

            If _Client Is Nothing Then
                '<--- If we are processing an entire archive using the same blob storage helper object, then we only need to call Initialise() once.
                Dim result As JobHelperResult = Initialise(AddInfo)
                If result.IsCriticalError Then
                    Return result
                End If
            End If

            Dim blockBlob As CloudBlockBlob = _Client.GetContainerReference(containerName).GetBlockBlobReference(blobName)
            blockBlob.DeleteIfExists()

            Return Nothing
        End Function

        ''' <summary>
        ''' Returns the top-level block blob names in the container, with an empty list when the
        ''' container does not exist.
        ''' </summary>
        Public Function GetBlobList(Optional ByVal containerName As String = DEFAULT_CONTAINER_NAME,
                                    Optional ByVal AddInfo As Action(Of String, Boolean) = Nothing) As (result As JobHelperResult, blobs As List(Of String))

            Dim blobs As New List(Of String)

            If _Client Is Nothing Then
                '<--- If we are processing an entire archive using the same blob storage helper object, then we only need to call Initialise() once.
                Dim result As JobHelperResult = Initialise(AddInfo)
                If result.IsCriticalError Then
                    Return (result, Nothing)
                End If
            End If

            If AddInfo IsNot Nothing Then
                AddInfo.Invoke($"Connecting to Storage Container: {containerName} ...", True)
            End If

            Dim container As CloudBlobContainer = Client.GetContainerReference(containerName)

            If Not container.Exists Then
                Return (Nothing, blobs)
            End If

            ' With flat listing off, virtual directories come back as CloudBlobDirectory items,
            ' and the exact type test below skips them along with page and append blobs.
            For Each blob As IListBlobItem In container.ListBlobs(Nothing, False)
                If blob.GetType Is GetType(CloudBlockBlob) Then
                    blobs.Add(DirectCast(blob, CloudBlockBlob).Name)
                End If
            Next

            Return (Nothing, blobs)
        End Function

        ''' <summary>
        ''' Copies within one container by downloading the source to a local temp file and uploading
        ''' it under the new name; overwrite is off, so an existing target comes back as FileExists,
        ''' and the source blob is left unchanged.
        ''' </summary>
        Public Function CopyBlob(blobName As String,
                                 sourceBlobName As String,
                                 Optional ByVal containerName As String = DEFAULT_CONTAINER_NAME,
                                 Optional ByVal metadataItems As List(Of MetadataItem) = Nothing,
                                 Optional ByVal AddInfo As Action(Of String, Boolean) = Nothing) As JobHelperResult

            ' The downloaded path in Information becomes the sourceFilePath of the upload below.
            Dim result As JobHelperResult = DownloadFile(sourceBlobName, "temp", ".tmp", Nothing, containerName, AddInfo)
            If result.IsCriticalError Then
                Return result
            End If


            ' Positional arguments: no stream, no overwrite, no temp copy, and deleteSourceFile
            ' True, so the local temp.tmp is removed after a successful upload.
            result = UploadFile(blobName,
                                result.Information,
                                Nothing,
                                containerName,
                                metadataItems,
                                False,
                                False,
                                True)

            ' A FileExists result is returned as is, keeping its ReturnValue.
            If result.IsCriticalError Then
                Return result
            End If

            Return New JobHelperResult With {.ReturnValue = UploadStatus.Success}
        End Function

        ''' <summary>
        ''' When an ID is set, the row is loaded and replaces any row already held, so the ID wins
        ''' over a supplied row.
        ''' </summary>
        Private Function GetStorageAccount() As JobHelperResult
            Try
                If Not _remoteServerID.HasValue AndAlso _remoteServerRow Is Nothing Then
                    Return New JobHelperResult With {.CriticalErrorMessage = "Blob Storage Remote Server is not configured"}
                End If

                If _remoteServerID.HasValue Then
                    Dim remoteServerResult As CacheItem = RENNONOR.DataLayer.RemoteServer.Get(_remoteServerID, Nothing)
                    If Not remoteServerResult.Success Then
                        Return New JobHelperResult With {.CriticalErrorMessage = remoteServerResult.ExtendedErrorMessage}
                    End If
                    ' Any result that is not a single row is treated as no record found.
                    If Not remoteServerResult.Data.IsSingleRow Then
                        Return New JobHelperResult With {.CriticalErrorMessage = "No Remote Server record found"}
                    End If

                    _remoteServerRow = remoteServerResult.Data.Rows(0)
                End If

                Dim isSecure As Boolean = _remoteServerRow.Field(Of Boolean)(RemoteServer.Fields.ISSECURE)
                ' ISSECURE True gives "https", False gives "http".
                Dim schema As String = $"http{If(isSecure, "s", "")}"
                Dim username As String = _remoteServerRow.Field(Of String)(RemoteServer.Fields.USERNAME)
                Dim loginPassword As String = _remoteServerRow.Field(Of String)(RemoteServer.Fields.LOGINPASSWORD)
                Dim serverName As String = _remoteServerRow.Field(Of String)(RemoteServer.Fields.SERVERNAME)
                Dim port As Int32? = _remoteServerRow.Field(Of Int32?)(RemoteServer.Fields.PORT)
                ' The remote server's user name serves as the storage AccountName and its login
                ' password as the AccountKey.
                Dim connectionString As String = $"DefaultEndpointsProtocol={schema};AccountName={username};AccountKey={loginPassword};"

                '<--- Only include detailed settings if using local emulator (the Azure defaults are used otherwise)
                If serverName IsNot Nothing AndAlso serverName <> "blob.core.windows.net" Then
                    connectionString &= $"BlobEndpoint={schema}://{serverName}:{port}/{username};"
                    ' Nullable arithmetic keeps port + 1 and port + 2 as Nothing when PORT is
                    ' null, so each endpoint then renders with an empty port after the colon.
                    connectionString &= $"QueueEndpoint={schema}://{serverName}:{port + 1}/{username};"
                    connectionString &= $"TableEndpoint={schema}://{serverName}:{port + 2}/{username};"
                End If

                ' Parse throws on a malformed string; the Catch below turns that into a critical
                ' error result.
                _CloudStorageAccount = CloudStorageAccount.Parse(connectionString)
            Catch ex As Exception
                Return New JobHelperResult With {.CriticalErrorMessage = $"An error occurred while creating Cloud Storage Account:{vbNewLine}{vbNewLine}{ex.Message}"}
            End Try

            Return Nothing
        End Function

        ''' <summary>
        ''' Relies on _CloudStorageAccount being set, which holds because Initialise calls it only
        ''' after GetStorageAccount succeeds.
        ''' </summary>
        Private Function CreateCloudBlobClient() As JobHelperResult
            Try
                _Client = _CloudStorageAccount.CreateCloudBlobClient()
            Catch ex As Exception
                Return New JobHelperResult With {.CriticalErrorMessage = $"An error occurred while creating Cloud Blob Client:{vbNewLine}{vbNewLine}{ex.Message}"}
            End Try

            Return Nothing
        End Function

    End Class

End Namespace
