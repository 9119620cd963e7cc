' Provides shared user-interface helpers for the main screens: they report a procedure result, run
' a job locally under a wait cursor, show file and folder dialogs, and open a URL, file or folder
' in the system handler. ViewItem sorts a destination string by its scheme prefix and file
' attributes, then passes it to ViewUrl, ViewFolder or ViewFile. Most helpers show failures to the
' user through MessageBoxHelper, and the View methods also log the exception through App.MainForm.
' Each dialog helper disposes its dialog in a Finally block before returning.
Imports ZALRONOR.Main.Screens
#Region " Imports "

Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Jobs
Imports ZALRONOR.Common.DAL.Constants.Enums
Imports ZALRONOR.Common.Jobs.Models
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports System.IO

#End Region

Namespace Global.ZALRONOR.Main

    Public Module MainFormHelpers

#Region " Public Methods "

        '-------------------------------------------------------------------------------- 
        '/// <summary> 
        '///   Handles a procedure return value  
        '/// </summary> 
        '/// <param name="procResult">ProcResult object</param> 
        '/// <remarks></remarks> 
        '/// <history>      
        '/// </history> 
        '--------------------------------------------------------------------------------  
        Public Function HandleProcResult(procResult As ZALRONOR.Common.DAL.Framework.ProcResult) As Boolean

            ' A failed result shows its UserErrorMessage in an OK box, and the caller receives the
            ' Success flag so it can stop its own work.
            If Not procResult.Success Then MessageBoxHelper.ShowOK(procResult.UserErrorMessage, False)

            Return procResult.Success
        End Function

        '-------------------------------------------------------------------------------- 
        '/// <summary> 
        '///   Starts a local job
        '/// </summary> 
        '/// <param name="jobDefID">Job definition ID</param> 
        '/// <param name="parameterText">Parameter text (optional)</param> 
        '/// <remarks></remarks> 
        '/// <history>      
        '/// </history> 
        '--------------------------------------------------------------------------------  
        Public Function ExecuteLocalJob(jobDefID As Integer, Optional parameterText As String = Nothing) As Boolean

            Dim jobExecutionResult As JobExecutionResult

            Try

                MousePointerHelper.ShowUIHourGlass()

                ' Only the job definition ID, the parameter text and the current user's ID are
                ' passed, and every other argument is Nothing. If Execute throws, the Finally
                ' still restores the cursor and the exception reaches the caller, so the Return
                ' below only runs with an assigned result.
                jobExecutionResult = JobManager.Execute(Nothing, jobDefID, Nothing, Nothing, Nothing, Nothing, Nothing, parameterText, WFSV.CurrentUser.UserID)

                ' The message is shown whenever the job reports error text, but the return value
                ' depends only on Result.
                If Not String.IsNullOrWhiteSpace(jobExecutionResult.JobErrorMessage) Then
                    MessageBoxHelper.ShowOK($"The job could not be completed:{vbCrLf & vbCrLf & jobExecutionResult.JobErrorMessage}", False)
                End If

            Finally

                MousePointerHelper.HideUIHourGlass()

            End Try

            ' Returns True only for EventStatus.Completed, and any other status gives False.
            Return jobExecutionResult.Result = EventStatus.Completed

        End Function

        ''' <summary>
        ''' The ShowDialog result is not checked, so the caller gets FileName whichever button
        ''' closed the dialog. An option left as Nothing keeps the dialog's default. extensionList
        ''' is used as the Filter string, for example "Text files (*.txt)|*.txt".
        ''' </summary>
        Public Function ShowOpenFileDialog(title As String, Optional ByVal rootFolder As String = Nothing, Optional ByVal extensionList As String = Nothing, Optional ByVal defaultFileExtension As String = Nothing) As String

            Dim openFile As System.Windows.Forms.OpenFileDialog

            Try

                openFile = New System.Windows.Forms.OpenFileDialog

                With openFile
                    .Title = title
                    If rootFolder IsNot Nothing Then .InitialDirectory = rootFolder
                    If extensionList IsNot Nothing Then .Filter = extensionList
                    If defaultFileExtension IsNot Nothing Then .DefaultExt = defaultFileExtension
                End With

                openFile.ShowDialog()

                Return openFile.FileName

            Catch ex As Exception
                ' A badly formed Filter string, for instance, throws before the dialog opens. The
                ' error is shown and Nothing is returned, so callers must handle both Nothing and
                ' an empty path.
                MessageBoxHelper.ShowOK($"An error occurred opening the dialog box:{vbCrLf}{vbCrLf}{ex.Message}", False)
                Return Nothing
            Finally
                ' The ?. covers the case where the constructor threw and openFile was never
                ' assigned.
                openFile?.Dispose()
            End Try

        End Function

        ''' <summary>
        ''' Takes the same steps as ShowOpenFileDialog with a SaveFileDialog. DefaultExt is added by
        ''' the dialog when the user types a name without an extension.
        ''' </summary>
        Public Function ShowSaveFileDialog(title As String, Optional ByVal rootFolder As String = Nothing, Optional ByVal extensionList As String = Nothing, Optional ByVal defaultFileExtension As String = Nothing) As String

            Dim saveFile As System.Windows.Forms.SaveFileDialog

            Try

                saveFile = New System.Windows.Forms.SaveFileDialog

                With saveFile
                    .Title = title
                    If rootFolder IsNot Nothing Then .InitialDirectory = rootFolder
                    If extensionList IsNot Nothing Then .Filter = extensionList
                    If defaultFileExtension IsNot Nothing Then .DefaultExt = defaultFileExtension
                End With

                saveFile.ShowDialog()

                Return saveFile.FileName

            Catch ex As Exception
                MessageBoxHelper.ShowOK($"An error occurred opening the dialog box:{vbCrLf}{vbCrLf}{ex.Message}", False)
                Return Nothing
            Finally
                saveFile?.Dispose()
            End Try

        End Function

        Public Function ShowFolderBrowserDialog(description As String, Optional ByVal startLocation As String = Nothing) As String

            Dim folderDialog As System.Windows.Forms.FolderBrowserDialog

            Try

                folderDialog = New System.Windows.Forms.FolderBrowserDialog

                folderDialog.Description = description

                ' Setting the start location is best effort, so a failure here, such as a
                ' malformed path, is swallowed and the dialog still opens.
                Try
                    If startLocation IsNot Nothing Then
                        If Directory.Exists(startLocation) Then
                            folderDialog.SelectedPath = startLocation
                        Else
                            'If location is a file, use the directory name it belongs to
                            folderDialog.SelectedPath = Path.GetDirectoryName(startLocation)
                        End If
                    End If
                Catch
                    'do nothing if setting the start location fails
                End Try

                ' Cancel returns Nothing. Any other result returns SelectedPath only when it is
                ' non-empty, so the caller gets either a real path or Nothing.
                If folderDialog.ShowDialog() = System.Windows.Forms.DialogResult.Cancel Then

                    Return Nothing

                ElseIf folderDialog.SelectedPath <> "" Then

                    Return folderDialog.SelectedPath

                End If

                Return Nothing

            Catch ex As Exception
                MessageBoxHelper.ShowOK($"An error occurred creating folder browse dialog box:{vbCrLf}{vbCrLf}{ex.Message}", False)
                Return Nothing
            Finally
                folderDialog?.Dispose()
            End Try

        End Function

        Public Sub ViewItem(ByVal destination As String)

            ' A null or empty destination does nothing.
            If String.IsNullOrEmpty(destination) Then Exit Sub

            If destination.ToUpper().StartsWith("HTTP://") OrElse destination.ToUpper().StartsWith("HTTPS://") OrElse destination.ToUpper().StartsWith("FTP://") Then

                ViewUrl(destination)

            Else

                Try

                    ' GetAttributes throws for a path that does not exist, and the Catch then
                    ' reports it as invalid. ViewFolder and ViewFile catch their own errors, so
                    ' those do not reach this Catch.
                    Dim attributes As IO.FileAttributes = IO.File.GetAttributes(destination)

                    ' Masking with And tests the Directory flag alone, because a folder can also
                    ' carry flags such as ReadOnly or Hidden.
                    If (attributes And IO.FileAttributes.Directory) = IO.FileAttributes.Directory Then

                        ViewFolder(destination)

                    Else

                        ViewFile(destination)

                    End If

                Catch
                    MessageBoxHelper.ShowOK($"{destination} is not a valid file path", False)
                End Try

            End If

        End Sub

        Public Sub ViewUrl(ByVal url As String)
            Try
                ' An empty url does nothing and shows no message.
                If url <> "" Then

                    Dim uriSource As String = url
                    Dim uriKind As UriKind = UriKind.Absolute
                    Dim shellProcess As Process
                    Dim validUri As Uri = Nothing

                    ' Only absolute URIs pass, so a bare host name without a scheme is rejected
                    ' with a message before any process starts.
                    If Not Uri.TryCreate(uriSource, uriKind, validUri) Then
                        MessageBoxHelper.ShowOK($"'{url}' is not a valid URL", False)
                        Exit Sub
                    End If

                    'Let the Windows default handler open the URL. Mono hands a URL to no handler, so
                    'on Linux the desktop's open command is started with it.
                    shellProcess = New Process With {
                        .StartInfo = If(Environment.OSVersion.Platform = PlatformID.Unix, New ProcessStartInfo("xdg-open", Convert.ToChar(34) & url & Convert.ToChar(34)), New ProcessStartInfo(url) With {
                            .UseShellExecute = True
                        })
                    }
                    ' Using disposes the Process object after Start, and the started handler keeps
                    ' running.
                    Using shellProcess
                        shellProcess.Start()
                    End Using

                End If

            Catch ex As Exception
                Dim msg As String = $"An error occurred while opening the URL '{url}'"
                ' The failure is logged with the method name and URL before the user sees the
                ' message.
                App.MainForm.LogHandledWindowsException("ViewUrl", msg, url, ex)
                MessageBoxHelper.ShowOK(msg, False)
            End Try
        End Sub

        Public Sub ViewFile(ByVal filePath As String)
            Try
                ' A missing file is reported to the user without logging, and only exceptions are
                ' logged.
                If Not File.Exists(filePath) Then
                    MessageBoxHelper.ShowOK($"'{filePath}' is not a valid file path", False)
                    Exit Sub
                End If

                ' Quotes wrap the path so explorer receives a path containing spaces as one
                ' argument. Process.Start can return Nothing, hence the ?. before Dispose.
                Process.Start("explorer.exe", Convert.ToChar(34) & filePath & Convert.ToChar(34))?.Dispose()

            Catch ex As Exception
                Dim msg As String = $"An error occurred while opening the file '{filePath}'"
                App.MainForm.LogHandledWindowsException("ViewFile", msg, filePath, ex)
                MessageBoxHelper.ShowOK(msg, False)
            End Try
        End Sub

        Public Sub ViewFolder(ByVal folder As String)
            Try
                ' A missing folder is reported without logging.
                If Not Directory.Exists(folder) Then
                    MessageBoxHelper.ShowOK($"'{folder}' is not a valid folder path", False)
                    Exit Sub
                End If

                ' Uses the same quoting and disposal as ViewFile, so explorer opens the folder
                ' itself.
                Process.Start("explorer.exe", Convert.ToChar(34) & folder & Convert.ToChar(34))?.Dispose()

            Catch ex As Exception
                Dim msg As String = $"An error occurred while opening the folder '{folder}'"
                App.MainForm.LogHandledWindowsException("ViewFolder", msg, folder, ex)
                MessageBoxHelper.ShowOK(msg, False)
            End Try
        End Sub

#End Region

    End Module

End Namespace
