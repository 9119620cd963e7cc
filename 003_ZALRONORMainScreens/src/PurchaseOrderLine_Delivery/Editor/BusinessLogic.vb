' Drives the purchase-order-line delivery editor: it reacts to keys and to edits of the quantity,
' stock location and notes fields, decides when Save is allowed, and runs the save and the
' follow-up recalculations. The state it works on lives in the shared Configuration held in _cfg,
' whose Fields, DataBinder and DialogForm the methods read or write. Each edit marks the
' DataBinder dirty and calls Main_RefreshControlPermissions, which enables Save only while
' Main_IsValid finds all four quantities filled. Saving runs Main_PreSave, then Main_Save, then
' either closes the dialog or refreshes the screen, and then PostSave calls four data-layer
' procedures for the order. Errors in the event handlers become an abort-and-close request that
' ends in MainForm.ScreenCriticalError.
Imports RalnoRo.WinForms.Constants
Imports Security = RalnoRo.WinForms.Security
Namespace PurchaseOrderLine_Delivery.Editor

  Public Class BusinessLogic

    ''' <summary>
    ''' Shared screen configuration; methods reach the fields, data binder, dialog form and screen
    ''' flags through it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    Public Sub New(config As Configuration)
      _cfg = config
    End Sub

    ''' <summary>
    ''' Handles screen-wide shortcut keys. Select Case True takes the first case whose condition is
    ''' true, so each key press triggers at most one action. F7 and F8 move focus backward and
    ''' forward. F12 and F11 only highlight Save and Cancel, while Alt+S and Alt+C actually run
    ''' them, and only when the button's current permission is Enabled.
    ''' </summary>
    Public Sub KeyDown(e As KeyEventArgs)
      With _cfg
        Select Case True
          ' Field navigation
          Case e.KeyCode = Keys.F7 : .SelectNextControl(.Screen.ActiveControl, False)
          Case e.KeyCode = Keys.F8 : .SelectNextControl(.Screen.ActiveControl, True)

          Case e.KeyCode = Keys.F12 : .Fields.MainSaveButton.Highlight()
          ' In VB, = binds tighter than And, so this reads as Alt held And the key being S.
          Case (e.Alt And e.KeyCode = Keys.S)
            If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled Then
              .Fields.MainSaveButton.Select()
              ' Called through _cfg.BusinessLogic with no sender or args; MainSaveButton_Click
              ' repeats the Enabled check itself.
              .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
            End If

          Case e.KeyCode = Keys.F11 : .Fields.MainCancelButton.Highlight()
          Case (e.Alt And e.KeyCode = Keys.C)
            If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled Then
              .Fields.MainCancelButton.Select()
              .BusinessLogic.CancelButton_Click(Nothing, Nothing)
            End If

        End Select
      End With
    End Sub


    ''' <summary>
    ''' Each edit handler follows the same pattern: mark the data dirty so the change counts as
    ''' unsaved, then recompute the Save and Cancel state, since the edit may have filled or cleared
    ''' a required quantity.
    ''' </summary>
    Public Sub DeliveryQtyTextBox_TextChanged(sender As Object, e As System.EventArgs)
      Try
        With _cfg.Fields
          _cfg.DataBinder.IsDirty = True
          Me.Main_RefreshControlPermissions(UserInteractionType.Initialisation)
        End With
      Catch rex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(rex.ErrorType, rex.Message, rex.ParameterText, rex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
      Finally
        ' Checked in Finally so that an abort flag set by either Catch leads straight to the
        ' critical-error handling.
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub



    ''' <summary>
    ''' Stock location and notes are not checked by Main_IsValid, yet these handlers still re-run
    ''' the permission refresh like the quantity boxes do.
    ''' </summary>
    Public Sub DeliveryStockLocationIDComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)
      Try
        With _cfg.Fields
          _cfg.DataBinder.IsDirty = True
          Me.Main_RefreshControlPermissions(UserInteractionType.Initialisation)
        End With
      Catch rex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(rex.ErrorType, rex.Message, rex.ParameterText, rex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub


    Public Sub NotesTextBox_TextChanged(sender As Object, e As System.EventArgs)
      Try
        With _cfg.Fields
          _cfg.DataBinder.IsDirty = True
          Me.Main_RefreshControlPermissions(UserInteractionType.Initialisation)
        End With
      Catch rex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(rex.ErrorType, rex.Message, rex.ParameterText, rex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    Public Sub FaultyQtyTextBox_TextChanged(sender As Object, e As System.EventArgs)
      Try
        With _cfg.Fields
          _cfg.DataBinder.IsDirty = True
          Me.Main_RefreshControlPermissions(UserInteractionType.Initialisation)
        End With
      Catch rex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(rex.ErrorType, rex.Message, rex.ParameterText, rex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    Public Sub NonDeliveryQtyTextBox_TextChanged(sender As Object, e As System.EventArgs)
      Try
        With _cfg.Fields
          _cfg.DataBinder.IsDirty = True
          Me.Main_RefreshControlPermissions(UserInteractionType.Initialisation)
        End With
      Catch rex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(rex.ErrorType, rex.Message, rex.ParameterText, rex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    Public Sub RejectQtyTextBox_TextChanged(sender As Object, e As System.EventArgs)
      Try
        With _cfg.Fields
          _cfg.DataBinder.IsDirty = True
          Me.Main_RefreshControlPermissions(UserInteractionType.Initialisation)
        End With
      Catch rex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(rex.ErrorType, rex.Message, rex.ParameterText, rex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    ''' <summary>
    ''' Last permission state applied; it starts False, so the first refresh always takes the change
    ''' branch in Main_RefreshControlPermissions.
    ''' </summary>
    Private _permissionState As Boolean

    ''' <summary>
    ''' Recomputes the modal permission of Save and Cancel. Save is Enabled only when
    ''' permissionState and canSave are both True, and canSave depends on Main_IsValid. For example,
    ''' clearing FaultyQtyTextBox makes Main_IsValid False, so Save becomes DisabledNoWhitewash.
    ''' Cancel is left Enabled in every case, so the dialog can still be left.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)
      Dim isPermissionToThisFunction As Boolean = True
      ' Refresh the control state.


      ' Set the fields in the required state.
      Dim enabledPermission As Security.PermissionType
      Dim disabledPermission As Security.PermissionType

      With _cfg.Fields
        Dim permissionState As Boolean = True
        Dim canSave As Boolean = isPermissionToThisFunction And Main_IsValid()

        If Not (permissionState = _permissionState) Then
          _permissionState = permissionState
          If permissionState Then
            enabledPermission = Security.PermissionType.Disabled
            disabledPermission = Security.PermissionType.Visible
          Else
            enabledPermission = Security.PermissionType.Enabled
            disabledPermission = Security.PermissionType.Enabled
          End If
        End If

        If permissionState AndAlso canSave Then
          .MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
        Else
          .MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.DisabledNoWhitewash
        End If

        If Not permissionState Then
          .MainCancelButton.ResetCaption()
        Else
          ' The ampersand marks C as the caption's access key, matching the Alt+C shortcut in
          ' KeyDown.
          .MainCancelButton.Caption = "&Cancel"
        End If
        .MainCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
      End With
    End Sub

    ''' <summary>
    ''' Requires a value in each of the four quantity boxes and returns False at the first empty
    ''' one. Only Nothing fails the check, so the values themselves are not range-checked here.
    ''' </summary>
    Public Function Main_IsValid() As Boolean
      With _cfg.Fields
        If (.DeliveryQtyTextBox.Value Is Nothing) Then
          Return False
        End If

        If (.FaultyQtyTextBox.Value Is Nothing) Then
          Return False
        End If

        If (.NonDeliveryQtyTextBox.Value Is Nothing) Then
          Return False
        End If

        If (.RejectQtyTextBox.Value Is Nothing) Then
          Return False
        End If


        Return True
      End With

    End Function

    ''' <summary>
    ''' Builds a State from PurchaseOrderLineID: the first argument is True when no ID is set and
    ''' the second when one is, so the two are always opposite.
    ''' </summary>
    Protected Function GetState() As State
      With _cfg.Fields
        Return New State(Not .PurchaseOrderLineID.HasValue, .PurchaseOrderLineID.HasValue)
      End With
    End Function

    ''' <summary>
    ''' Clears and reapplies the Save button's permission state, with the same error handling as the
    ''' edit handlers.
    ''' </summary>
    Public Sub RefreshState()
      Try
        With _cfg.Fields
          Dim state = GetState()
          .MainSaveButton.ControlPermissions.ResetState()
          .MainSaveButton.ControlPermissions.ApplyPermissionType()
        End With
      Catch rex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(rex.ErrorType, rex.Message, rex.ParameterText, rex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    ''' <summary>
    ''' Runs the save sequence. It exits quietly if Save is not Enabled or Main_PreSave returns
    ''' False. After a successful Main_Save there are three outcomes: IsCloseOnSave closes the
    ''' dialog with OK; otherwise, without IsResetOnSave, the screen reloads the same line; with
    ''' IsResetOnSave, the screen is refreshed after PostSave.
    ''' </summary>
    Public Sub MainSaveButton_Click(sender As Object, e As System.EventArgs)

      Dim result As Boolean = True
      Dim screenClosing As Boolean = True
      Dim screenSaved As Boolean = False

      With _cfg.Fields

        ' Check the controls state.
        If Not .MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled Then Exit Sub
        If Not _cfg.DataBinder.Main_PreSave() Then Exit Sub

        result = _cfg.DataBinder.Main_Save()

        If result Then screenSaved = True

        If result And screenClosing Then
          If _cfg.IsCloseOnSave Then
            ' Setting DialogResult on the modal form closes it and reports OK to the caller.
            _cfg.DialogForm.DialogResult = DialogResult.OK
          ElseIf Not _cfg.IsResetOnSave Then
            _cfg.IsInitialised = False
            ' Passing the saved line's ID into SpawnParameters before Refresh makes the
            ' reinitialised screen reopen that same line.
            _cfg.SpawnParameters.PurchaseOrderLineID = .PurchaseOrderLineID
            _cfg.Refresh()
          End If
        End If

        If screenSaved Then
          ' PostSave runs only after a successful save, after the close or reload step above and
          ' before the reset refresh.
          _cfg.BusinessLogic.PostSave()
        End If

        ' With IsResetOnSave the refresh comes last, after PostSave has read PurchaseOrderID and
        ' ProductID from the fields.
        If result And screenClosing AndAlso _cfg.IsResetOnSave Then
          _cfg.IsInitialised = False
          _cfg.Refresh()
        End If
      End With
    End Sub

    ''' <summary>
    ''' Closes the dialog with Cancel without checking IsDirty or asking the user.
    ''' </summary>
    Public Sub CancelButton_Click(sender As Object, e As System.EventArgs)
      With _cfg.Fields
        _cfg.DialogForm.DialogResult = DialogResult.Cancel
      End With
    End Sub

    ''' <summary>
    ''' Calls four data-layer procedures in a fixed order: line totals, order totals, current stock,
    ''' then stock allocation. A failure does not stop the later calls. Each failure shows its
    ''' UserErrorMessage in an OK box, and non-validation failures are also logged. The function
    ''' returns False if any call failed.
    ''' </summary>
    Friend Function PostSave() As Boolean
      Dim r As Common.DAL.Framework.ProcResult
      Dim success As Boolean = True


      With _cfg.Fields


        r = Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_CalcTotals.Execute(.PurchaseOrderID)
        If Not r.Success Then
          success = False
          If r.IsNotValidation Then MainForm.LogScreenProcResultError(r)
          RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(r.UserErrorMessage)
        End If

        r = Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_CalcTotals.Execute(.PurchaseOrderID)
        If Not r.Success Then
          success = False
          If r.IsNotValidation Then MainForm.LogScreenProcResultError(r)
          RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(r.UserErrorMessage)
        End If

        ' Only ProductID and PurchaseOrderID are supplied here; the first argument is passed as
        ' Nothing.
        r = Common.Helpers.RENNONOR.DataLayer.Movement_PopulateCurrentStock.Execute(Nothing, .ProductID, .PurchaseOrderID)
        If Not r.Success Then
          success = False
          If r.IsNotValidation Then MainForm.LogScreenProcResultError(r)
          RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(r.UserErrorMessage)
        End If

        r = Common.Helpers.RENNONOR.DataLayer.StockAllocation_StockDelivery.Execute(.PurchaseOrderID)
        If Not r.Success Then
          success = False
          If r.IsNotValidation Then MainForm.LogScreenProcResultError(r)
          RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(r.UserErrorMessage)
        End If

        Return success

      End With
    End Function

  End Class

End Namespace
