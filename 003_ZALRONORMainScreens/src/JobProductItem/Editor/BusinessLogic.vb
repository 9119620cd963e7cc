' Handles events for a dialog that edits one job product item: keyboard shortcuts, product, option
' and quantity edits, and the save, cancel and delete buttons. Edits set the shared DataBinder's
' IsDirty flag and call Main_RefreshControlPermissions, which combines that flag with Main_IsValid
' to set the Save, Cancel and Delete buttons. RefreshState works separately: it locks fields from
' the record state built by GetState. A save runs Main_PreSave and Main_Save, then either closes
' the dialog or reinitialises and refreshes it, and then runs Main_PostSave's stock check. The
' change and state handlers route failures through SetAbortAndClose, and their Finally block
' escalates to ScreenCriticalError.
Imports RalnoRo.WinForms.Security
Imports ZALRONOR.Common
Imports ZALRONOR.Common.Helpers
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers
Imports ZALRONOR.Common.Structures
Imports ZALRONOR.Common.DAL.Silos

Namespace JobProductItem.Editor

Public Class BusinessLogic

    Private ReadOnly _cfg As Configuration

    Public Sub New(config As Configuration)
        Me._cfg = config
    End Sub

    ''' <summary>
    ''' F7 and F8 move focus with opposite direction flags, and F11 and F12 only highlight buttons.
    ''' Alt+S and Alt+C call the same click handlers with Nothing arguments. Because = binds tighter
    ''' than And, each test reads as e.Alt And (KeyCode = key).
    ''' </summary>
    Public Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)

        With _cfg
            If e.KeyCode = Keys.F7 Then
                _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
            ElseIf e.KeyCode = Keys.F8 Then
                _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
            ElseIf e.KeyCode = Keys.F12 Then
                _cfg.Fields.MainSaveButton.Highlight()
            ElseIf e.Alt And e.KeyCode = Keys.S Then
                ' The shortcut acts only while the Save button is Enabled, so it cannot save when
                ' the button is inactive.
                If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                    .Fields.MainSaveButton.Select()
                    Call .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                End If
            ElseIf e.KeyCode = Keys.F11 Then
                _cfg.Fields.MainCancelButton.Highlight()
            ElseIf e.Alt And e.KeyCode = Keys.C Then
                If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                    .Fields.MainCancelButton.Select()
                    Call .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                End If
            End If
        End With
    End Sub

    Public Sub ProductID_TextChanged(sender As System.Object, e As System.EventArgs)
        Try
            With _cfg.Fields

            ' The option selection is cleared before the option list is reloaded for the new
            ' product, or disabled when no product is set.
            .ProductOptionIDComboBox.SelectedValue = Nothing

            If .ProductID.HasValue Then
                .ProductOptionIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

                ' The first argument is True only when the item has no JobProductItemID yet. A
                ' failed fetch throws ScreenDataException, which the catch below turns into an
                ' abort.
                SCREENDATA.ProductOptionIDComboBox_CACHEITEM = RENNONOR.DataLayer.ProductOption.Get(Not .JobProductItemID.HasValue, .ProductID, Nothing, Nothing)
                If Not SCREENDATA.ProductOptionIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.ProductOptionIDComboBox_CACHEITEM)
                ' The suppression flag is set only around filling the combo box and is cleared
                ' straight after.
                WFSV.IsSuppressEvents = True
                .ProductOptionIDComboBox.Initialize(SCREENDATA.ProductOptionIDComboBox_CACHEITEM.Data, DAL.Silos.ProductOption.Fields.PRODUCTOPTIONID, DAL.Silos.ProductOption.Fields.PRODUCTOPTIONNAME)
                WFSV.IsSuppressEvents = False

            Else
                .ProductOptionIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Disabled
            End If

            End With

        Catch ex As ScreenDataException
            ' ScreenDataException passes on its own error type and user message. Any other
            ' exception is recorded as ScreenUnhandledError with its stack trace. Either way,
            ' Finally escalates once the abort flag is set.
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    Public Sub ItemQtyTextBox_TextChanged(sender As System.Object, e As System.EventArgs)
        Try
            With _cfg.Fields

            ' Every quantity change marks the record dirty, whatever the new value, and then the
            ' buttons are recalculated.
            _cfg.DataBinder.IsDirty = True

            Call Me.Main_RefreshControlPermissions()

            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    Public Sub ProductOptionIDComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)
        Try
            With _cfg.Fields

            _cfg.DataBinder.IsDirty = True

            Call Me.Main_RefreshControlPermissions()

            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    Public Sub Main_RefreshControlPermissions(Optional ByVal userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType = RalnoRo.WinForms.Constants.UserInteractionType.None, Optional ByVal gridName As String = Nothing)

        ' Because lastIsDirty is Static, it keeps its value between calls on the same instance. It
        ' starts as False, so the navigation and list branch runs only when the dirty flag
        ' changes.
        Static lastIsDirty As Boolean
        Dim isSecure As Boolean = True
        Dim navigationPermissionType, listPermissionType As PermissionType

        With _cfg.Fields
            Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
            ' isSecure is always True, so save validity comes from Main_IsValid alone.
            Dim isSaveValid As Boolean = isSecure And Me.Main_IsValid()

            If isDirty <> lastIsDirty Then
                lastIsDirty = isDirty
                If isDirty Then
                    navigationPermissionType = PermissionType.Disabled
                    listPermissionType = PermissionType.Inactive
                Else
                    navigationPermissionType = PermissionType.Enabled
                    listPermissionType = PermissionType.Enabled
                End If
            End If

            ' Save is Enabled only when the record is both dirty and valid. For example, a
            ' quantity typed with no product chosen leaves Save Inactive.
            If isDirty AndAlso isSaveValid Then
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Inactive
            End If

            ' A clean record gets the button's default caption. A dirty one shows "&Cancel", whose
            ' ampersand gives the same Alt+C mnemonic the KeyDown handler handles.
            If Not isDirty Then
                .MainCancelButton.ResetCaption()
            Else
                .MainCancelButton.Caption = "&Cancel"
            End If
            .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled

            ' Delete is offered only for a record that already has a JobProductItemID.
            If .JobProductItemID.HasValue Then
                .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
                .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Inactive
            End If
        End With
    End Sub

    Public Function Main_IsValid() As Boolean

        With _cfg.Fields

            ' Each required value returns False as soon as it is missing. The product option is
            ' not required.
            If Not .JobProductID.HasValue Then Return False

            If Not .ProductID.HasValue Then Return False

            If .ItemQtyTextBox.Value Is Nothing Then Return False

            Return True
        End With
    End Function

    Protected Function GetState() As State
        With _cfg.Fields
            ' The first two arguments are opposites, both taken from whether JobProductItemID has
            ' a value. The last two are the open production list and not-current flags, each
            ' tested against True.
            Dim state = New State( _
                Not (.JobProductItemID.HasValue),
                (.JobProductItemID.HasValue),
                Helpers.GeneralHelpers.ExactMatch(.HasOpenProductionList, True),
                Helpers.GeneralHelpers.ExactMatch(.IsNotCurrent, True))
            Return state
        End With
    End Function

    Public Sub RefreshState()
        Try
            With _cfg.Fields

                Dim state = GetState()

                ' All four controls are reset before any rule is set, so a state rule that no
                ' longer holds does not stay in force.
                .MainSaveButton.ControlPermissions.ResetState()
                .MainDeleteButton.ControlPermissions.ResetState()
                .ItemQtyTextBox.ControlPermissions.ResetState()
                .ProductOptionIDComboBox.ControlPermissions.ResetState()

                ' An open production list or a not-current record disables both the quantity box
                ' and the option combo. Save and Delete are reset and reapplied here, but no state
                ' rule is set for them.
                If state.HasOpenProductionList Then
                    .ItemQtyTextBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                End If
                If state.IsNotCurrent Then
                    .ItemQtyTextBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                End If
                If state.HasOpenProductionList Then
                    .ProductOptionIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                End If
                If state.IsNotCurrent Then
                    .ProductOptionIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                End If

                .ItemQtyTextBox.ControlPermissions.ApplyPermissionType()
                .ProductOptionIDComboBox.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
                .MainDeleteButton.ControlPermissions.ApplyPermissionType()

            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try

    End Sub

    Public Sub MainSaveButton_Click(sender As System.Object, e As System.EventArgs)
        Dim controlIsValid As Boolean = True
        Dim isAllValidationValid As Boolean = True
        Dim isSaveSuccessful As Boolean = False

        With _cfg.Fields
            ' The Enabled check is repeated here, so a call from the Alt+S path or a direct click
            ' both stop while Save is not Enabled.
            If Not _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then Return
            ' If Main_PreSave fails, the handler returns before any save, state change or
            ' post-save check.
            If Not _cfg.DataBinder.Main_PreSave() Then Return

            ' isAllValidationValid is never changed from True, so the outcome depends only on
            ' Main_Save's result.
            controlIsValid = _cfg.DataBinder.Main_Save()
            If controlIsValid Then isSaveSuccessful = True

            If controlIsValid And isAllValidationValid Then
                ' After a good save there are three outcomes. Close-on-save sets the dialog result
                ' to OK. Otherwise, unless reset-on-save is set, the screen reloads the same
                ' record. Reset-on-save is handled further down.
                If _cfg.IsCloseOnSave Then
                    _cfg.DialogForm.DialogResult = DialogResult.OK
                Else
                    If Not _cfg.IsResetOnSave Then

                    _cfg.IsInitialised = False

                    ' The current JobProductItemID is copied into the spawn parameters before
                    ' Refresh, so the reload targets this record.
                    _cfg.SpawnParameters.JobProductItemID = .JobProductItemID

                    _cfg.Refresh()
                    End If
                End If

            End If

            If isSaveSuccessful Then
                ' The stock check runs after any DialogResult has been set, and its return value
                ' is ignored here.
                _cfg.BusinessLogic.Main_PostSave()
            End If

            'Refresh the data in the screen if the save was successful and we want to just clear
            If controlIsValid And isAllValidationValid AndAlso _cfg.IsResetOnSave Then
                ' IsInitialised is cleared before Refresh, both here and in the reload branch
                ' above.
                _cfg.IsInitialised = False
                _cfg.Refresh()
            End If
        End With

    End Sub

    Public Sub CancelButton_Click(sender As System.Object, e As System.EventArgs)
        With _cfg.Fields

            ' Cancel sets the result at once, with no check of the dirty flag and no prompt.
            _cfg.DialogForm.DialogResult = DialogResult.Cancel
        End With
    End Sub

    Public Sub DeleteButton_Click(sender As System.Object, e As System.EventArgs)
        With _cfg.Fields
            If MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?", False) = DialogResult.Yes Then
                Dim isDeleteOk As Boolean = False

                ' The dialog closes with OK only when the delete succeeds. On failure it stays
                ' open.
                isDeleteOk = _cfg.DataBinder.Delete()
                If isDeleteOk Then
                    _cfg.DialogForm.DialogResult = DialogResult.OK
                End If

            End If
        End With
    End Sub

    ''' <summary>
    ''' Runs the stock-required check after a save. On failure it shows the user message, logs the
    ''' result only when it is not a validation failure, and returns False.
    ''' </summary>
    Friend Function Main_PostSave() As Boolean
        With _cfg.Fields
            Dim procResult As DAL.Framework.ProcResult
            Dim isValid = True

            'validate for stock allocated to site
            procResult = RENNONOR.DataLayer.StockAllocation_StockRequired.Execute()
            If Not procResult.Success Then
                isValid = False
                If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
                MessageBoxHelper.ShowOK(procResult.UserErrorMessage)
            End If

            Return isValid
        End With
    End Function

End Class

End Namespace
