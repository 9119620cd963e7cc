' Loads, shows and saves the data for copying a job. LoadScreenData fetches the source job row by
' JobID into SCREENDATA.CacheItem. RefreshControls fills the client, user and contact combo boxes
' and pre-selects the job's stored values. Main_Save sends the current selections to
' Job_Copy.Execute. All three share _cfg.Fields and SCREENDATA, and IsDirty tells
' Configuration.Refresh whether a reload is needed. RefreshControls must run before saving,
' because it sets JobID and the combo lists that Main_Save reads.
Imports ZALRONOR.Common.Structures
Imports ZALRONOR.Common.DAL
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Silos
Imports ZALRONOR.Common.Helpers
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers
Imports Security = RalnoRo.WinForms.Security

Namespace Job_Copy.Editor

    Public Class DataBinder


#Region " Private fields "

        Private ReadOnly _cfg As Configuration

#End Region

#Region " Constructor "

        Public Sub New(ByVal configuration As Configuration)
            _cfg = configuration
            IsDirty = False
        End Sub

#End Region

#Region " Friend observables "

        ''' <summary>
        ''' Cleared after a completed refresh and after a successful save. Configuration.Refresh
        ''' reloads controls while it is True.
        ''' </summary>
        Public Property IsDirty As Boolean = False

#End Region

#Region " Load screen data "

        ''' <summary>
        ''' Throws ScreenDataException when the fetch fails, and uses the two-argument form when it
        ''' does not return exactly one row. With no JobID, the cache is cleared instead.
        ''' </summary>
        Private Sub LoadScreenData()
            With _cfg.Fields
                'SCREEN LEVEL
                If .JobID.HasValue Then
                    Dim screenLevelResult As CacheItem = RENNONOR.DataLayer.Job_Editor.Get(.JobID)
                    If Not screenLevelResult.Success Then
                        Throw New ZALRONOR.Common.Structures.ScreenDataException(screenLevelResult)
                    ElseIf Not screenLevelResult.IsSingleRow Then
                        Throw New ZALRONOR.Common.Structures.ScreenDataException(screenLevelResult, True)
                    End If

                    SCREENDATA.CacheItem = screenLevelResult
                Else
                    SCREENDATA.CacheItem = Nothing
                End If
            End With
        End Sub

#End Region

#Region " Refresh controls data from model "

        Public Sub RefreshControls()
            With _cfg.Fields
                WFSV.IsSuppressEvents = True
                Try

                ' On the first load only, fields and selections are wiped and JobID comes from the
                ' spawn parameters. Later refreshes keep the current JobID.
                If Not _cfg.IsInitialised Then
                    .JobID = Nothing
                    .NewJobID = Nothing
                    .ClientIDComboBox.SelectedValue = Nothing
                    .JobByUIDComboBox.SelectedValue = Nothing
                    .ClientContactIDComboBox.SelectedValue = Nothing

                    .JobID = _cfg.SpawnParameters.JobID
                End If

                LoadScreenData()
                ' Exit Sub still runs Finally, so events are re-enabled, but IsDirty is left
                ' unchanged.
                If _cfg.IsAbortAndClose Then Exit Sub

                ' Each list fetch gets Not JobID.HasValue, which is True only when no source job
                ' is loaded.
                ClientIDComboBox_CACHEITEM = RENNONOR.DataLayer.Client_SimpleList.Get(Not .JobID.HasValue)
                If Not ClientIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(ClientIDComboBox_CACHEITEM)
                .ClientIDComboBox.Initialize(ClientIDComboBox_CACHEITEM.Data, Client_SimpleList.Fields.CLIENTID, Client_SimpleList.Fields.CLIENTNAME)
                ' The job's stored client is selected only when a job is loaded. Otherwise the
                ' combo keeps its cleared or current value.
                If .JobID.HasValue Then .ClientIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Job_Editor.Fields.CLIENTID)

                JobByUIDComboBox_CACHEITEM = RENNONOR.DataLayer.DBUser_List.Get(Nothing, Not .JobID.HasValue, True)
                If Not JobByUIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(JobByUIDComboBox_CACHEITEM)
                .JobByUIDComboBox.Initialize(JobByUIDComboBox_CACHEITEM.Data, DBUser_List.Fields.DBUSERID, DBUser_List.Fields.DISPLAYNAME)
                If .JobID.HasValue Then .JobByUIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Job_Editor.Fields.JOBBYUID)

                ' The contact list depends on the client. With client 12 selected,
                ' Contact_SimpleList.Get(12, Nothing, …) fills the combo and it becomes editable.
                ' With no client, the combo is hidden and its list is not reloaded.
                If .ClientIDComboBox.SelectedValue.HasValue Then
                    .ClientContactIDComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Edit
                    ClientContactIDComboBox_CACHEITEM = RENNONOR.DataLayer.Contact_SimpleList.Get(.ClientIDComboBox.SelectedValue, Nothing, Not .JobID.HasValue)
                    If Not ClientContactIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(ClientContactIDComboBox_CACHEITEM)
                    .ClientContactIDComboBox.Initialize(ClientContactIDComboBox_CACHEITEM.Data, Contact_SimpleList.Fields.CONTACTID, Contact_SimpleList.Fields.CONTACTSHORTNAME)
                Else
                    .ClientContactIDComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Hidden
                End If
                ' Sets the stored contact even when the combo was hidden above.
                If .JobID.HasValue Then .ClientContactIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Job_Editor.Fields.CLIENTCONTACTID)

                Finally
                ' Runs even when a fetch throws, so events are never left suppressed.
                WFSV.IsSuppressEvents = False
                End Try
                IsDirty = False
            End With
        End Sub

#End Region

#Region " Set initial values for controls "

        Public Sub SetControlInitialValues()

        End Sub

#End Region

#Region " Save "
        ''' <summary>
        ''' Collects validation messages and shows them joined by line breaks in one box. Returns
        ''' True only when the list is empty.
        ''' </summary>
        Public Function Main_PreSave() As Boolean
            With _cfg.Fields
                Dim errorList As New List(Of String)

                If errorList.Count <> 0 Then
                    MessageBoxHelper.ShowOK(String.Join(vbCrLf, errorList), False)
                End If
                Return errorList.Count = 0
            End With
        End Function


        ''' <summary>
        ''' Sends contact, client, user, source JobID and NewJobID to the copy procedure. On
        ''' success, JobID becomes the returned value and IsDirty is cleared. On failure,
        ''' non-validation errors are logged and the user message is shown.
        ''' </summary>
        Public Function Main_Save() As Boolean
            With _cfg.Fields
                Dim result As ProcResult = RENNONOR.DataLayer.Job_Copy.Execute(.ClientContactIDComboBox.SelectedValue, _
                                                         .ClientIDComboBox.SelectedValue, _
                                                         .JobByUIDComboBox.SelectedValue, _
                                                         .JobID, _
                                                         .NewJobID, _
                                                         Nothing)

                If result.Success Then
                    .JobID = result.ReturnValue
                    IsDirty = False
                Else
                    If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                    MessageBoxHelper.ShowOK(result.UserErrorMessage)
                End If

                ' Copied whether or not the save succeeded.
                _cfg.HasRowVersionValidation = result.HasRowVersionValidation

                Return result.Success
            End With
        End Function

#End Region

    End Class

End Namespace
