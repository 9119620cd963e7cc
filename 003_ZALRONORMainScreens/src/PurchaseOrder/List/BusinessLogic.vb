' Handles user actions on the purchase order list screen and keeps all screen state in the
' Configuration object it is given. Each filter edit does three things: it re-runs the data
' binder's filter validation to enable or disable the filter button, it clears the cached grid
' data, and once the screen is initialised it hides the results until the filter button is
' pressed. The filter button then calls Configuration.Refresh. The add button and grid rows both
' lead to the purchase order details screen; the add button does so only after the editor dialog
' returns an order ID. Keyboard shortcuts call the same filter and clear handlers as the buttons.
Imports ZALRONOR.Common
Imports ZALRONOR.Common.ScreenCoding
Imports ZALRONOR.Common.Security.Enums
Imports ZALRONOR.Common.Structures
Imports ZALRONOR.Main.Base
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports System.Windows.Forms

Namespace PurchaseOrder.List
	''' <summary>
	''' Every handler works only through _cfg. It must be built with the Configuration that owns the
	''' fields, data binder, grid and error state it acts on.
	''' </summary>
	Public Class BusinessLogic
		#Region "Declarations"

		''' <summary>
		''' Set once in the constructor. Gives access to the fields, data binder, refresh, spawn
		''' parameters and abort-and-close state.
		''' </summary>
		Private ReadOnly _cfg As Configuration

		#End Region

		#Region "Constructor"

		Public Sub New(config As Configuration)
			_cfg = config
		End Sub

		#End Region

		#Region "Page Tab Logic"

		#Region "TabChanged"

		''' <summary>
		''' Any tab change reloads the whole screen, whichever tab became active.
		''' </summary>
		Friend Sub TabChanged(sender As Object, e As EventArgs)

			_cfg.Refresh()

		End Sub

		#End Region

		#End Region

		#Region "Toolbar Button Logic"

		#Region "AddPurchaseOrderButton Click"

		''' <summary>
		''' Opens the editor as a dialog with the depot as delivery location and the current user as
		''' purchaser.
		''' </summary>
		Public Sub ADDPURCHASEORDERBUTTON_Click(sender As Object, e As EventArgs)

			With _cfg.Fields

				' Open the editor
				Dim screenResult As ScreenResult = App.MainForm.OpenDialog(
					GetType(Editor.Configuration),
					New Editor.SpawnParameters With {.DeliveryLocationID = ZALRONOR.Common.DAL.Constants.Enums.Location.ZALRONORDepot,
					                                 .PurchaseByUID = WFSV.CurrentUser.UserID,
					                                 .PurchaseByUserDisplayName = WFSV.CurrentUser.UserName})

				' The dialog's fields are read as Editor.Fields. The details screen opens only if
				' the dialog was not cancelled and the editor produced an order ID, so a cancelled
				' or unsaved order opens nothing.
				With CType(screenResult.Fields, Editor.Fields)

					' Check the ScreenResult to see if the user has clicked OK or Cancel
					If screenResult.Result <> DialogResult.Cancel AndAlso .PurchaseOrderID.HasValue Then

						MainForm.OpenScreen(GetType(Main.Screens.PurchaseOrder.Details.Configuration),
						                    New Main.Screens.PurchaseOrder.Details.SpawnParameters With
						                    {.PurchaseOrderID = CType(screenResult.Fields, Editor.Fields).PurchaseOrderID},
						                    False)

					End If

				End With

			End With

		End Sub

		#End Region

		#End Region

		#Region "Screen Control logic"

		#Region "Keydown Events"

		''' <summary>
		''' Keyboard shortcuts for the list screen. Keys not matched below fall through with no
		''' effect.
		''' </summary>
		Public Sub KeyDown(e As KeyEventArgs)

			With _cfg

				' F11 and Alt+C return at once here. In "e.Alt And e.KeyCode = Keys.C" the
				' comparison binds tighter than And, so it means Alt held and C pressed.
				If e.KeyCode = Keys.F11 Then

					Exit Sub

				ElseIf e.Alt And e.KeyCode = Keys.C Then

					Exit Sub

				ElseIf e.KeyCode = Keys.F4 Then

					' F4 highlights whichever filter panel button applies. A width of 0 on the
					' expanded filter column means the panel is collapsed, so the expand button is
					' highlighted; otherwise the collapse button is.
					If App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then

						_cfg.Fields.FilterPanelExpandButton.Highlight()

					Else

						_cfg.Fields.FilterPanelCollapseButton.Highlight()

					End If

				ElseIf e.Alt And e.KeyCode = Keys.F Then

					' Alt+F runs the filter only when the filter button is currently enabled,
					' matching what a mouse click could do. Focus moves to the button before the
					' handler runs.
					If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then

						.Fields.FilterPanelFilterButton.Select()

						.BusinessLogic.FilterButton_Click(Nothing, Nothing)

					End If
				ElseIf e.Alt And e.KeyCode = Keys.L Then

					' Alt+L clears the filters without the permission check that Alt+F makes.
					.Fields.FilterPanelClearButton.Select()

					.BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)

				End If

			End With

		End Sub

		#End Region

		#End Region

		#Region "Grid Handling & Events"

		#Region "GridTabPageRefresh"

		''' <summary>
		''' Initialises the grid on first use. It then reloads the grid unless all three hold: the
		''' screen is initialised, the grid is not dirty, and Grid_DATA is valid. For example, an
		''' initialised screen with a clean grid but invalid Grid_DATA still reloads.
		''' </summary>
		Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)

			If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()

			If Not (_cfg.IsInitialised AndAlso Not _cfg.Fields.Grid.IsDirty) OrElse Not Grid_DATA.IsValid Then

				_cfg.DataBinder.Refresh_Grid()

			End If

		End Sub

		#End Region

		#Region "Grid Button Click"

		''' <summary>
		''' Only the edit button name is handled; any other name does nothing.
		''' </summary>
		Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)

			With _cfg.Fields

				Select Case buttonName

					Case "GRID_EDITPURCHASEORDERBUTTON"

						' A row with no PurchaseOrderID value opens nothing. Otherwise the cell is
						' cast to a nullable integer for the details screen.
						If row.Value(Fields.Grid_Columns.PurchaseOrderID) IsNot Nothing Then

							App.MainForm.OpenScreen(
								GetType(Main.Screens.PurchaseOrder.Details.Configuration),
								New Main.Screens.PurchaseOrder.Details.SpawnParameters With
								{.PurchaseOrderID = CType(row.Value(Fields.Grid_Columns.PurchaseOrderID), Int32?)},
								False)

						End If

				End Select

			End With

		End Sub

		#End Region

		#Region "Grid Row Double Click"

		''' <summary>
		''' A double-click acts as the edit button, but only where that button would be usable.
		''' </summary>
		Friend Sub Grid_RowDoubleClick(sender As Object, row As GridRow)

			With _cfg.Fields

				With Fields.Grid_Columns.EditPurchaseOrderButton

					' The button is usable when fully enabled, or when enabled outside modal mode
					' while it is not a data action and its permissions are not modal. Routing
					' through Grid_ButtonClick keeps a single path for opening details.
					If .ControlPermissions.CurrentPermissionType = PermissionType.Enabled OrElse (.ControlPermissions.CurrentPermissionType = PermissionType.Enabled_NoModal AndAlso Not .IsDataAction AndAlso Not .ControlPermissions.IsModal) Then _
						Grid_ButtonClick(sender, "GRID_EDITPURCHASEORDERBUTTON", row)

				End With

			End With

		End Sub

		#End Region

		#End Region

		#Region "Panel Filter Logic"

		#Region "FilterButton"

		Public Sub FilterButton_Click(sender As Object, e As EventArgs)
			With _cfg.Fields

				' The cache is cleared and the applied flag set before Refresh runs, so the
				' refresh starts with no cached item and sees the filter as applied.
				Grid_DATA.CacheItem = Nothing
				_cfg.IsFilterButtonClicked = True
				_cfg.Refresh()

			End With
		End Sub

		#End Region

		#Region "ClearFilterButton"

		Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)

			With _cfg.Fields

				' Cached grid data is dropped first, the same as when filtering.
				Grid_DATA.CacheItem = Nothing

				' A default SpawnParameters instance replaces the values the screen was opened
				' with.
				_cfg.SpawnParameters = New SpawnParameters

				.PurchaseorderNoFilterTextBox.Value = Nothing
				.SupplierIDFilterComboBox.SelectedValue = Nothing
				.PurchaseByUIDFilterComboBox.SelectedValue = Nothing
				' The status filter is reset to -2 rather than Nothing, unlike the other filters
				' here.
				.OrderStatusIDFilterComboBox.SelectedValue = -2
				.OrderFromDateFilterDatePicker.Value = Nothing
				.OrderToDateFilterDatePicker.Value = Nothing
				.DeliveryFromDateFilterDatePicker.Value = Nothing
				.DeliveryToDateFilterDatePicker.Value = Nothing
				' Unlike FilterButton_Click, the applied flag is cleared before Refresh runs.
				_cfg.IsFilterButtonClicked = False
				_cfg.Refresh()

			End With

		End Sub

		#End Region

		#Region " Collapse and Expand Filter Button "

		Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)

			App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
			' After collapsing, focus moves to the first child of the content panel. This needs
			' the CONTENT_PANEL lookup to return a TableLayoutPanel with at least one control.
			_cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing), TableLayoutPanel).Controls(0), True)

		End Sub

		Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)

			App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
			' Expands the panel, then focuses the first filter field.
			_cfg.SelectFirstFilter()

		End Sub

		#End Region

		#Region "Filters Logic"

		''' <summary>
		''' Template for every filter change handler below. Each one re-checks filter validity,
		''' clears the cache and hides stale results, and routes any exception into the screen's
		''' abort-and-close path.
		''' </summary>
		Public Sub PurchaseorderNoFilterTextBox_TextChanged(sender As Object, e As EventArgs)

			Try

				With _cfg.Fields

					' The same parameterless validity check runs from every filter handler. The
					' button state therefore follows the data binder's verdict after each edit,
					' not just this field's value. An invalid state leaves the button disabled
					' outside modal mode.
					If _cfg.DataBinder.Filters_IsValid Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled_NoModal
					End If

					' Any filter edit makes the cached grid data unusable.
					Grid_DATA.CacheItem = Nothing

					' Before initialisation, only the button state and the cache change.
					' Afterwards, the results panel is hidden and the filter is marked not applied
					' until the filter button is pressed again.
					If _cfg.IsInitialised Then

						_cfg.IsFilterButtonClicked = False
						_cfg.SetContentPanelVisibility(False)

					End If

				End With

			Catch ex As ScreenDataException
				' A ScreenDataException supplies its own error type, parameter text and user
				' message.
				_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

			Catch ex As Exception

				' Any other exception is recorded as ScreenUnhandledError with its stack trace.
				' The Finally block tests the IsAbortAndClose flag rather than whether this call
				' threw, and names this handler in the report.
				_cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)

			Finally

				'* log error and close screen if error occured
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, , , "PurchaseorderNoFilterTextBox_TextChanged")

			End Try

		End Sub

		''' <summary>
		''' Same sequence as the purchase order number handler, for the supplier filter.
		''' </summary>
		Public Sub SupplierIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

			Try

				With _cfg.Fields

					If _cfg.DataBinder.Filters_IsValid Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled_NoModal
					End If

					Grid_DATA.CacheItem = Nothing

					If _cfg.IsInitialised Then

						_cfg.IsFilterButtonClicked = False
						_cfg.SetContentPanelVisibility(False)

					End If

				End With

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

			Catch ex As Exception

				_cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)

			Finally

				'* log error and close screen if error occured
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, , , "SupplierIDFilterComboBox_SelectedValueChanged")

			End Try

		End Sub

		''' <summary>
		''' Same sequence, for the purchaser filter.
		''' </summary>
		Public Sub PurchaseByUIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

			Try

				With _cfg.Fields

					If _cfg.DataBinder.Filters_IsValid Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled_NoModal
					End If

					Grid_DATA.CacheItem = Nothing

					If _cfg.IsInitialised Then

						_cfg.IsFilterButtonClicked = False
						_cfg.SetContentPanelVisibility(False)

					End If

				End With

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

			Catch ex As Exception

				_cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)

			Finally

				'* log error and close screen if error occured
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, , , "PurchaseByUIDFilterComboBox_SelectedValueChanged")

			End Try

		End Sub

		''' <summary>
		''' Same sequence, for the order status filter.
		''' </summary>
		Public Sub OrderStatusIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

			Try

				With _cfg.Fields

					If _cfg.DataBinder.Filters_IsValid Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled_NoModal
					End If

					Grid_DATA.CacheItem = Nothing

					If _cfg.IsInitialised Then

						_cfg.IsFilterButtonClicked = False
						_cfg.SetContentPanelVisibility(False)

					End If

				End With

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

			Catch ex As Exception

				_cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)

			Finally

				'* log error and close screen if error occured
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, , , "OrderStatusIDFilterComboBox_SelectedValueChanged")

			End Try

		End Sub

		''' <summary>
		''' Same sequence, for the order-from date.
		''' </summary>
		Public Sub OrderFromDateFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)

			Try

				With _cfg.Fields

					If _cfg.DataBinder.Filters_IsValid Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled_NoModal
					End If

					Grid_DATA.CacheItem = Nothing

					If _cfg.IsInitialised Then

						_cfg.IsFilterButtonClicked = False
						_cfg.SetContentPanelVisibility(False)

					End If

				End With

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

			Catch ex As Exception

				_cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)

			Finally

				'* log error and close screen if error occured
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, , , "OrderFromDateFilterDatePicker_ValueChanged")

			End Try

		End Sub

		''' <summary>
		''' Same sequence, for the order-to date.
		''' </summary>
		Public Sub OrderToDateFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)

			Try

				With _cfg.Fields

					If _cfg.DataBinder.Filters_IsValid Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled_NoModal
					End If

					Grid_DATA.CacheItem = Nothing

					If _cfg.IsInitialised Then

						_cfg.IsFilterButtonClicked = False
						_cfg.SetContentPanelVisibility(False)

					End If

				End With

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

			Catch ex As Exception

				_cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)

			Finally

				'* log error and close screen if error occured
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, , , "OrderToDateFilterDatePicker_ValueChanged")

			End Try

		End Sub

		''' <summary>
		''' Same sequence, for the delivery-from date.
		''' </summary>
		Public Sub DeliveryFromDateFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)

			Try

				With _cfg.Fields

					If _cfg.DataBinder.Filters_IsValid Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled_NoModal
					End If

					Grid_DATA.CacheItem = Nothing

					If _cfg.IsInitialised Then

						_cfg.IsFilterButtonClicked = False
						_cfg.SetContentPanelVisibility(False)

					End If

				End With

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

			Catch ex As Exception

				_cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)

			Finally

				'* log error and close screen if error occured
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, , , "DeliveryFromDateFilterDatePicker_ValueChanged")

			End Try

		End Sub

		''' <summary>
		''' Same sequence, for the delivery-to date, the last of the seven filter change handlers.
		''' </summary>
		Public Sub DeliveryToDateFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)

			Try

				With _cfg.Fields

					If _cfg.DataBinder.Filters_IsValid Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled_NoModal
					End If

					Grid_DATA.CacheItem = Nothing

					If _cfg.IsInitialised Then

						_cfg.IsFilterButtonClicked = False
						_cfg.SetContentPanelVisibility(False)

					End If

				End With

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

			Catch ex As Exception

				_cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)

			Finally

				'* log error and close screen if error occured
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, , , "DeliveryToDateFilterDatePicker_ValueChanged")

			End Try

		End Sub

		''' <summary>
		''' Rejects an out-of-range purchase order number when focus leaves the box. It shows the
		''' broken limit and clears the value.
		''' </summary>
		Public Sub PurchaseorderNoFilterTextBox_Leave(sender As Object, e As EventArgs)

			With _cfg.Fields

				' The value is tested for Nothing first, so an empty box passes both checks.
				If .PurchaseorderNoFilterTextBox.Value IsNot Nothing AndAlso .PurchaseorderNoFilterTextBox.Value < .PurchaseorderNoFilterTextBox.MinValue Then

					MessageBoxHelper.ShowOK($"* Purchase No is less than the minimum value ({ .PurchaseorderNoFilterTextBox.MinValue})", False)
					.PurchaseorderNoFilterTextBox.Value = Nothing

				End If
				' The value is re-read here, so one already cleared by the lower check is skipped.
				' For example, with MinValue 1 and input 0, the user sees one message and ends
				' with an empty box.
				If .PurchaseorderNoFilterTextBox.Value IsNot Nothing AndAlso .PurchaseorderNoFilterTextBox.Value > .PurchaseorderNoFilterTextBox.MaxValue Then

					MessageBoxHelper.ShowOK($"* Purchase No is greater than the maximum value ({ .PurchaseorderNoFilterTextBox.MaxValue})", False)
					.PurchaseorderNoFilterTextBox.Value = Nothing

				End If


			End With

		End Sub

		''' <summary>
		''' The same below-minimum and above-maximum rejection for the order-from date. Limits are
		''' shown as dd/MM/yyyy.
		''' </summary>
		Public Sub OrderFromDateFilterDatePicker_Leave(sender As Object, e As EventArgs)

			With _cfg.Fields

				' HasValue guards the nullable comparison. A cleared or empty date skips both
				' checks.
				If .OrderFromDateFilterDatePicker.Value.HasValue AndAlso .OrderFromDateFilterDatePicker.Value < .OrderFromDateFilterDatePicker.MinValue Then

					MessageBoxHelper.ShowOK($"* Order Date From is before the minimum date ({ .OrderFromDateFilterDatePicker.MinValue:dd/MM/yyyy})", False)
					.OrderFromDateFilterDatePicker.Value = Nothing

				End If

				If .OrderFromDateFilterDatePicker.Value.HasValue AndAlso .OrderFromDateFilterDatePicker.Value > .OrderFromDateFilterDatePicker.MaxValue Then

					MessageBoxHelper.ShowOK($"* Order Date From is after the maximum date ({ .OrderFromDateFilterDatePicker.MaxValue:dd/MM/yyyy})", False)
					.OrderFromDateFilterDatePicker.Value = Nothing

				End If

			End With

		End Sub

		''' <summary>
		''' The same range rejection for the order-to date. It does not check that the date falls
		''' after the order-from date.
		''' </summary>
		Public Sub OrderToDateFilterDatePicker_Leave(sender As Object, e As EventArgs)

			With _cfg.Fields

				If .OrderToDateFilterDatePicker.Value.HasValue AndAlso .OrderToDateFilterDatePicker.Value < .OrderToDateFilterDatePicker.MinValue Then

					MessageBoxHelper.ShowOK($"* Order Date To is before the minimum date ({ .OrderToDateFilterDatePicker.MinValue:dd/MM/yyyy})", False)
					.OrderToDateFilterDatePicker.Value = Nothing

				End If

				If .OrderToDateFilterDatePicker.Value.HasValue AndAlso .OrderToDateFilterDatePicker.Value > .OrderToDateFilterDatePicker.MaxValue Then

					MessageBoxHelper.ShowOK($"* Order Date To is after the maximum date ({ .OrderToDateFilterDatePicker.MaxValue:dd/MM/yyyy})", False)
					.OrderToDateFilterDatePicker.Value = Nothing

				End If

			End With

		End Sub

		''' <summary>
		''' The same range rejection for the delivery-from date.
		''' </summary>
		Public Sub DeliveryFromDateFilterDatePicker_Leave(sender As Object, e As EventArgs)

			With _cfg.Fields

				If .DeliveryFromDateFilterDatePicker.Value.HasValue AndAlso .DeliveryFromDateFilterDatePicker.Value < .DeliveryFromDateFilterDatePicker.MinValue Then

					MessageBoxHelper.ShowOK($"* Delivery Date From is before the minimum date ({ .DeliveryFromDateFilterDatePicker.MinValue:dd/MM/yyyy})", False)
					.DeliveryFromDateFilterDatePicker.Value = Nothing

				End If

				If .DeliveryFromDateFilterDatePicker.Value.HasValue AndAlso .DeliveryFromDateFilterDatePicker.Value > .DeliveryFromDateFilterDatePicker.MaxValue Then

					MessageBoxHelper.ShowOK($"* Delivery Date From is after the maximum date ({ .DeliveryFromDateFilterDatePicker.MaxValue:dd/MM/yyyy})", False)
					.DeliveryFromDateFilterDatePicker.Value = Nothing

				End If

			End With

		End Sub

		''' <summary>
		''' The same range rejection for the delivery-to date. As in the others, only the first
		''' failing bound produces a message.
		''' </summary>
		Public Sub DeliveryToDateFilterDatePicker_Leave(sender As Object, e As EventArgs)

			With _cfg.Fields

				If .DeliveryToDateFilterDatePicker.Value.HasValue AndAlso .DeliveryToDateFilterDatePicker.Value < .DeliveryToDateFilterDatePicker.MinValue Then

					MessageBoxHelper.ShowOK($"* Delivery Date To is before the minimum date ({ .DeliveryToDateFilterDatePicker.MinValue:dd/MM/yyyy})", False)
					.DeliveryToDateFilterDatePicker.Value = Nothing

				End If

				If .DeliveryToDateFilterDatePicker.Value.HasValue AndAlso .DeliveryToDateFilterDatePicker.Value > .DeliveryToDateFilterDatePicker.MaxValue Then

					MessageBoxHelper.ShowOK($"* Delivery Date To is after the maximum date ({ .DeliveryToDateFilterDatePicker.MaxValue:dd/MM/yyyy})", False)
					.DeliveryToDateFilterDatePicker.Value = Nothing

				End If

			End With

		End Sub

		#End Region

		#End Region

	End Class
End Namespace
