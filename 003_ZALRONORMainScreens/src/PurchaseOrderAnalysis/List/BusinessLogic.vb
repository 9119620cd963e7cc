Option Explicit On
Option Infer Off

Imports ZALRONOR.Common
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Structures
Imports ZALRONOR.Common.Enums
Imports ZALRONOR.Common.DAL.Silos
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Helpers
Imports ZALRONOR.Main.Screens.PurchaseOrder.Details
Imports ZALRONOR.Common.Filter
Imports RalnoRo.WinForms.Filter
Imports Security = RalnoRo.WinForms.Security

Namespace PurchaseOrderAnalysis.List

    ''' <summary>
    ''' Event handlers for the purchase order analysis list screen: shortcut keys, grid actions,
    ''' filter buttons and filter field changes.
    ''' </summary>
    Public Class BusinessLogic

#Region " Private Properties "

		''' <summary>
		''' Screen configuration through which every handler reaches the fields, the data binder and
		''' the screen state. This class keeps no other state.
		''' </summary>
		Private ReadOnly _cfg As Configuration

#End Region

#Region " Constructor "

		Public Sub New(ByVal config As Configuration)
			_cfg = config
		End Sub

#End Region

#Region " FormBase "

		''' <summary>
		''' Every tab change refreshes the whole screen.
		''' </summary>
		Friend Sub TabChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
			With _cfg
				.Refresh()
			End With
		End Sub

        Public Sub [KeyDown](ByVal e As System.Windows.Forms.KeyEventArgs)
            With _cfg

                If e.KeyCode = Keys.F11 Then
                    Return
                End If

                If e.Alt And e.KeyCode = Keys.C Then
                    Return
                End If

                If e.KeyCode = Keys.F4 Then
                    ' F4 only highlights a button and does not toggle the panel. A zero-width
                    ' expanded filter column means the panel is collapsed, so the expand button is
                    ' highlighted; otherwise the collapse button is.
                    If App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                        .Fields.FilterPanelExpandButton.Highlight()
                    Else
                        .Fields.FilterPanelCollapseButton.Highlight()
                    End If
                    Return
                End If

                If e.Alt And e.KeyCode = Keys.F Then
                    ' Alt+F runs the filter only when the filter button is SaveOK. The filter
                    ' change handlers set SaveOK only while Filters_IsValid holds, so invalid
                    ' filters cannot be applied from the keyboard either.
                    If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.SaveOK Then
                        ' Focus moves to the button before the click handler runs, as with a mouse
                        ' click, so the filter being edited loses focus first.
                        CType(.Fields.FilterPanelFilterButton, Control).Select()
                        ' Sender and event args are passed as Nothing; the click handlers do not
                        ' read them.
                        .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                        Return
                    End If
                End If

                ' Alt+L clears the filters with no permission check, unlike Alt+F.
                If e.Alt And e.KeyCode = Keys.L Then
                    CType(.Fields.FilterPanelClearButton, Control).Select()
                    .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                    Return
                End If

            End With
        End Sub

		Public Sub RefreshGrids_GridTab(ByVal sender As System.Object, ByVal e As System.EventArgs)
			With _cfg
				' The grid is initialised first so that the dirty check and the refresh below work
				' on an initialised grid.
				If Not .Fields.Grid.IsInitialised Then .Fields.Grid.Initialise()
				' Data is reloaded unless the screen is initialised, the grid is not dirty and the
				' cached grid data is still valid.
				If .IsInitialised AndAlso Not .Fields.Grid.IsDirty AndAlso Grid_DATA.IsValid Then Return
				.DataBinder.Refresh_Grid()
			End With
		End Sub

#End Region

#Region " Grid "

		Public Sub [Grid_ButtonClick](ByVal sender As Object, ByVal buttonName As String, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)
			With _cfg.Fields

				Select Case buttonName
					' The order is opened by its PurchaseOrderID, passed as a nullable Int32.
					Case .Grid_Columns.EditPurchaseOrderButton.Name
						'--- return if the PurchaseOrderLineID is null as this menu option is on hold
						If row.Value(.Grid_Columns.PurchaseOrderLineID) Is Nothing Then Return

						'--- open a screen to edit the row
						App.MainForm.OpenScreen(GetType(PurchaseOrder.Details.Configuration), New PurchaseOrder.Details.SpawnParameters With {.PurchaseOrderID = CType(row.Value(Fields.Grid_Columns.PurchaseOrderID), Int32?)}, False)

				End Select
			End With
		End Sub

		Friend Sub Grid_RowDoubleClick(ByVal sender As System.Object, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)
			With _cfg.Fields
				' A double-click acts like the edit button only when that button could be used:
				' SaveOK, or DataOK for a button that is neither a data action nor modal. Any
				' other permission makes the double-click do nothing.
				If .Grid_Columns.EditPurchaseOrderButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.SaveOK OrElse (.Grid_Columns.EditPurchaseOrderButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.DataOK AndAlso (Not .Grid_Columns.EditPurchaseOrderButton.IsDataAction AndAlso Not .Grid_Columns.EditPurchaseOrderButton.ControlPermissions.IsModal)) Then
					' The literal must stay equal to EditPurchaseOrderButton.Name, because
					' Grid_ButtonClick matches on that name. If the two differ, a double-click
					' opens nothing.
					Grid_ButtonClick(sender, "GRID_EDITPURCHASEORDERBUTTON", row)
				End If
			End With
		End Sub

#End Region

#Region " Screen Buttons "

		''' <summary>
		''' Marks the current filters as applied before the refresh. The filter change handlers set
		''' this flag back to False on the next edit once the screen is initialised.
		''' </summary>
		Public Sub FilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
			With _cfg.Fields

				'--- clear all grid cache items
				Grid_DATA.CacheItem = Nothing
				'--- flag that the filter button has been clicked
				_cfg.IsFilterButtonClicked = True

				'--- refresh the screen clearing any cached objects as required
				_cfg.Refresh()

			End With
		End Sub

		''' <summary>
		''' Resets every filter to empty and refreshes the screen. The spawn parameters are dropped
		''' too, and the filter-clicked flag is set to False, so the cleared filters are not marked
		''' as applied.
		''' </summary>
		Public Sub ClearFilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
			With _cfg.Fields

				'--- clear all grid cache items
				Grid_DATA.CacheItem = Nothing
				'--- clear the spawn parameters as they are obsolete - so that the SpawnParameters are picked up next time the screen is opened
				_cfg.SpawnParameters = Nothing

				'--- clear the system parameters filter values
				.PurchaseOrderNoFilterTextBox.Value = Nothing
				.SupplierIDFilterComboBox.SelectedValue = Nothing
				.ProductTypeIDFilterComboBox.SelectedValue = Nothing
				.ProductIDFilterComboBox.SelectedValue = Nothing
				.OrderFromDateFilterDatePicker.Value = Nothing
				.OrderToDateFilterDatePicker.Value = Nothing
				.DeliveryFromDateFilterDatePicker.Value = Nothing
				.DeliveryToDateFilterDatePicker.Value = Nothing
				.OrderStatusIDFilterComboBox.SelectedValue = Nothing

				'--- flag that the filter button has been clicked
				_cfg.IsFilterButtonClicked = False

				'--- refresh the screen clearing any cached objects as required
				_cfg.Refresh()

			End With
		End Sub

#End Region

#Region " Hide / Expand Filters Button "

		''' <summary>
		''' will hide the filters panel and allow the grid to expand to fill the screen
		''' </summary>
		''' <param name="sender"></param>
		''' <param name="e"></param>
		''' <remarks></remarks>
		Public Sub CollapseFilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

			'--- collapse the filters
            RalnoRo.WinForms.Base.App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
			'--- ensure the focus is set to the first control on the content tab and not the filter button
			_cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing), TableLayoutPanel).Controls(0), True)

		End Sub

		''' <summary>
		''' will expand the filters panel and restrict the grid to fit the screen so that the buttons (ie. New/Save) are still visible
		''' </summary>
		''' <param name="sender"></param>
		''' <param name="e"></param>
		''' <remarks></remarks>
		Public Sub ExpandFilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

			'--- collapse the filters and shrink the grid
            RalnoRo.WinForms.Base.App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
			'--- ensure the focus is set to the first filter as default is behaving
			_cfg.SelectFirstFilter()

		End Sub

#End Region

#Region " FilterPanel Controls "

#Region " PurchaseOrderNoFilterTextBox "

		''' <summary>
		''' Every filter change handler follows this pattern. It re-checks all filters to enable or
		''' disable the filter button, drops the cached grid data, and hides the results until the
		''' filter is applied again.
		''' </summary>
		Public Sub PurchaseOrderNoFilterTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
			Try
				With _cfg.Fields

					'--- set the modal permission type so that it shows enabled of the filter is valid (that is ready to be clicked) or
					'--- disabled if the filter is not valid (that is not ready to be clicked)
					If _cfg.DataBinder.Filters_IsValid() Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.SaveOK
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.ReadOnly
					End If

					'--- clear all grid cache items
					Grid_DATA.CacheItem = Nothing
					'--- update the filters may clear grids on the form, so hide the buttons until the update filters are valid
					If _cfg.IsInitialised Then
						' This runs only after initialisation, so values set while the screen is
						' loading neither hide the content nor reset the flag.
						_cfg.IsFilterButtonClicked = False
						_cfg.SetContentPanelVisibility(False)
					End If

				End With
			Catch ex As ScreenDataException
				' A ScreenDataException brings its own error type, parameter text and user
				' message. Any other exception is recorded as Critical, with its stack trace as
				' the parameter text.
				_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
			Finally
				' This runs whether or not an exception was caught, and reports to the main form
				' only when an abort has been flagged. The file path and handler name identify
				' where it happened.
				If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\PurchaseOrderAnalysis\PurchaseOrderAnalysis.List\BusinessLogic.vb", "PurchaseOrderNoFilterTextBox_TextChanged")
			End Try
		End Sub

#End Region

#Region " SupplierIDFilterComboBox "

		Public Sub SupplierIDFilterComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
			Try
				With _cfg.Fields

					'--- set the modal permission type so that it shows enabled of the filter is valid (that is ready to be clicked) or
					'--- disabled if the filter is not valid (that is not ready to be clicked)
					If _cfg.DataBinder.Filters_IsValid() Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.SaveOK
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.ReadOnly
					End If

					'--- clear all grid cache items
					Grid_DATA.CacheItem = Nothing
					'--- update the filters may clear grids on the form, so hide the buttons until the update filters are valid
					If _cfg.IsInitialised Then
						_cfg.IsFilterButtonClicked = False
						_cfg.SetContentPanelVisibility(False)
					End If

				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
			Finally
				If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\PurchaseOrderAnalysis\PurchaseOrderAnalysis.List\BusinessLogic.vb", "SupplierIDFilterComboBox_SelectedValueChanged")
			End Try
		End Sub

#End Region

#Region " ProductTypeIDFilterComboBox "

		Public Sub ProductTypeIDFilterComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
			Try
				With _cfg.Fields

					'--- set the modal permission type so that it shows enabled of the filter is valid (that is ready to be clicked) or
					'--- disabled if the filter is not valid (that is not ready to be clicked)
					If _cfg.DataBinder.Filters_IsValid() Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.SaveOK
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.ReadOnly
					End If

					'--- update the dropdown as this is a dependent filter (no need to clear any grid caches as the datachange on this field will do that)
					.ProductIDFilterComboBox.SelectedValue = Nothing
					If .ProductTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
						' The product list is reloaded for the chosen product type, so only
						' products of that type can be picked.
						FILTER_PANEL_DATA.ProductID_CACHEITEM = RENNONOR.DataLayer.Product_SimpleList.Get(True, .ProductTypeIDFilterComboBox.SelectedValue)
						' A failed load is raised as a ScreenDataException, so the catch below
						' aborts and closes the screen with the data layer's error.
						If Not FILTER_PANEL_DATA.ProductID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ProductID_CACHEITEM, False)
						' Events are suppressed while the list is filled, so loading the items
						' does not run the product change handler part way through.
						WFSV.IsSuppressEvents = True
						.ProductIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductID_CACHEITEM.Data, Product_SimpleList.Fields.PRODUCTID, Product_SimpleList.Fields.PRODUCTNAME)
						WFSV.IsSuppressEvents = False
						' The product filter is usable only once a product type is chosen. With no
						' type, it is emptied and made read-only.
						.ProductIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.DataOK
					Else
						' The list is emptied instead of initialised, since there is no product
						' type to load products for.
						.ProductIDFilterComboBox.Clear()
						.ProductIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.ReadOnly
					End If

					'--- clear all grid cache items
					Grid_DATA.CacheItem = Nothing
					'--- update the filters may clear grids on the form, so hide the buttons until the update filters are valid
					If _cfg.IsInitialised Then
						_cfg.IsFilterButtonClicked = False
						_cfg.SetContentPanelVisibility(False)
					End If

				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
			Finally
				If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\PurchaseOrderAnalysis\PurchaseOrderAnalysis.List\BusinessLogic.vb", "ProductTypeIDFilterComboBox_SelectedValueChanged")
			End Try
		End Sub

#End Region

#Region " ProductIDFilterComboBox "

		Public Sub ProductIDFilterComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
			Try
				With _cfg.Fields

					'--- set the modal permission type so that it shows enabled of the filter is valid (that is ready to be clicked) or
					'--- disabled if the filter is not valid (that is not ready to be clicked)
					If _cfg.DataBinder.Filters_IsValid() Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.SaveOK
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.ReadOnly
					End If

					'--- clear all grid cache items
					Grid_DATA.CacheItem = Nothing
					'--- update the filters may clear grids on the form, so hide the buttons until the update filters are valid
					If _cfg.IsInitialised Then
						_cfg.IsFilterButtonClicked = False
						_cfg.SetContentPanelVisibility(False)
					End If

				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
			Finally
				If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\PurchaseOrderAnalysis\PurchaseOrderAnalysis.List\BusinessLogic.vb", "ProductIDFilterComboBox_SelectedValueChanged")
			End Try
		End Sub

#End Region

#Region " OrderFromDateFilterDatePicker "

		Public Sub OrderFromDateFilterDatePicker_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
			Try
				With _cfg.Fields

					'--- set the modal permission type so that it shows enabled of the filter is valid (that is ready to be clicked) or
					'--- disabled if the filter is not valid (that is not ready to be clicked)
					If _cfg.DataBinder.Filters_IsValid() Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.SaveOK
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.ReadOnly
					End If

					'--- clear all grid cache items
					Grid_DATA.CacheItem = Nothing
					'--- update the filters may clear grids on the form, so hide the buttons until the update filters are valid
					If _cfg.IsInitialised Then
						_cfg.IsFilterButtonClicked = False
						_cfg.SetContentPanelVisibility(False)
					End If

				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
			Finally
				If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\PurchaseOrderAnalysis\PurchaseOrderAnalysis.List\BusinessLogic.vb", "OrderFromDateFilterDatePicker_ValueChanged")
			End Try
		End Sub

#End Region

#Region " OrderToDateFilterDatePicker "

		Public Sub OrderToDateFilterDatePicker_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
			Try
				With _cfg.Fields

					'--- set the modal permission type so that it shows enabled of the filter is valid (that is ready to be clicked) or
					'--- disabled if the filter is not valid (that is not ready to be clicked)
					If _cfg.DataBinder.Filters_IsValid() Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.SaveOK
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.ReadOnly
					End If

					'--- clear all grid cache items
					Grid_DATA.CacheItem = Nothing
					'--- update the filters may clear grids on the form, so hide the buttons until the update filters are valid
					If _cfg.IsInitialised Then
						_cfg.IsFilterButtonClicked = False
						_cfg.SetContentPanelVisibility(False)
					End If

				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
			Finally
				If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\PurchaseOrderAnalysis\PurchaseOrderAnalysis.List\BusinessLogic.vb", "OrderToDateFilterDatePicker_ValueChanged")
			End Try
		End Sub

#End Region

#Region " DeliveryFromDateFilterDatePicker "

		Public Sub DeliveryFromDateFilterDatePicker_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
			Try
				With _cfg.Fields

					'--- set the modal permission type so that it shows enabled of the filter is valid (that is ready to be clicked) or
					'--- disabled if the filter is not valid (that is not ready to be clicked)
					If _cfg.DataBinder.Filters_IsValid() Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.SaveOK
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.ReadOnly
					End If

					'--- clear all grid cache items
					Grid_DATA.CacheItem = Nothing
					'--- update the filters may clear grids on the form, so hide the buttons until the update filters are valid
					If _cfg.IsInitialised Then
						_cfg.IsFilterButtonClicked = False
						_cfg.SetContentPanelVisibility(False)
					End If

				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
			Finally
				If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\PurchaseOrderAnalysis\PurchaseOrderAnalysis.List\BusinessLogic.vb", "DeliveryFromDateFilterDatePicker_ValueChanged")
			End Try
		End Sub

#End Region

#Region " DeliveryToDateFilterDatePicker "

		Public Sub DeliveryToDateFilterDatePicker_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
			Try
				With _cfg.Fields

					'--- set the modal permission type so that it shows enabled of the filter is valid (that is ready to be clicked) or
					'--- disabled if the filter is not valid (that is not ready to be clicked)
					If _cfg.DataBinder.Filters_IsValid() Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.SaveOK
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.ReadOnly
					End If

					'--- clear all grid cache items
					Grid_DATA.CacheItem = Nothing
					'--- update the filters may clear grids on the form, so hide the buttons until the update filters are valid
					If _cfg.IsInitialised Then
						_cfg.IsFilterButtonClicked = False
						_cfg.SetContentPanelVisibility(False)
					End If

				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
			Finally
				If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\PurchaseOrderAnalysis\PurchaseOrderAnalysis.List\BusinessLogic.vb", "DeliveryToDateFilterDatePicker_ValueChanged")
			End Try
		End Sub

#End Region

#Region " OrderStatusIDFilterComboBox "

		Public Sub OrderStatusIDFilterComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
			Try
				With _cfg.Fields

					'--- set the modal permission type so that it shows enabled of the filter is valid (that is ready to be clicked) or
					'--- disabled if the filter is not valid (that is not ready to be clicked)
					If _cfg.DataBinder.Filters_IsValid() Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.SaveOK
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.ReadOnly
					End If

					'--- clear all grid cache items
					Grid_DATA.CacheItem = Nothing
					'--- update the filters may clear grids on the form, so hide the buttons until the update filters are valid
					If _cfg.IsInitialised Then
						_cfg.IsFilterButtonClicked = False
						_cfg.SetContentPanelVisibility(False)
					End If

				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
			Finally
				If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\PurchaseOrderAnalysis\PurchaseOrderAnalysis.List\BusinessLogic.vb", "OrderStatusIDFilterComboBox_SelectedValueChanged")
			End Try
		End Sub

#End Region

#Region " Control Leave Events "

		Public Sub PurchaseOrderNoFilterTextBox_Leave(ByVal sender As Object, ByVal e As System.EventArgs)
			With _cfg.Fields
				' Out-of-range values are rejected with a message and cleared rather than clamped.
				' The second check tests for Nothing again, so a value already cleared by the
				' minimum check skips the maximum check. For example, with a MinValue of 1,
				' entering 0 shows the minimum message and empties the box.
				If .PurchaseOrderNoFilterTextBox.Value IsNot Nothing AndAlso .PurchaseOrderNoFilterTextBox.Value < .PurchaseOrderNoFilterTextBox.MinValue Then
					MessageBoxHelper.ShowOK(String.Format("* Purchase Order No is less than the minimum value ({0})", .PurchaseOrderNoFilterTextBox.MinValue), False)
					.PurchaseOrderNoFilterTextBox.Value = Nothing
				End If
				If .PurchaseOrderNoFilterTextBox.Value IsNot Nothing AndAlso .PurchaseOrderNoFilterTextBox.Value > .PurchaseOrderNoFilterTextBox.MaxValue Then
					MessageBoxHelper.ShowOK(String.Format("* Purchase Order No is greater than the maximum value ({0})", .PurchaseOrderNoFilterTextBox.MaxValue), False)
					.PurchaseOrderNoFilterTextBox.Value = Nothing
				End If
			End With
		End Sub

		Public Sub OrderFromDateFilterDatePicker_Leave(ByVal sender As Object, ByVal e As System.EventArgs)
			With _cfg.Fields
				' The date filters follow the same rule as the order number. A date outside
				' MinValue to MaxValue is reported with the limit shown day first as dd/MM/yyyy,
				' and then cleared.
				If .OrderFromDateFilterDatePicker.Value IsNot Nothing AndAlso .OrderFromDateFilterDatePicker.Value < .OrderFromDateFilterDatePicker.MinValue Then
					MessageBoxHelper.ShowOK(String.Format("* Order Date From is before the minimum date ({0:dd/MM/yyyy})", .OrderFromDateFilterDatePicker.MinValue), False)
					.OrderFromDateFilterDatePicker.Value = Nothing
				End If
				If .OrderFromDateFilterDatePicker.Value IsNot Nothing AndAlso .OrderFromDateFilterDatePicker.Value > .OrderFromDateFilterDatePicker.MaxValue Then
					MessageBoxHelper.ShowOK(String.Format("* Order Date From is after the maximum date ({0:dd/MM/yyyy})", .OrderFromDateFilterDatePicker.MaxValue), False)
					.OrderFromDateFilterDatePicker.Value = Nothing
				End If
			End With
		End Sub

		Public Sub OrderToDateFilterDatePicker_Leave(ByVal sender As Object, ByVal e As System.EventArgs)
			With _cfg.Fields
				If .OrderToDateFilterDatePicker.Value IsNot Nothing AndAlso .OrderToDateFilterDatePicker.Value < .OrderToDateFilterDatePicker.MinValue Then
					MessageBoxHelper.ShowOK(String.Format("* Order Date To is before the minimum date ({0:dd/MM/yyyy})", .OrderToDateFilterDatePicker.MinValue), False)
					.OrderToDateFilterDatePicker.Value = Nothing
				End If
				If .OrderToDateFilterDatePicker.Value IsNot Nothing AndAlso .OrderToDateFilterDatePicker.Value > .OrderToDateFilterDatePicker.MaxValue Then
					MessageBoxHelper.ShowOK(String.Format("* Order Date To is after the maximum date ({0:dd/MM/yyyy})", .OrderToDateFilterDatePicker.MaxValue), False)
					.OrderToDateFilterDatePicker.Value = Nothing
				End If
			End With
		End Sub

		Public Sub DeliveryFromDateFilterDatePicker_Leave(ByVal sender As Object, ByVal e As System.EventArgs)
			With _cfg.Fields
				If .DeliveryFromDateFilterDatePicker.Value IsNot Nothing AndAlso .DeliveryFromDateFilterDatePicker.Value < .DeliveryFromDateFilterDatePicker.MinValue Then
					MessageBoxHelper.ShowOK(String.Format("* Delivery Date From is before the minimum date ({0:dd/MM/yyyy})", .DeliveryFromDateFilterDatePicker.MinValue), False)
					.DeliveryFromDateFilterDatePicker.Value = Nothing
				End If
				If .DeliveryFromDateFilterDatePicker.Value IsNot Nothing AndAlso .DeliveryFromDateFilterDatePicker.Value > .DeliveryFromDateFilterDatePicker.MaxValue Then
					MessageBoxHelper.ShowOK(String.Format("* Delivery Date From is after the maximum date ({0:dd/MM/yyyy})", .DeliveryFromDateFilterDatePicker.MaxValue), False)
					.DeliveryFromDateFilterDatePicker.Value = Nothing
				End If
			End With
		End Sub

		Public Sub DeliveryToDateFilterDatePicker_Leave(ByVal sender As Object, ByVal e As System.EventArgs)
			With _cfg.Fields
				If .DeliveryToDateFilterDatePicker.Value IsNot Nothing AndAlso .DeliveryToDateFilterDatePicker.Value < .DeliveryToDateFilterDatePicker.MinValue Then
					MessageBoxHelper.ShowOK(String.Format("* Delivery Date To is before the minimum date ({0:dd/MM/yyyy})", .DeliveryToDateFilterDatePicker.MinValue), False)
					.DeliveryToDateFilterDatePicker.Value = Nothing
				End If
				If .DeliveryToDateFilterDatePicker.Value IsNot Nothing AndAlso .DeliveryToDateFilterDatePicker.Value > .DeliveryToDateFilterDatePicker.MaxValue Then
					MessageBoxHelper.ShowOK(String.Format("* Delivery Date To is after the maximum date ({0:dd/MM/yyyy})", .DeliveryToDateFilterDatePicker.MaxValue), False)
					.DeliveryToDateFilterDatePicker.Value = Nothing
				End If
			End With
		End Sub

#End Region

#End Region

	End Class

End Namespace
