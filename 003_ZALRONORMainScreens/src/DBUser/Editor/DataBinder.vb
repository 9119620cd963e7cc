' Moves one DBUser record between the data layer and the editor controls. LoadScreenData fetches
' the row into SCREENDATA.CacheItem. RefreshControls copies its columns into Fields and fills the
' team-role and user-role combo boxes. Main_PreSave and Main_Save write the values back, and
' Delete removes the row. DBUserID on Fields decides between a new record, which uses defaults,
' and an existing one, which is read from the row.
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Silos
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Structures
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings

Namespace DBUser.Editor

Public Class DataBinder

    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Read by Configuration.Refresh; while it is True, a refresh reloads the controls. It is
    ''' cleared by a completed RefreshControls and by a successful Main_Save.
    ''' </summary>
    Public Property IsDirty As Boolean = False

    Public Sub New(ByVal configuration As Configuration)
        _cfg = configuration
        IsDirty = False
    End Sub

    Private Sub LoadScreenData()
        With _cfg.Fields

            ' No DBUserID means a new user, so the cache slot is emptied and RefreshControls reads
            ' nothing from it.
            If .DBUserID.HasValue Then
                Dim cacheItem As CacheItem
                cacheItem = RENNONOR.DataLayer.DBUser.Get(.DBUserID)

                ' A failed fetch and a result that is not exactly one row both throw, and
                ' Configuration.Refresh turns either into an abort-and-close.
                If Not cacheItem.Success Then Throw New ScreenDataException(cacheItem, False)
                If Not cacheItem.IsSingleRow Then Throw New ScreenDataException(cacheItem, True)

                SCREENDATA.CacheItem = cacheItem
            Else
                SCREENDATA.CacheItem = Nothing

            End If

        End With
    End Sub

    Public Sub RefreshControls()
        With _cfg.Fields
            ' IsSuppressEvents stays True for the whole load. The Finally turns it off even when a
            ' fetch throws or the method exits early.
            WFSV.IsSuppressEvents = True
            Try

            ' On the first load only, every field and control is blanked and DBUserID comes from
            ' SpawnParameters. Later loads keep the current DBUserID, which Main_Save sets after
            ' saving a new user.
            If Not _cfg.IsInitialised Then
                .DBUserID = Nothing
                .HasTwoFactor = False
                .IsWebUser = False
                .PrevDBUserID = Nothing
                .PrevEmailAddress = Nothing
                .DisplayNameTextBox.Value = Nothing
                .EmailAddressTextBox.Value = Nothing
                .IsActiveCheckBox.IsChecked = False
                .IsTestSystemUserCheckBox.IsChecked = False
                .OfficePhoneTextBox.Value = Nothing
                .TeamRoleIDComboBox.SelectedValue = Nothing
                .UserInitialsTextBox.Value = Nothing
                .UserNameTextBox.Value = Nothing
                .UserRoleIDComboBox.SelectedValue = Nothing
                .UserSignatureTextBox.Value = Nothing

                .DBUserID = _cfg.SpawnParameters.DBUserID
            End If

            Me.LoadScreenData()

            ' Exiting here still runs the Finally, but it skips the IsDirty reset at the end.
            If _cfg.IsAbortAndClose Then
                Exit Sub
            End If

            ' Each column is copied only when a row was loaded. For a new user on the first load,
            ' the defaults are HasTwoFactor False, IsActive checked and IsTestSystemUser
            ' unchecked, with the text boxes blank. For example, spawning with no DBUserID gives
            ' an active, non-test user with two-factor off.
            If .DBUserID.HasValue Then .HasTwoFactor = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(ZALRONOR.Common.DAL.Silos.DBUser.Fields.HASTWOFACTOR, True)
            If Not .DBUserID.HasValue AndAlso Not _cfg.IsInitialised Then .HasTwoFactor = False
            If .DBUserID.HasValue Then .IsWebUser = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(ZALRONOR.Common.DAL.Silos.DBUser.Fields.ISWEBUSER, True)
            ' PrevDBUserID and PrevEmailAddress keep the stored ID and email next to the editable
            ' controls.
            If .DBUserID.HasValue Then .PrevDBUserID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(ZALRONOR.Common.DAL.Silos.DBUser.Fields.DBUSERID, True)
            If .DBUserID.HasValue Then .PrevEmailAddress = SCREENDATA.CacheItem.GetSingleValue(Of String)(ZALRONOR.Common.DAL.Silos.DBUser.Fields.EMAILADDRESS, True)
            If .DBUserID.HasValue Then .DisplayNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(ZALRONOR.Common.DAL.Silos.DBUser.Fields.DISPLAYNAME, True)
            If .DBUserID.HasValue Then .EmailAddressTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(ZALRONOR.Common.DAL.Silos.DBUser.Fields.EMAILADDRESS, True)
            If .DBUserID.HasValue Then .IsActiveCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(ZALRONOR.Common.DAL.Silos.DBUser.Fields.ISACTIVE, True)
            If Not .DBUserID.HasValue AndAlso Not _cfg.IsInitialised Then .IsActiveCheckBox.IsChecked = True
            If .DBUserID.HasValue Then .IsTestSystemUserCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(ZALRONOR.Common.DAL.Silos.DBUser.Fields.ISTESTSYSTEMUSER, True)
            If Not .DBUserID.HasValue AndAlso Not _cfg.IsInitialised Then .IsTestSystemUserCheckBox.IsChecked = False
            If .DBUserID.HasValue Then .OfficePhoneTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(ZALRONOR.Common.DAL.Silos.DBUser.Fields.OFFICEPHONE, True)
            ' Passes True when no DBUserID is set and False otherwise. A failed list fetch throws,
            ' just as a failed record fetch does.
            SCREENDATA.TeamRoleIDComboBox_CACHEITEM = RENNONOR.DataLayer.TeamRole.Get(Not .DBUserID.HasValue)
            If Not SCREENDATA.TeamRoleIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.TeamRoleIDComboBox_CACHEITEM, False)
            ' The list is loaded, keyed by TEAMROLEID and showing TEAMROLENAME, before the stored
            ' TeamRoleID is assigned on the next line.
            .TeamRoleIDComboBox.Initialize(SCREENDATA.TeamRoleIDComboBox_CACHEITEM.Data, ZALRONOR.Common.DAL.Silos.TeamRole.Fields.TEAMROLEID, ZALRONOR.Common.DAL.Silos.TeamRole.Fields.TEAMROLENAME)
            If .DBUserID.HasValue Then .TeamRoleIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(ZALRONOR.Common.DAL.Silos.DBUser.Fields.TEAMROLEID, True)
            If .DBUserID.HasValue Then .UserInitialsTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(ZALRONOR.Common.DAL.Silos.DBUser.Fields.USERINITIALS, True)
            If .DBUserID.HasValue Then .UserNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(ZALRONOR.Common.DAL.Silos.DBUser.Fields.USERNAME, True)
            ' Unlike the team-role list, this call uses the same arguments for new and existing
            ' users.
            SCREENDATA.UserRoleIDComboBox_CACHEITEM = RENNONOR.DataLayer.DBUserRole.Get(False, True, False)
            If Not SCREENDATA.UserRoleIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.UserRoleIDComboBox_CACHEITEM, False)
            .UserRoleIDComboBox.Initialize(SCREENDATA.UserRoleIDComboBox_CACHEITEM.Data, ZALRONOR.Common.DAL.Silos.DBUserRole.Fields.USERROLEID, ZALRONOR.Common.DAL.Silos.DBUserRole.Fields.USERROLENAME)
            If .DBUserID.HasValue Then .UserRoleIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(ZALRONOR.Common.DAL.Silos.DBUser.Fields.USERROLEID, True)
            If .DBUserID.HasValue Then .UserSignatureTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(ZALRONOR.Common.DAL.Silos.DBUser.Fields.USERSIGNATURE, True)

            Finally
            WFSV.IsSuppressEvents = False
            End Try

            ' Runs only when the load completes without exiting early or throwing.
            Me.IsDirty = False
        End With
    End Sub

    ''' <summary>
    ''' Called by ShowScreen after the first Refresh. Its body is empty, so the controls keep the
    ''' values RefreshControls set.
    ''' </summary>
    Public Sub SetControlInitialValues()

    End Sub

    ''' <summary>
    ''' Reads the text box, not the stored row, so the subtitle shows the value present when Refresh
    ''' runs.
    ''' </summary>
    Public Function GetScreenSubTitle() As String
        Return _cfg.Fields.DisplayNameTextBox.Value
    End Function

    Public Function Main_PreSave() As Boolean
        With _cfg.Fields
            ' Nothing is added to preSaveErrors, so the function returns True and shows no
            ' message. Any check added must append its message, and the messages are then shown
            ' one per line.
            Dim preSaveErrors As New List(Of String)

            If preSaveErrors.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbNewLine, preSaveErrors), False)
            Return (preSaveErrors.Count = 0)
        End With
    End Function

    Public Function Main_Save() As Boolean
        With _cfg.Fields
            ' IsChecked.Value and HasTwoFactor.Value read Nullable values and throw
            ' InvalidOperationException if either is Nothing. RefreshControls gives HasTwoFactor a
            ' value: a default for new users on the first load, and the stored value otherwise.
            Dim result = RENNONOR.DataLayer.DBUser.Save _
                                    (.DBUserID,
                                     .DisplayNameTextBox.Value,
                                     .EmailAddressTextBox.Value,
                                     .IsActiveCheckBox.IsChecked.Value,
                                     .OfficePhoneTextBox.Value,
                                     .TeamRoleIDComboBox.SelectedValue,
                                     .UserInitialsTextBox.Value,
                                     .UserNameTextBox.Value,
                                     .UserRoleIDComboBox.SelectedValue,
                                     .UserSignatureTextBox.Value,
                                     .IsTestSystemUserCheckBox.IsChecked.Value,
                                     .HasTwoFactor.Value)

            If result.Success Then
                ' Storing the returned ID turns a new record into an existing one, so the next
                ' RefreshControls reads the saved row. For example, a new user saved with 42
                ' returned reloads row 42.
                .DBUserID = result.ReturnValue
                Me.IsDirty = False
            Else
                ' Only non-validation failures are logged; the user message is shown for every
                ' failure.
                If result.IsNotValidation Then
                    MainForm.LogScreenProcResultError(result, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\DBUser\DBUser.Editor\DataBinder.vb", "Main_Save")
                End If
                MessageBoxHelper.ShowOK(result.UserErrorMessage, False)
            End If
            ' Copied on success and on failure alike.
            _cfg.HasRowVersionValidation = result.HasRowVersionValidation
            Return result.Success
        End With
    End Function

    Public Function Delete() As Boolean
        ' Uses the current DBUserID. IsDirty and the fields are left as they are, whatever the
        ' result.
        Dim result = RENNONOR.DataLayer.DBUser.Delete(_cfg.Fields.DBUserID)

        If result.Success Then
            Return True
        Else
            If result.IsNotValidation Then
                MainForm.LogScreenProcResultError(result, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\DBUser\DBUser.Editor\DataBinder.vb", "Delete")
            End If
            MessageBoxHelper.ShowOK(result.UserErrorMessage, False)
            Return False
        End If
    End Function

End Class

End Namespace
