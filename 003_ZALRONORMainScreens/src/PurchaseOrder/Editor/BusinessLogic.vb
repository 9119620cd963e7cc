' Handles the purchase order editor's user actions: keyboard shortcuts, field changes, save and
' cancel. Each field-change handler marks the data binder dirty and recomputes button permissions,
' where Save is enabled only for a form that is both dirty and valid. Saving goes through the data
' binder's pre-save and save steps. It then closes, reloads or resets the screen according to the
' configuration flags, and recalculates totals in the database. All state is read from and written
' to the shared Configuration, and an exception in a handler flags the screen to abort and
' triggers the critical-error path.
Option Explicit On

Namespace PurchaseOrder.Editor
Public Class BusinessLogic
    
    ''' <summary>
    ''' Shared screen configuration, giving access to the fields, data binder, dialog form and abort
    ''' state used by the methods here.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Sub New(ByVal config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' Maps function keys and Alt shortcuts to navigation and to Save and Cancel. F12 and F11 only
    ''' highlight the buttons, while Alt+S and Alt+C run the click handlers directly, and only when
    ''' that button's current permission is Enabled, so a disabled Save cannot be triggered from the
    ''' keyboard.
    ''' </summary>
    Public Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)
        With _cfg
            
            ' Function 7/8 (and 11/12) for cycle through focus on save and cancel bars
            If e.KeyCode = Keys.F7 Then
                ' F7 moves focus backwards and F8 forwards through tab stops, wrapping at the
                ' ends.
                _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
            ElseIf e.KeyCode = Keys.F8 Then
                _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
            ElseIf e.KeyCode = Keys.F12 Then
                _cfg.Fields.MainSaveButton.Highlight()
            ElseIf e.Alt And e.KeyCode = Keys.S Then
                If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
                    ' Focus moves to the button, then the handler is called with Nothing
                    ' arguments; MainSaveButton_Click reads neither argument and checks the
                    ' permission again itself.
                    .Fields.MainSaveButton.Select() : .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                End If
            ElseIf e.KeyCode = Keys.F11 Then
                _cfg.Fields.MainCancelButton.Highlight()
            ElseIf e.Alt And e.KeyCode = Keys.C Then
                If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
                    .Fields.MainCancelButton.Select() : .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                End If
            End If
            
        End With
    End Sub

    ''' <summary>
    ''' A change of the scheduled delivery date marks the form dirty, then recomputes Save and
    ''' Cancel. For example, once a date is picked and the other four required values are already
    ''' set, Save becomes enabled.
    ''' </summary>
    Public Sub ScheduledDeliveryDateTimeDateTimePicker_ValueChanged(sender As Object, e As System.EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True  ' dirty cache

                Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.NotDefined)  ' refresh field permissions


            End With

        Catch ex As ZALRONOR.Common.Structures.ScreenDataException
            ' A ScreenDataException supplies its own error type and user message; any other
            ' exception is recorded as ScreenUnhandledError with its stack trace.
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As System.Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)     ' log exception details to db
        Finally
            ' IsAbortAndClose is tested in Finally, so the critical-error path also runs if an
            ' abort was already flagged before this handler.
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Same dirty-and-recompute step as the date handler, fired when the chosen supplier changes.
    ''' </summary>
    Public Sub SupplierIDComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True  ' dirty cache

                Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.NotDefined)  ' refresh field permissions


            End With

        Catch ex As ZALRONOR.Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As System.Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)     ' log exception details to db
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Same step for the auto-populate toggle; the toggle alone makes the form dirty, but Save
    ''' still needs all required values.
    ''' </summary>
    Public Sub IsAutoPopulateCheckBox_ToggleStateChanged(sender As Object, e As System.EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True  ' dirty cache

                Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.NotDefined)  ' refresh field permissions


            End With

        Catch ex As ZALRONOR.Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As System.Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)     ' log exception details to db
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Recomputes Save and Cancel from two inputs only, the binder's dirty flag and Main_IsValid,
    ''' and neither parameter changes the outcome. For example, a clean form gives Save disabled and
    ''' Cancel with its reset caption. An edited form missing the supplier gives Save disabled with
    ''' the caption "&amp;Cancel", and an edited, complete form gives Save enabled.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType, Optional gridName As String = Nothing)
        Dim isValid As Boolean = True

        ' ModelView validation
        With _cfg.Fields
            Dim isDirty = _cfg.DataBinder.IsDirty
            isValid = isValid And Me.Main_IsValid

            ' Save
            If isDirty AndAlso isValid Then
                .MainSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
            Else
                .MainSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
            End If

            ' Cancel
            If Not isDirty Then
                .MainCancelButton.ResetCaption()
            Else
                .MainCancelButton.Caption = "&Cancel"
            End If
            ' Cancel is enabled whatever the dirty or valid state.
            .MainCancelButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
        End With
    End Sub

    ''' <summary>
    ''' Returns False at the first missing required value: delivery excluding VAT, delivery
    ''' location, purchaser, scheduled delivery date and supplier. Only presence is checked, not
    ''' ranges or content.
    ''' </summary>
    Public Function Main_IsValid() As Boolean
        With _cfg.Fields
            If Not .DeliveryExcVAT.HasValue Then Return False
            If Not .DeliveryLocationID.HasValue Then Return False
            If Not .PurchaseByUID.HasValue Then Return False
            If Not .ScheduledDeliveryDateTimeDateTimePicker.Value.HasValue Then Return False
            If Not .SupplierIDComboBox.SelectedValue.HasValue Then Return False

            Return True
        End With

    End Function

    ' Set State: Add, Edit
    Protected Function GetState() As State
        With _cfg.Fields
            ' Exactly one flag is true: Add while the order has no ID, Edit once it has one.
            Return New State(Not .PurchaseOrderID.HasValue, .PurchaseOrderID.HasValue)
        End With
    End Function

    ''' <summary>
    ''' Resets the Save button's permission state and reapplies it to the control, with the same
    ''' abort handling as the event handlers.
    ''' </summary>
    Public Sub RefreshState()
        Try
            With _cfg.Fields
                Dim state = Me.GetState()

                ' Save
                .MainSaveButton.ControlPermissions.ResetState()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()


            End With
        Catch ex As ZALRONOR.Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As System.Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)     ' log exception details to db
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Saves only when Save is currently Enabled, which covers the Alt+S and Enter paths as well as
    ''' clicks, and a failed pre-save check stops before any save. With the default flags, a
    ''' successful save sets the dialog result to OK and then PostSave recalculates totals. With
    ''' reset on save, the reload runs after PostSave; with neither flag set, it runs before.
    ''' </summary>
    Public Sub MainSaveButton_Click(sender As Object, e As System.EventArgs)
        Dim validateForSave As Boolean = True
        Dim isSaveOK As Boolean = True
        Dim saveIsDirty As Boolean = False

        With _cfg.Fields
            ' Check Permission
            If .MainSaveButton.ControlPermissions.CurrentPermissionType <> RalnoRo.WinForms.Security.PermissionType.Enabled Then
                Exit Sub
            End If

            If Not _cfg.DataBinder.Main_PreSave() Then Exit Sub ' Return False if graph not valid

            isSaveOK = _cfg.DataBinder.Main_Save()

            If isSaveOK Then saveIsDirty = True

            If isSaveOK And validateForSave Then
                If _cfg.IsCloseOnSave Then
                    ' Setting DialogResult on a modal form closes it only once the handler
                    ' returns, so PostSave below still runs.
                    DirectCast(_cfg.DialogForm, System.Windows.Forms.Form).DialogResult = System.Windows.Forms.DialogResult.OK
                ElseIf Not _cfg.IsResetOnSave Then
                    ' Clearing IsInitialised forces Refresh to reload the controls rather than
                    ' keep the cached values.
                    _cfg.IsInitialised = False
                    _cfg.Refresh()
                End If
            End If

            If saveIsDirty Then
                _cfg.BusinessLogic.PostSave()
            End If

            If isSaveOK And validateForSave AndAlso _cfg.IsResetOnSave Then
                _cfg.IsInitialised = False
                _cfg.Refresh()
            End If

        End With

    End Sub

    ''' <summary>
    ''' Closes the dialog with Cancel without looking at the dirty flag; no confirmation is asked
    ''' here.
    ''' </summary>
    Public Sub CancelButton_Click(sender As Object, e As System.EventArgs)
        With _cfg.Fields
            DirectCast(_cfg.DialogForm, System.Windows.Forms.Form).DialogResult = System.Windows.Forms.DialogResult.Cancel
        End With
    End Sub

    ' Return True for successful post save
    Friend Function PostSave() As Boolean
        ' Recalculates line totals, then order totals, for the saved order ID, and the second step
        ' runs even if the first fails. Each failure shows its user message and is logged to the
        ' screen error log unless it is a validation result. The method returns False if either
        ' step failed.
        With _cfg.Fields
            Dim procResults As ZALRONOR.Common.DAL.Framework.ProcResult
            Dim isSuccessful As Boolean = True

            procResults = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_CalcTotals.Execute(.PurchaseOrderID)
            If Not procResults.Success Then
                isSuccessful = False
                If procResults.IsNotValidation Then
                    MainForm.LogScreenProcResultError(procResults)
                End If
                RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(procResults.UserErrorMessage)
            End If

            procResults = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_CalcTotals.Execute(.PurchaseOrderID)
            If Not procResults.Success Then
                isSuccessful = False
                If procResults.IsNotValidation Then
                    MainForm.LogScreenProcResultError(procResults)
                End If
                RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(procResults.UserErrorMessage)
            End If

            Return isSuccessful
        End With
    End Function
End Class
End Namespace
