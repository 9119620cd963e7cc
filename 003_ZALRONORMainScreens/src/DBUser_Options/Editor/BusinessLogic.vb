' Runs the user options editor's keyboard shortcuts, checkbox reactions, save and cancel. A
' checkbox toggle sets the data binder's IsDirty flag. Main_RefreshControlPermissions then reads
' that flag, so Save is enabled only while an edit is pending. A save runs pre-save checks and
' then the data save. Next it either closes the dialog or re-renders the screen, and
' Main_PostSave_Action copies the checkbox values into WFSV. Handlers report failures through the
' configuration's abort-and-close flag, which the Finally block turns into
' MainForm.ScreenCriticalError.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Settings

Namespace DBUser_Options.Editor
Public Class BusinessLogic
    ''' <summary>
    ''' The shared configuration, which gives access to the fields, the data binder, the flags and
    ''' the dialog form.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    Public Sub New(config As Configuration)
        _cfg = config
    End Sub
    ''' <summary>
    ''' F7 moves focus back and F8 moves it forward through the tab stops. F12 and F11 only
    ''' highlight Save and Cancel. Alt+S and Alt+C run the click handlers, but only when that
    ''' button's current permission is Enabled. The plain F-key tests come first, so each key press
    ''' takes at most one branch.
    ''' </summary>
    Public Sub KeyDown(ByVal e As KeyEventArgs)
        With _cfg
            If e.KeyCode = Keys.F7 Then
                _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
            ElseIf e.KeyCode = Keys.F8 Then
                _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
            ElseIf e.KeyCode = Keys.F12 Then
                _cfg.Fields.MainSaveButton.Highlight()
            ElseIf e.Alt And e.KeyCode = Keys.S Then
                ' Selecting the button first moves focus onto it before the click handler runs, as
                ' a mouse click would.
                If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled Then
                    .Fields.MainSaveButton.Select()
                    ' Nothing is passed for sender and e because the handler reads neither.
                    .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                End If
            ElseIf e.KeyCode = Keys.F11 Then
                _cfg.Fields.MainCancelButton.Highlight()
            ElseIf e.Alt And e.KeyCode = Keys.C Then
                If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled Then
                    .Fields.MainCancelButton.Select()
                    ' CancelButton_Click only sets DialogResult to Cancel, so nothing is saved.
                    .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                End If
            End If
        End With
    End Sub
#Region "Event Handlers"
#Region "IsAutoCollapseFilterPanelCheckBox_ToggleStateChanged"
    ''' <summary>
    ''' Any toggle marks the screen dirty, even one that returns the box to its loaded value. The
    ''' permission refresh then enables Save. RefreshControls suppresses events while it loads
    ''' values, which keeps loading from marking the screen dirty.
    ''' </summary>
    Public Sub IsAutoCollapseFilterPanelCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                '' Apply any control level permissions
                Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.System)

            End With
        Catch dataException As Common.Structures.ScreenDataException
            ' A ScreenDataException keeps its own error type and user message. Any other exception
            ' is reported as ScreenUnhandledError with its stack trace.
            _cfg.SetAbortAndClose(dataException.ErrorType, dataException.Message, dataException.ParameterText, dataException.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
        Finally
            ' The flag is checked in Finally so the critical-error path runs whichever Catch set
            ' it.
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub
#End Region
#Region "IsAutoCollapseLeftMenuCheckBox_ToggleStateChanged"
    ''' <summary>
    ''' Same steps as the filter panel toggle: mark dirty, then refresh permissions.
    ''' </summary>
    Public Sub IsAutoCollapseLeftMenuCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                '' Apply any control level permissions
                Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.System)

            End With
        Catch dataException As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(dataException.ErrorType, dataException.Message, dataException.ParameterText, dataException.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub
#End Region
#End Region
#Region "Refresh Control Permissions"
#Region "Main_RefreshControlPermissions"
    ''' <summary>
    ''' Recomputes Save and Cancel from the current IsDirty value. On a clean screen Save is Hidden
    ''' and Cancel gets its default caption. After a toggle (IsDirty True) Save is Enabled and
    ''' Cancel reads "&amp;Cancel". Configuration.Refresh calls this with Render, and the checkbox
    ''' handlers call it with System.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType, Optional gridName As String = Nothing)
        ' A Static local in an instance method keeps its value between calls on the same instance
        ' and starts as False.
        Static lastIsDirty As Boolean

        With _cfg.Fields
            '' Get current edit state
            Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
            Dim isValid As Boolean = True

            '' Apply control permissions
            Dim saveEnabled As Security.PermissionType
            Dim cancelEnabled As Security.PermissionType

            '' Set non user default permission settings when the edit state changes
            If Not (isDirty = lastIsDirty) Then
                lastIsDirty = isDirty
                If isDirty Then
                    saveEnabled = Security.PermissionType.ReadOnly
                    cancelEnabled = Security.PermissionType.Hidden
                Else
                    saveEnabled = Security.PermissionType.Enabled
                    cancelEnabled = Security.PermissionType.Enabled
                End If
            End If

            '' SAVE button
            If isDirty AndAlso isValid Then
                ' ModalPermissionType is the value KeyDown and MainSaveButton_Click later see
                ' through CurrentPermissionType.
                .MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
            Else
                .MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Hidden
            End If

            '' CANCEL button
            If Not isDirty Then
                ' A clean screen restores the button's default caption.
                .MainCancelButton.ResetCaption()
            Else
                ' The ampersand marks C as the access key, matching the Alt+C shortcut in KeyDown.
                .MainCancelButton.Caption = "&Cancel"
            End If
            ' Cancel stays enabled whether or not the screen is dirty, so the dialog can always be
            ' dismissed.
            .MainCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled


        End With
    End Sub
#End Region
#End Region
#Region "State Objects"
    ''' <summary>
    ''' Add is True when DBUserID has no value, and Edit is True when it has one, so exactly one of
    ''' the two is set.
    ''' </summary>
    Protected Function GetState() As State
        With _cfg.Fields
            '' Set parameters
            Dim isAdd As Boolean = Not .DBUserID.HasValue
            Dim isEdit As Boolean = .DBUserID.HasValue
            '' Create the new state
            Dim state As New State(isAdd, isEdit)
            Return state
        End With
    End Function
    ''' <summary>
    ''' Configuration.Refresh calls this right after Main_RefreshControlPermissions. It resets the
    ''' Save button's permission state and then applies it again.
    ''' </summary>
    Public Sub RefreshState()
        Try
            With _cfg.Fields
                '' Get the current state
                Dim currentState As State = GetState()
                '' Clear and apply permissions
                .MainSaveButton.ControlPermissions.ResetState()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
            End With
        Catch dataException As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(dataException.ErrorType, dataException.Message, dataException.ParameterText, dataException.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub
#End Region
#Region "MainSaveButton_Click"
    ''' <summary>
    ''' Exits without a message if Save is not Enabled, and exits if pre-save validation returns
    ''' False. A successful Main_Save also writes the returned ID into DBUserID, and the post-save
    ''' steps below depend on that.
    ''' </summary>
    Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
        Dim isValid As Boolean = True
        Dim mainTabSuccess As Boolean = True
        Dim isLoadMessage As Boolean = False

        With _cfg.Fields
            '' Check permissions
            If .MainSaveButton.ControlPermissions.CurrentPermissionType <> Security.PermissionType.Enabled Then Exit Sub
            '' Presave on controls
            If Not _cfg.DataBinder.Main_PreSave() Then Exit Sub
            '' Main Save
            mainTabSuccess = _cfg.DataBinder.Main_Save()
            If mainTabSuccess Then isLoadMessage = True

            '' Post save
            If isValid And mainTabSuccess Then
                ' After a successful save there are three outcomes. With IsCloseOnSave (True by
                ' default) the dialog returns OK. Otherwise, without IsResetOnSave, the screen
                ' reloads the saved record. With IsResetOnSave, it resets after the post-save
                ' steps further down.
                If _cfg.IsCloseOnSave Then
                    _cfg.DialogForm.DialogResult = DialogResult.OK
                ElseIf Not _cfg.IsResetOnSave Then
                    _cfg.IsInitialised = False
                    ' RefreshControls reloads DBUserID from SpawnParameters when IsInitialised is
                    ' False. Copying the saved ID here makes the reload show the record just
                    ' saved.
                    _cfg.SpawnParameters.DBUserID = .DBUserID
                    _cfg.Refresh()
                End If
            End If

            '' Invoke Post Save Activities
            _cfg.BusinessLogic.Main_PostSave_Action(mainTabSuccess)

            ' The reset runs after Main_PostSave_Action, so the WFSV values are already updated.
            ' SpawnParameters are left unchanged, so RefreshControls restores the ID the screen
            ' was opened with.
            If isValid And mainTabSuccess AndAlso _cfg.IsResetOnSave Then
                _cfg.IsInitialised = False
                _cfg.Refresh()
            End If
        End With
    End Sub
#End Region
#Region "CancelButton_Click"
    Public Sub CancelButton_Click(sender As Object, e As EventArgs)
        With _cfg.Fields
            ' Setting DialogResult on a modal form ends it with that result.
            _cfg.DialogForm.DialogResult = DialogResult.Cancel
        End With
    End Sub
#End Region
    ''' <summary>
    ''' Returns False and changes nothing when the save failed.
    ''' </summary>
    Friend Function Main_PostSave_Action(isTabSuccess As Boolean) As Boolean
        If Not isTabSuccess Then Return False
        With _cfg.Fields
            ' Not applies to the whole comparison, so the left menu is expanded only when the box
            ' is unchecked. A null IsChecked makes the comparison Nothing, which If treats as
            ' False.
            If Not .IsAutoCollapseLeftMenuCheckBox.IsChecked = True Then
                Call MainForm.ExpandLeftMenu()
            End If
            ' Copies both saved choices into WFSV.
            WFSV.IsAutoCollapseLeftMenu = .IsAutoCollapseLeftMenuCheckBox.IsChecked
            WFSV.IsAutoCollapseFilterPanel = .IsAutoCollapseFilterPanelCheckBox.IsChecked

            Return True
        End With
    End Function
End Class
End Namespace
