' Handles the user actions of the two-factor type dialog: keyboard shortcuts, changes to the type
' combo box, and the Continue (save) and Cancel buttons. Configuration creates one instance and
' passes KeyDown to it, Controller wires the button and combo events to its handlers, and
' Configuration.Refresh calls PostInitialise_Action and Main_RefreshControlPermissions. The
' DataBinder's IsDirty flag is the shared state: a combo change sets it, the permission refresh
' reads it, and a reload of the controls clears it. Save and cancel end the dialog by setting
' DialogForm.DialogResult.
Imports System.Windows.Forms
Imports ZALRONOR.Common
Imports ZALRONOR.Common.DAL
Imports ZALRONOR.Common.DAL.Silos
Imports RalnoRo.WinForms.Constants
Namespace Login_TwoFactor.Editor
Public Class BusinessLogic
    Private ReadOnly _cfg As Configuration

    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' Holds the IsDirty value seen by the previous Main_RefreshControlPermissions call, so the
    ''' dirty/clean branch there runs only when the flag flips.
    ''' </summary>
    Private _lastIsJobSiteChanged As Boolean

    ''' <summary>
    ''' F7 and F8 move focus backward and forward, F12 and F11 highlight the save and cancel
    ''' buttons, and Alt+S or Alt+C press those buttons only when their current permission is
    ''' EditEnabled. Enter calls MainSaveButton_Click but does not leave the Try, so the remaining
    ''' key checks still run after it.
    ''' </summary>
    Public Sub [KeyDown](e As KeyEventArgs)
        Try
            With _cfg
                If e.KeyCode = Keys.Enter Then MainSaveButton_Click(Nothing, Nothing)

                If e.KeyCode = Keys.F7 Then
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                    Exit Try
                End If

                If e.KeyCode = Keys.F8 Then
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                    Exit Try
                End If

                If e.KeyCode = Keys.F12 Then
                    _cfg.Fields.MainSaveButton.Highlight()
                    Exit Try
                End If

                If e.Alt And e.KeyCode = Keys.S Then
                    If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.EditEnabled Then
                        .Fields.MainSaveButton.Select()
                        .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                    End If
                    Exit Try
                End If

                If e.KeyCode = Keys.F11 Then
                    _cfg.Fields.MainCancelButton.Highlight()
                    Exit Try
                End If

                If e.Alt And e.KeyCode = Keys.C Then
                    If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.EditEnabled Then
                        .Fields.MainCancelButton.Select()
                        .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If
                    Exit Try
                End If

            End With
        Catch ex1 As Structures.ScreenDataException
            ' A ScreenDataException passes its own error type, parameter text and user message
            ' through, and any other exception is passed whole. The Finally block then hands the
            ' screen to MainForm.ScreenCriticalError whenever it has been marked for abort.
            _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, , ex1.ParameterText, ex1.UserErrorMessage)
        Catch ex2 As Exception
            _cfg.SetAbortAndClose(, , ex2)
        Finally
            If (_cfg.IsAbortAndClose) Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Any change of selection marks the screen dirty and recomputes button permissions at once, so
    ''' the save button's modal permission follows the edit.
    ''' </summary>
    Public Sub TwoFactorTypeIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(Nothing)
            End With
            'Catch any datavalidation errors
        Catch ex1 As Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, , ex1.ParameterText, ex1.UserErrorMessage)
        Catch ex2 As Exception
            _cfg.SetAbortAndClose(, , ex2)
        Finally
            If (_cfg.IsAbortAndClose) Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' When IsDirty is set, the save button's modal permission becomes EditEnabled, and when it is
    ''' clear it becomes Save. The cancel button always gets EditEnabled. For example, picking a new
    ''' type sets IsDirty to True, so save becomes EditEnabled. After RefreshControls resets IsDirty
    ''' to False, the next call sets it back to Save.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)
        With _cfg.Fields

            Dim isDirty = _cfg.DataBinder.IsDirty
            Dim shouldSetModalPermissions = True
            Dim designPermissions As RalnoRo.WinForms.Security.PermissionType
            Dim modalPermissions As RalnoRo.WinForms.Security.PermissionType
            ' _lastIsJobSiteChanged changes only when IsDirty differs from the last call. Starting
            ' from False, the first dirty call flips it to True and a later clean call flips it
            ' back.
            If Not isDirty = _lastIsJobSiteChanged Then
                _lastIsJobSiteChanged = isDirty
                If isDirty Then
                    designPermissions = RalnoRo.WinForms.Security.PermissionType.Read
                    modalPermissions = RalnoRo.WinForms.Security.PermissionType.Save
                Else
                    designPermissions = RalnoRo.WinForms.Security.PermissionType.EditEnabled
                    modalPermissions = RalnoRo.WinForms.Security.PermissionType.EditEnabled
                End If
            End If

            If isDirty And shouldSetModalPermissions Then
                .MainSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.EditEnabled
            Else
                .MainSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Save
            End If

            .MainCancelButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.EditEnabled

        End With
    End Sub

    ''' <summary>
    ''' Does nothing unless the save button's current permission is EditEnabled; this also covers
    ''' the Enter key and EnterKeyPressed paths, which call it with Nothing arguments. Past that
    ''' check, IsCloseOnSave (default True) sets DialogResult to OK. With IsCloseOnSave False, the
    ''' screen is marked uninitialised and refreshed exactly once: by the first block when
    ''' IsResetOnSave is False, or by the second when it is True. With both flags True, the result
    ''' is set and the screen is also refreshed.
    ''' </summary>
    Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
        Dim isValid = True
        Dim isBusinessLogicValid = True
        Dim shouldRefreshControls = False
        With _cfg.Fields
            If .MainSaveButton.ControlPermissions.CurrentPermissionType <> RalnoRo.WinForms.Security.PermissionType.EditEnabled Then Exit Sub

            isValid = True
            shouldRefreshControls = True

            If (isValid And isBusinessLogicValid) Then
                If (_cfg.IsCloseOnSave) Then
                    _cfg.DialogForm.DialogResult = Windows.Forms.DialogResult.OK
                Else
                    If Not _cfg.IsResetOnSave Then
                        ' Clearing IsInitialised makes Refresh reload the controls from the spawn
                        ' parameters and run PostInitialise_Action again.
                        _cfg.IsInitialised = False
                        _cfg.Refresh()

                    End If
                End If
            End If
            If (isValid And isBusinessLogicValid) Then
                If (_cfg.IsResetOnSave) Then
                    _cfg.IsInitialised = False
                    _cfg.Refresh()
                End If
            End If

        End With
    End Sub

    ''' <summary>
    ''' Setting the form's DialogResult is how WinForms ends a modal dialog; here it ends with
    ''' Cancel and changes no screen state.
    ''' </summary>
    Public Sub CancelButton_Click(sender As Object, e As EventArgs)
        With _cfg.Fields
            _cfg.DialogForm.DialogResult = Windows.Forms.DialogResult.Cancel
        End With
    End Sub

    ''' <summary>
    ''' Builds a two-row table, Email and Authenticator App, keyed by the TwoFactorType enum values,
    ''' binds it to the combo box and selects the ID from the spawn parameters. Refresh calls this
    ''' whenever IsInitialised is False, which can happen again after a resetting save, so the table
    ''' is rebuilt on each call.
    ''' </summary>
    Friend Sub PostInitialise_Action()
        With _cfg.Fields
            Dim twoFactorTypesTable As New DataTable
            twoFactorTypesTable.Columns.Add(New DataColumn(TwoFactorType.Fields.TWOFACTORTYPEID, GetType(Int32)))
            twoFactorTypesTable.Columns.Add(New DataColumn(TwoFactorType.Fields.TWOFACTORTYPENAME, GetType(String)))
            Dim newEmailRow As DataRow = twoFactorTypesTable.NewRow()
            newEmailRow(TwoFactorType.Fields.TWOFACTORTYPEID) = DAL.Constants.Enums.TwoFactorType.Email
            newEmailRow(TwoFactorType.Fields.TWOFACTORTYPENAME) = "Email"
            twoFactorTypesTable.Rows.Add(newEmailRow)

            Dim newAppRow As DataRow = twoFactorTypesTable.NewRow()
            newAppRow(TwoFactorType.Fields.TWOFACTORTYPEID) = DAL.Constants.Enums.TwoFactorType.Authenticator_App
            newAppRow(TwoFactorType.Fields.TWOFACTORTYPENAME) = "Authenticator App"
            twoFactorTypesTable.Rows.Add(newAppRow)
            .TwoFactorTypeIDComboBox.Initialize(twoFactorTypesTable, TwoFactorType.Fields.TWOFACTORTYPEID, TwoFactorType.Fields.TWOFACTORTYPENAME)
            ' The selection is applied after Initialize binds the table, because the value that
            ' DataBinder.RefreshControls set was applied before this Initialize call.
            .TwoFactorTypeIDComboBox.SelectedValue = _cfg.SpawnParameters.TwoFactorTypeID
            ' Removing the handler before adding it keeps a single EnterKeyPressed subscription
            ' when this method runs again, so Enter in the combo saves once rather than once per
            ' initialisation.
            RemoveHandler .TwoFactorTypeIDComboBox.EnterKeyPressed, AddressOf _cfg.BusinessLogic.MainSaveButton_Click
            AddHandler .TwoFactorTypeIDComboBox.EnterKeyPressed, AddressOf _cfg.BusinessLogic.MainSaveButton_Click

        End With
    End Sub
End Class
End Namespace
