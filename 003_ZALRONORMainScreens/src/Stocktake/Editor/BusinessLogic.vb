' Handles user actions on the stocktake editor dialog: keyboard shortcuts, changes to the two
' combo boxes, and the Save and Cancel buttons. Each combo change marks the shared DataBinder
' dirty and recomputes button permissions. Save is enabled only when something has changed and
' both combos hold a value. Saving runs the DataBinder's pre-save check and then its save. After
' that the dialog either closes or refreshes, depending on the Configuration flags. Handler errors
' become an abort-and-close on the Configuration, after which the screen's critical error routine
' runs.
Option Explicit On

Imports ZALRONOR.Common
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.Wrappers
Imports RalnoRo.WinForms.Enums
Imports RalnoRo.WinForms.Security

Namespace Stocktake.Editor

    Public Class BusinessLogic
        'Fields'
        Private ReadOnly _cfg As Configuration

        'Constructor'
        Public Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

        'Public methods'
        Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
            With _cfg
                'Default screen key handlers'
                If e.KeyCode = Windows.Forms.Keys.F7 Then
                    _cfg.SelectNextControl(CType(_cfg.Screen.ActiveControl, Windows.Forms.Control), False)
                    Exit Sub
                ElseIf e.KeyCode = Windows.Forms.Keys.F8 Then
                    _cfg.SelectNextControl(CType(_cfg.Screen.ActiveControl, Windows.Forms.Control), True)
                    Exit Sub
                ElseIf e.KeyCode = Windows.Forms.Keys.F12 Then
                    _cfg.Fields.MainSaveButton.Highlight()
                    Exit Sub
                ElseIf e.Alt And e.KeyCode = Windows.Forms.Keys.S Then
                    ' The shortcut is ignored unless the button's current permission is Normal, so
                    ' a Locked Save cannot be triggered from the keyboard. The button is selected
                    ' before its handler runs, so focus leaves the editing control first.
                    If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Normal Then
                        .Fields.MainSaveButton.Select()
                        ' Passing Nothing is acceptable because neither click handler reads sender
                        ' or e. MainSaveButton_Click also checks the permission again itself.
                        .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                    End If
                    Exit Sub
                ElseIf e.KeyCode = Windows.Forms.Keys.F11 Then
                    _cfg.Fields.MainCancelButton.Highlight()
                    Exit Sub
                ElseIf e.Alt And e.KeyCode = Windows.Forms.Keys.C Then
                    If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Normal Then
                        .Fields.MainCancelButton.Select()
                        .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If
                    Exit Sub
                End If
            End With
        End Sub

        Public Sub LocationIDComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)
            Try
                With _cfg.Fields
                    ' Any change of location counts as an edit. Recomputing permissions straight
                    ' away lets Save unlock as soon as both combos hold values.
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.ValueChange)

                End With
            Catch exSD As Structures.ScreenDataException
                ' A ScreenDataException carries its own error type and user message. Any other
                ' exception is recorded as a general error along with its stack trace.
                _cfg.SetAbortAndClose(CType(exSD.ErrorType, Integer), exSD.Message, exSD.ParameterText, exSD.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(Constants.ErrorTypeID.General, ex.Message, ex.StackTrace)
            Finally
                ' Finally runs on both the success and error paths, so the critical error routine
                ' is reached whenever an abort was recorded, tagged with this handler's name.
                If (_cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(_cfg, , , "LocationIDComboBox_SelectedValueChanged")
            End Try
        End Sub

        Public Sub StocktakeTypeIDComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)
            Try
                With _cfg.Fields
                    ' Same flow as the location handler: mark the screen dirty, then recompute
                    ' permissions.
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.ValueChange)


                End With
            Catch exSD As Structures.ScreenDataException
                _cfg.SetAbortAndClose(CType(exSD.ErrorType, Integer), exSD.Message, exSD.ParameterText, exSD.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(Constants.ErrorTypeID.General, ex.Message, ex.StackTrace)
            Finally
                If (_cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(_cfg, , , "StocktakeTypeIDComboBox_SelectedValueChanged")
            End Try
        End Sub

        'Public functions'
        Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)

            Dim isNavigable As Boolean = True

            With _cfg.Fields
                Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
                ' Validity is recomputed on each call, so it always matches the current
                ' selections. Together with the dirty flag it decides Save's permission below:
                ' Normal only when both are true, Locked otherwise. For example, a changed
                ' location with no stocktake type leaves Save Locked.
                Dim isValid As Boolean = Main_IsValid()

                Static _BusinessLogicStateIsDirty As Boolean
                Dim newPermissionType, newCompoundPermissionType As PermissionType


                isNavigable = isNavigable And isValid

                'Set the screen state based on whether the screen is dirty'
                If isDirty <> _BusinessLogicStateIsDirty Then

                    ' The static flag keeps the dirty value seen on the previous call, so this
                    ' block runs only when the dirty state flips.
                    _BusinessLogicStateIsDirty = isDirty
                    If isDirty Then
                        newPermissionType = PermissionType.Disabled
                        newCompoundPermissionType = PermissionType.Locked
                    Else
                        newPermissionType = PermissionType.Normal
                        newCompoundPermissionType = PermissionType.Normal
                    End If

                End If

                'Set the state of the buttons on the form save, OK ...'
                If isDirty AndAlso isValid Then .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Normal Else .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Locked

                ' While there are unsaved changes the caption becomes "&Cancel", giving it the
                ' Alt+C mnemonic. Otherwise the button's own caption is restored.
                If Not isDirty Then .MainCancelButton.ResetCaption() Else .MainCancelButton.Caption = "&Cancel"
                ' Cancel is left usable whether or not the screen is dirty.
                .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Normal


            End With
        End Sub

        Public Function Main_IsValid() As Boolean
            With _cfg.Fields

                ' Valid means both combos have a selected value. An empty selection in either one
                ' returns False.
                If Not .LocationIDComboBox.SelectedValue.HasValue Then Return False
                If Not .StocktakeTypeIDComboBox.SelectedValue.HasValue Then Return False
                Return True

            End With
        End Function

        Protected Function GetState() As State
            With _cfg.Fields

                ' Add is True when no StocktakeID is held yet and Edit is True when one is, so
                ' exactly one flag is set. For example, once a successful save stores the returned
                ' ID, the state reads as Edit.
                Return New State(Not (.StocktakeID.HasValue), .StocktakeID.HasValue)

            End With
        End Function

        Public Sub RefreshState()
            Try
                With _cfg.Fields
                    Dim currentState As State = GetState()
                    ' This runs from Configuration.Refresh right after the permission recompute.
                    ' Resetting and then applying pushes the Save button's current permission onto
                    ' its control.
                    Call .MainSaveButton.ControlPermissions.ResetState()
                    Call .MainSaveButton.ControlPermissions.ApplyPermissionType()
                End With
            Catch exSD As Structures.ScreenDataException
                _cfg.SetAbortAndClose(CType(exSD.ErrorType, Integer), exSD.Message, exSD.ParameterText, exSD.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(Constants.ErrorTypeID.General, ex.Message, ex.StackTrace)
            Finally
                If (_cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            Dim isSuccessfulSave As Boolean = True
            Dim isOkClose As Boolean = True
            Dim isdbchange As Boolean = False


            ' The permission guard makes a call from any path do nothing while Save is not Normal,
            ' whether it comes from a click, Enter or Alt+S.
            With _cfg.Fields
                'Exit if button permission is not normal'
                If .MainSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.Normal Then Exit Sub

                'First: allow user defined rule checks to abort save'
                If Not (_cfg.DataBinder.Main_PreSave()) Then Exit Sub

                'Second: call the save method'
                isSuccessfulSave = _cfg.DataBinder.Main_Save

                ' On failure, Main_Save has already shown the error message, so nothing further
                ' happens here.
                If isSuccessfulSave Then isdbchange = True
                'Third: if isSuccessfulSave then call the action method'
                If isSuccessfulSave And isOkClose Then
                    ' With the constructor defaults (close on save, no reset), setting
                    ' DialogResult closes the modal dialog with OK. If neither flag is set,
                    ' IsInitialised is cleared and Refresh reloads the controls.
                    If _cfg.IsCloseOnSave Then
                        _cfg.DialogForm.DialogResult = Windows.Forms.DialogResult.OK
                    ElseIf Not _cfg.IsResetOnSave Then
                        _cfg.IsInitialised = False
                        _cfg.Refresh()
                    End If
                End If

                If isSuccessfulSave And isOkClose Then
                    ' Reset is handled separately so that it also runs when IsCloseOnSave is set.
                    ' For example, close False with reset True refreshes once here, while close
                    ' False with reset False refreshes once in the block above.
                    If _cfg.IsResetOnSave Then
                        _cfg.IsInitialised = False
                        _cfg.Refresh()
                    End If
                End If


            End With
        End Sub
        Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            With _cfg.Fields

                ' Setting DialogResult closes the dialog without saving, and any unsaved changes
                ' are dropped.
                _cfg.DialogForm.DialogResult = Windows.Forms.DialogResult.Cancel

            End With
        End Sub

    End Class
End Namespace
