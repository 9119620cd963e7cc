' Handles the scrap-stock editor's user actions: shortcut keys, text edits, button permissions,
' saving, and the stock corrections that follow a save. Each text change marks the DataBinder
' dirty and recomputes permissions, so save becomes Enabled only when there are changes and both
' required boxes hold values. Saving goes through the DataBinder's PreSave and Save, then PostSave
' runs two data-layer procedures. The Configuration's close and reset flags decide whether the
' dialog returns OK, reloads the saved record or resets. All state is reached through the shared
' Configuration.
Imports ZALRONOR.Common
Imports ZALRONOR.Common.DAL
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security

Namespace Stock_Scrap.Editor
Public Class BusinessLogic
#Region "Initialisation"
    ''' <summary>
    ''' Shared screen configuration, through which every member reaches the fields, the data binder
    ''' and the dialog.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Sub New(ByVal config As Configuration)
        _cfg = config
    End Sub
#End Region

#Region "Shortcut keys"
    ''' <summary>
    ''' F7 and F8 move focus backwards and forwards through tab stops, and F12 and F11 call
    ''' Highlight on the save and cancel buttons. Alt+S and Alt+C select the button and run its
    ''' click handler directly, but only when that button's current permission is Enabled.
    ''' </summary>
    Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        With _cfg
            If e.KeyCode = Keys.F7 Then
                ' F7 for "backwards" tab
                _cfg.SelectNextControl(DirectCast(_cfg.Screen.ActiveControl, Control), False)
            ElseIf e.KeyCode = Keys.F8 Then
                ' F8 for forwards tab
                _cfg.SelectNextControl(DirectCast(_cfg.Screen.ActiveControl, Control), True)
            ElseIf e.KeyCode = Keys.F12 Then
                ' F12 for save
                _cfg.Fields.MainSaveButton.Highlight()

            ElseIf e.Alt And e.KeyCode = Keys.S Then
                ' Alt+S (Save)
                If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                    ' Focus moves onto the button before the save handler runs, and
                    ' MainSaveButton_Click repeats the Enabled check itself.
                    .Fields.MainSaveButton.Select()
                    .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                End If

            ElseIf e.KeyCode = Keys.F11 Then
                ' F11 for cancel
                _cfg.Fields.MainCancelButton.Highlight()

            ElseIf e.Alt And e.KeyCode = Keys.C Then
                ' Alt+C (Cancel)
                If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                    .Fields.MainCancelButton.Select()
                    .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                End If

            End If
        End With
    End Sub
#End Region

#Region "Control value changed"
    ''' <summary>
    ''' Any edit, even one that restores the original text, marks the screen dirty, and permissions
    ''' are then recomputed so save can become Enabled.
    ''' </summary>
    Public Sub NotesTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.ControlClick)
            End With
        Catch exData As Structures.ScreenDataException
            ' Data-layer exceptions carry their own error type and user message, while anything
            ' else is recorded as an unhandled screen error with its stack trace.
            _cfg.SetAbortAndClose(CInt(exData.ErrorType), exData.Message, exData.ParameterText, exData.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
        Finally
            ' The flag is read after either outcome, so the critical-error close runs whenever the
            ' screen is marked to abort.
            If (_cfg.IsAbortAndClose) Then
                MainForm.ScreenCriticalError(_cfg, Nothing)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Same pattern as the notes box: a quantity edit sets dirty and recomputes permissions.
    ''' </summary>
    Public Sub StockQtyTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.ControlClick)
            End With
        Catch exData As Structures.ScreenDataException
            _cfg.SetAbortAndClose(CInt(exData.ErrorType), exData.Message, exData.ParameterText, exData.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
        Finally
            If (_cfg.IsAbortAndClose) Then
                MainForm.ScreenCriticalError(_cfg, Nothing)
            End If
        End Try

    End Sub

#End Region

#Region "UI Permissions and state"
    ''' <summary>
    ''' Holds the dirty flag as recorded the last time a refresh saw it change. It starts False,
    ''' which matches a clean screen.
    ''' </summary>
    Private _isDirtyChange As Boolean

    ''' <summary>
    ''' Save is Enabled only when the binder is dirty and Main_IsValid passes, and otherwise drops
    ''' to Shortcut. For example, typing notes while the quantity box is still Nothing leaves save
    ''' at Shortcut. Cancel stays Enabled throughout.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)
        Dim execute As Boolean = True

        With _cfg.Fields
            ' main save
            Dim isMainDirty As Boolean = _cfg.DataBinder.IsDirty
            Dim mainValid As Boolean = (execute And Main_IsValid())
            Dim permission As PermissionType
            Dim permission2 As PermissionType
            If isMainDirty <> _isDirtyChange Then
                _isDirtyChange = isMainDirty
                If isMainDirty Then
                    permission = PermissionType.Disabled
                    permission2 = PermissionType.Shortcut
                Else
                    permission = PermissionType.Enabled
                    permission2 = PermissionType.Enabled
                End If
            End If
            If isMainDirty AndAlso mainValid Then
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Shortcut
            End If

            ' With no pending changes the cancel button goes back to its default caption; while
            ' there are unsaved changes it reads &Cancel.
            If Not isMainDirty Then
                .MainCancelButton.ResetCaption()
            Else
                .MainCancelButton.Caption = "&Cancel"
            End If

            .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled

        End With
    End Sub

    ''' <summary>
    ''' Both the notes box and the quantity box must hold a non-Nothing value; no other content
    ''' check is made here.
    ''' </summary>
    Public Function Main_IsValid() As Boolean
        With _cfg.Fields
            If .NotesTextBox.Value Is Nothing Then Return False
            If .StockQtyTextBox.Value Is Nothing Then Return False
            Return True
        End With
    End Function


    ''' <summary>
    ''' Exactly one flag is True: Add when no CurrentStockID is set, and Edit when one is.
    ''' </summary>
    Protected Function GetState() As State
        With _cfg.Fields
            Return New State(Not .CurrentStockID.HasValue, .CurrentStockID.HasValue)
        End With
    End Function

    ''' <summary>
    ''' ResetState runs before ApplyPermissionType, so the permission pushed to the save button
    ''' starts from its reset state.
    ''' </summary>
    Public Sub RefreshState()
        Try
            With _cfg.Fields
                Dim currentState As State = GetState()

                .MainSaveButton.ControlPermissions.ResetState()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()

            End With
        Catch exData As Structures.ScreenDataException
            _cfg.SetAbortAndClose(CInt(exData.ErrorType), exData.Message, exData.ParameterText, exData.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
        Finally
            If (_cfg.IsAbortAndClose) Then
                MainForm.ScreenCriticalError(_cfg, Nothing)
            End If
        End Try
    End Sub

#End Region

#Region "This screen T-codes "


    ''' <summary>
    ''' Steps run in this order: refuse unless save is Enabled, stop if PreSave fails, save, set the
    ''' OK result when IsCloseOnSave, run PostSave, and then reload or reset. With the defaults
    ''' (IsCloseOnSave True, IsResetOnSave False), only the OK result and PostSave follow a
    ''' successful save.
    ''' </summary>
    Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim saveSuccess As Boolean = True
        Dim doCloseOnSave As Boolean = True
        Dim isPostSave As Boolean = False
        With _cfg.Fields
            If Not (.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled) Then Exit Sub
            ' A False PreSave ends the handler before Main_Save is called.
            If Not _cfg.DataBinder.Main_PreSave() Then Exit Sub

            saveSuccess = _cfg.DataBinder.Main_Save()
            If saveSuccess Then isPostSave = True

            If saveSuccess And doCloseOnSave Then
                If _cfg.IsCloseOnSave Then
                    _cfg.DialogForm.DialogResult = DialogResult.OK
                End If
            End If

            '------------------------------------------------------------------------------------------
            ' perform post save validations and operations
            '------------------------------------------------------------------------------------------
            If isPostSave Then _cfg.BusinessLogic.PostSave()

            ' When neither close nor reset is set, clearing IsInitialised makes Refresh rebind
            ' every control. Copying CurrentStockID into SpawnParameters points that reload at the
            ' record just saved.
            If saveSuccess And doCloseOnSave AndAlso Not _cfg.IsCloseOnSave AndAlso Not _cfg.IsResetOnSave Then
                _cfg.IsInitialised = False
                _cfg.SpawnParameters.CurrentStockID = .CurrentStockID
                _cfg.Refresh()
            End If

            ' Reset mode also reloads but keeps the existing SpawnParameters. It applies even when
            ' IsCloseOnSave has already set the OK result.
            If saveSuccess And doCloseOnSave AndAlso _cfg.IsResetOnSave Then
                _cfg.IsInitialised = False
                _cfg.Refresh()
            End If
        End With
    End Sub

    ''' <summary>
    ''' Only sets the Cancel dialog result; nothing is saved here.
    ''' </summary>
    Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        With _cfg.Fields
            _cfg.DialogForm.DialogResult = DialogResult.Cancel
        End With
    End Sub
#End Region

#Region "Helpers"
    ''' <summary>
    ''' Refreshes the current stock locations and allocations on +/- Quantity update
    ''' </summary>
    Friend Function PostSave() As Boolean
        ' The two procedures run independently, so a failure in the first still lets the
        ' allocation correction run. Each failure shows its user message and is logged only when
        ' it is not a validation result.
        With _cfg.Fields
            Dim result As ProcResult
            Dim isSuccess As Boolean = True

            '-------------------------------------------------------------
            'CALL MovementPopulateCurrentStock
            '-------------------------------------------------------------
            result = RENNONOR.DataLayer.Movement_PopulateCurrentStock.Execute(.LocationID, .ProductID, Nothing, .StockLocationID)
            If (Not result.Success) Then
                isSuccess = False
                If result.IsNotValidation Then
                    MainForm.LogScreenProcResultError(result)
                End If
                MessageBoxHelper.ShowOK(result.UserErrorMessage, False)
            End If
            '-------------------------------------------------------------
            'CALL StockAllocationCorrection
            '-------------------------------------------------------------
            result = RENNONOR.DataLayer.StockAllocation_Correction.Execute(.CurrentStockID)
            If (Not result.Success) Then
                isSuccess = False
                If result.IsNotValidation Then
                    MainForm.LogScreenProcResultError(result)
                End If
                MessageBoxHelper.ShowOK(result.UserErrorMessage, False)
            End If

            ' True only if both procedures succeeded.
            Return isSuccess
        End With
    End Function

#End Region

End Class
End Namespace
