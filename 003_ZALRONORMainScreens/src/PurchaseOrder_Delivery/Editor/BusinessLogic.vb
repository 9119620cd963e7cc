' Runs the purchase order delivery confirmation dialog: keyboard shortcuts, the save and cancel
' buttons, permission refreshes and the recalculations that follow a save. A save passes the
' button permission check, then DataBinder.Main_PreSave, then the Yes/No confirmation in this
' class, then DataBinder.Main_Save. After a successful save it sets the dialog result or reloads
' the screen, and then runs Main_PostSave. All state is reached through the shared Configuration,
' which owns the Fields, the DataBinder and this instance, so _cfg.BusinessLogic points back here.
Imports ZALRONOR.Common
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Constants
Imports ZALRONOR.Common.Structures
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings

Namespace PurchaseOrder_Delivery.Editor

	''' <summary>
	''' Holds core Business Logic.
	''' </summary>
	Public Class BusinessLogic

		#Region "Declarations"

		''' <summary>
		''' The Configuration that created this instance; every field, button and sibling object is
		''' reached through it.
		''' </summary>
		Private ReadOnly _cfg As Configuration

		#End Region

		#Region "Constructor"

		Public Sub New(ByVal config As Configuration)
			_cfg = config
		End Sub

		#End Region

		''' <summary>
		''' Handles keys forwarded by Configuration.KeyDown. F7 and F8 move focus backward and
		''' forward through tab stops, wrapping at the ends. F12 and F11 only highlight the save and
		''' cancel buttons. Alt+S and Alt+C act as clicks, but only while that button's current
		''' permission is Enabled.
		''' </summary>
		Public Sub KeyDown(ByVal e As KeyEventArgs)

			With _cfg

				If e.KeyCode = Keys.F7 Then
					.SelectNextControl(.Screen.ActiveControl, False)
					Exit Sub

				ElseIf e.KeyCode = Keys.F8 Then
					.SelectNextControl(.Screen.ActiveControl, True)
					Exit Sub

				ElseIf e.KeyCode = Keys.F12 Then           'Save button key
					.Fields.MainSaveButton.Highlight()
				ElseIf e.Alt = True And e.KeyCode = Keys.S Then
					If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled Then
						' Focus moves to the button before the handler runs, so the control that
						' had focus loses it first, as it would on a mouse click.
						_cfg.Fields.MainSaveButton.Select()
						_cfg.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
					End If

				ElseIf e.KeyCode = Keys.F11 Then              'Cancel button key
					.Fields.MainCancelButton.Highlight()

				ElseIf e.Alt = True And e.KeyCode = Keys.C Then
					If _cfg.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled Then
						_cfg.Fields.MainCancelButton.Select()
						_cfg.BusinessLogic.CancelButton_Click(Nothing, Nothing)
					End If
				End If

			End With

		End Sub

		''' <summary>
		''' Set the control Permissions based on User Interaction.
		''' </summary>
		Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)

			With _cfg.Fields

				' Static keeps its value between calls on this instance. IsEnabled always starts
				' True and wasEnabled starts False, so the block below runs only on the first
				' call.
				Static wasEnabled As Boolean
				Dim IsEnabled As Boolean = True
				Dim savePermission As Security.PermissionType
				Dim cancelPermission As Security.PermissionType
				Dim IsResetEnabled As Boolean = True

				If IsEnabled <> wasEnabled Then
					wasEnabled = IsEnabled
					If IsEnabled Then
						savePermission = Security.PermissionType.Disabled
						cancelPermission = Security.PermissionType.Hidden
					Else
						savePermission = Security.PermissionType.Enabled
						cancelPermission = Security.PermissionType.Enabled
					End If
				End If


				' With both flags True the save button's modal permission becomes Enabled.
				If IsEnabled AndAlso IsResetEnabled Then
					.MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
				Else
					.MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Hidden
				End If

				If Not IsEnabled Then
					.MainCancelButton.ResetCaption()
				Else
					' The ampersand makes C the access key, so the caption shows Cancel with the C
					' underlined.
					.MainCancelButton.Caption = "&Cancel"
				End If
				.MainCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled

			End With
		End Sub

		''' <summary>
		''' Add is true when no PurchaseOrderID is set and Edit when one is, so exactly one of the
		''' two flags holds.
		''' </summary>
		Protected Function GetState() As State
			With _cfg.Fields
				Return New State(Not .PurchaseOrderID.HasValue, .PurchaseOrderID.HasValue)
			End With
		End Function

		Public Sub RefreshState()
			Try
				With _cfg.Fields
					Dim d As State = GetState()

					' The save button's permissions are reset and then applied again, so changes
					' made by Main_RefreshControlPermissions reach the control.
					.MainSaveButton.ControlPermissions.ResetState()
					.MainSaveButton.ControlPermissions.ApplyPermissionType()
				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch exception As Exception
				_cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, exception.Message, exception.StackTrace)
			Finally
				If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		Public Sub MainSaveButton_Click(ByVal sender As System.Object, ByVal e As EventArgs)
			Dim isSuccess As Boolean = True
			Dim isOptimistic As Boolean = False
			Dim isSave As Boolean = True

			With _cfg.Fields
				' This guard stops keyboard or direct calls when the save button is Disabled or
				' Hidden.
				If .MainSaveButton.ControlPermissions.CurrentPermissionType <> Security.PermissionType.Enabled Then Exit Sub

				If Not _cfg.DataBinder.Main_PreSave Then Exit Sub
				If Not _cfg.BusinessLogic.Main_PreSave Then Exit Sub

				isSuccess = _cfg.DataBinder.Main_Save

				If isSuccess Then
					isOptimistic = True
				End If

				' IsCloseOnSave defaults to True, and setting OK on the modal dialog closes it.
				' Otherwise, unless reset-on-save is set, IsInitialised = False makes Refresh
				' clear the fields and reload the order whose ID the save returned.
				If isSuccess And isSave Then
					If _cfg.IsCloseOnSave Then
						_cfg.DialogForm.DialogResult = DialogResult.OK
					ElseIf Not _cfg.IsResetOnSave Then
						_cfg.IsInitialised = False
						_cfg.SpawnParameters.PurchaseOrderID = .PurchaseOrderID
						_cfg.Refresh()
					End If
				End If

				' The recalculations run after the dialog result is set. Their Boolean result is
				' not checked here.
				If isOptimistic Then _cfg.BusinessLogic.Main_PostSave()

				' Reset path: with IsInitialised False, RefreshControls clears the fields and
				' reads the ID from the spawn parameters again.
				If isSuccess And isSave AndAlso _cfg.IsResetOnSave Then
					_cfg.IsInitialised = False
					_cfg.Refresh()
				End If
			End With

		End Sub

		Public Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As EventArgs)
			With _cfg.Fields
				' Setting Cancel closes the modal dialog, and nothing is written.
				_cfg.DialogForm.DialogResult = DialogResult.Cancel
			End With
		End Sub

		''' <summary>
		''' Runs four data-layer procedures in a fixed order for the saved order: line totals, order
		''' totals, current stock population, then stock allocation for the delivery. A failing step
		''' does not stop the later ones. Each failure logs any non-validation error, shows its user
		''' message and makes the result False.
		''' </summary>
		Friend Function Main_PostSave() As Boolean
			With _cfg.Fields

				Dim isSuccess As Boolean = True
				Dim result As ProcResult = RENNONOR.DataLayer.PurchaseOrderLine_CalcTotals.Execute(.PurchaseOrderID)
				If Not result.Success Then
					isSuccess = False
					If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
					MessageBoxHelper.ShowOK(result.UserErrorMessage)
				End If

				result = RENNONOR.DataLayer.PurchaseOrder_CalcTotals.Execute(.PurchaseOrderID)
				If Not result.Success Then
					isSuccess = False
					If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
					MessageBoxHelper.ShowOK(result.UserErrorMessage)
				End If

				result = RENNONOR.DataLayer.Movement_PopulateCurrentStock.Execute(Nothing, Nothing, .PurchaseOrderID, Nothing)
				If Not result.Success Then
					isSuccess = False
					If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
					MessageBoxHelper.ShowOK(result.UserErrorMessage)
				End If

				result = RENNONOR.DataLayer.StockAllocation_StockDelivery.Execute(.PurchaseOrderID)
				If Not result.Success Then
					isSuccess = False
					If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
					MessageBoxHelper.ShowOK(result.UserErrorMessage)
				End If

				Return isSuccess
			End With
		End Function

		''' <summary>
		''' A No answer stops the save before anything is written. The message is never empty, so
		''' the prompt always appears.
		''' </summary>
		Friend Function Main_PreSave() As Boolean
			With _cfg.Fields
				Dim confirmMessage As String = "Are you sure you want to mark this Purchase Order as delivered?"
				If Not String.IsNullOrEmpty(confirmMessage) Then
					If MessageBoxHelper.ShowYesNo(confirmMessage) = DialogResult.No Then Return False
				End If

				Return True
			End With
		End Function

	End Class
End Namespace
