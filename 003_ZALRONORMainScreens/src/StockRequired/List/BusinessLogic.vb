' Handles user actions on a list screen of required stock: keyboard shortcuts, a grid tab with row
' buttons, a purchase-order shortcut and a filter panel. All state is reached through the
' Configuration given to the constructor, which supplies the fields, the data binder, the
' initialised and filter-clicked flags, and Refresh. Each filter change clears GRID_DATA.CacheItem
' and, once the screen is initialised, resets IsFilterButtonClicked and hides the content panel.
' The filter and clear buttons then set the flag and call Refresh. The product-type and client
' filters also reload their dependent combo boxes from data-layer lists.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports ZALRONOR.Common
Imports ZALRONOR.Common.DAL
Imports ZALRONOR.Common.DAL.Silos
Imports ZALRONOR.Common.Structures

Namespace StockRequired.List

Public Class BusinessLogic
	
	''' <summary>
	''' Screen configuration shared by every handler here; it is set once in the constructor and
	''' never replaced.
	''' </summary>
	Private ReadOnly _cfg As Configuration
	
	Public Sub New(config As Configuration)
		_cfg = config
	End Sub
	
	''' <summary>
	''' Switching tabs only re-runs the configuration's refresh; this class does no reloading of its
	''' own here.
	''' </summary>
	Friend Sub TabChanged(sender As Object, e As EventArgs)
		_cfg.Refresh()
	End Sub
	
	
	''' <summary>
	''' Opens the purchase-order editor as a dialog. It is preset to the depot delivery location,
	''' auto-population and the current user as purchaser.
	''' </summary>
	Public Sub ADDPURCHASEORDERBUTTON_Click(sender As Object, e As EventArgs)
		With _cfg.Fields
			
			Dim screenResult As ScreenResult = App.MainForm.OpenDialog(GetType(PurchaseOrder.Editor.Configuration), New PurchaseOrder.Editor.SpawnParameters() With {
				.DeliveryLocationID = ZALRONOR.Common.DAL.Constants.Enums.Location.ZALRONORDepot,
				.IsAutoPopulate = True,
				.PurchaseByUID = WFSV.CurrentUser.UserID,
				.PurchaseByUserDisplayName = WFSV.CurrentUser.UserName
			})
			
			With screenResult
				' The returned fields are cast before the result is checked, so this cast also
				' runs when the dialog was cancelled.
				Dim fields As PurchaseOrder.Editor.Fields = CType(screenResult.Fields, PurchaseOrder.Editor.Fields)
				' The details screen opens only when the dialog was not cancelled and the editor
				' produced a purchase-order ID. A confirmed dialog with no ID opens nothing.
				If screenResult.Result <> DialogResult.Cancel Then
					If fields.PurchaseOrderID IsNot Nothing Then
						MainForm.OpenScreen(GetType(PurchaseOrder.Details.Configuration), New PurchaseOrder.Details.SpawnParameters() With {.PurchaseOrderID = fields.PurchaseOrderID}, False)
					End If
				End If
			End With
			
		End With
	End Sub
	
	Public Sub KeyDown(e As KeyEventArgs)
		With _cfg
			
			' F11 and Alt+C end the handler at once, so none of the shortcuts below can match
			' them.
			If e.KeyCode = Keys.F11 Then Return
			If e.Alt = True And e.KeyCode = Keys.C Then Return
			
			If e.KeyCode = Keys.F4 Then
				' A zero-width expanded-filter column means the panel is collapsed. In that case
				' F4 highlights the expand button, otherwise the collapse button.
				If App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
					_cfg.Fields.FilterPanelExpandButton.Highlight()
				Else
					_cfg.Fields.FilterPanelCollapseButton.Highlight()
				End If
			ElseIf e.Alt = True And e.KeyCode = Keys.F Then
				' Alt+F runs the filter only when the filter button has full access, so a disabled
				' filter button also blocks the shortcut.
				If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.FullAccess Then
					.Fields.FilterPanelFilterButton.Select()
					.BusinessLogic.FilterButton_Click(Nothing, Nothing)
				End If
			ElseIf e.Alt = True And e.KeyCode = Keys.L Then
				' Alt+L clears the filters with no permission check, unlike Alt+F.
				.Fields.FilterPanelClearButton.Select()
				.BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
			End If
			
			
		End With
	End Sub
	
	Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)
		With _cfg
			' The grid is initialised on first use, before any refresh can bind data to it.
			If Not .Fields.Grid.IsInitialised Then .Fields.Grid.Initialise()
			' The grid reloads when the screen is not yet initialised, when the grid is dirty or
			' when GRID_DATA is not valid. Otherwise the tab keeps showing the data it already
			' has.
			If Not .IsInitialised OrElse .Fields.Grid.IsDirty OrElse Not GRID_DATA.IsValid Then
				.DataBinder.Refresh_Grid()
			End If
		End With
	End Sub
	
	#Region " Grids "
	
	''' <summary>
	''' Dispatches grid buttons by their name string. Names not listed here do nothing.
	''' </summary>
	Public Sub Grid_ButtonClick(sender As Object, buttonName As String,  row As GridRow)
		With _cfg.Fields
			Select Case buttonName
				Case "GRID_VIEWSUPPLIERPRODUCTBUTTON"
					' A row with no product ID opens nothing. When the ID is present, the product
					' type is passed along with it.
					If row.Value(Fields.Grid_Columns.ProductID) Is Nothing Then Exit Sub
					App.MainForm.OpenScreen(GetType(SupplierProduct.List.Configuration), New SupplierProduct.List.SpawnParameters() With {.ProductID = row.Value(Fields.Grid_Columns.ProductID), .ProductTypeID = row.Value(Fields.Grid_Columns.ProductTypeID)}, False)
				
				Case "GRID_EDITPRODUCTBUTTON"
					If row.Value(Fields.Grid_Columns.ProductID) Is Nothing Then Exit Sub
					App.MainForm.OpenScreen(GetType(Product.Details.Configuration), New Product.Details.SpawnParameters() With {.ProductID = row.Value(Fields.Grid_Columns.ProductID)}, False)
				
				Case "GRID_VIEWSTOCK_MANAGEBUTTON"
					If row.Value(Fields.Grid_Columns.ProductID) Is Nothing Then Exit Sub
					App.MainForm.OpenScreen(GetType(Stock_Manage.List.Configuration), New Stock_Manage.List.SpawnParameters() With {.ProductID = row.Value(Fields.Grid_Columns.ProductID), .ProductTypeID = row.Value(Fields.Grid_Columns.ProductTypeID)}, False)
				
				Case "GRID_VIEWJOBPRODUCTBUTTON"
					' Job-product rows are read through the child column set, so this button uses
					' the child row's job and client IDs. A row without a job ID is ignored.
					If row.Value(Fields.Grid_Columns.Child.JobID) Is Nothing Then Exit Sub
					App.MainForm.OpenScreen(GetType(JobProduct.Details.Configuration), New JobProduct.Details.SpawnParameters() With {
						.ClientID = row.Value(Fields.Grid_Columns.Child.ClientID),
						.JobID = row.Value(Fields.Grid_Columns.Child.JobID)
					}, False)
				
			End Select
		End With
	End Sub
	
	Friend Sub Grid_ChildRowDoubleClick(sender As Object, row As GridRow)
		With _cfg.Fields
			
			' A double-click acts as the view-job-product button in two cases: when that button
			' has full access, or when it is read-only but neither a data action nor modal. Any
			' other permission makes the double-click do nothing.
			If Fields.Grid_Columns.Child.ViewJobProductButton.ControlPermissions.CurrentPermissionType = PermissionType.FullAccess OrElse
			   (Fields.Grid_Columns.Child.ViewJobProductButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadOnly AndAlso
			    Not Fields.Grid_Columns.Child.ViewJobProductButton.IsDataAction AndAlso
			    Not Fields.Grid_Columns.Child.ViewJobProductButton.ControlPermissions.IsModal) Then
				Grid_ButtonClick(sender, "GRID_VIEWJOBPRODUCTBUTTON", row)
			End If
		End With
	End Sub
	
	#End Region
	
	#Region " Filter Panel "
	
	Public Sub FilterButton_Click(sender As Object, e As EventArgs)
		With _cfg.Fields
			' The cached grid data is cleared before the flag is set and Refresh is called, so the
			' refresh runs with no cached grid data.
			GRID_DATA.CacheItem = Nothing
			_cfg.IsFilterButtonClicked = True
			_cfg.Refresh()
		End With
	End Sub
	
	Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)
		With _cfg.Fields
			GRID_DATA.CacheItem = Nothing
			' Resets the spawn parameters to a new default instance, dropping any filters the
			' screen was opened with.
			_cfg.SpawnParameters = New SpawnParameters()
			
			.ProductTypeIDFilterComboBox.SelectedValue = Nothing
			.ProductIDFilterComboBox.SelectedValue = Nothing
			.SupplierIDFilterComboBox.SelectedValue = Nothing 
			.ClientIDFilterComboBox.SelectedValue = Nothing 
			.JobIDFilterComboBox.SelectedValue = Nothing 
			.IsConsumableFilterCheckBox.IsChecked = False
			' Restores the default filter state: every combo box empty, consumable unchecked,
			' purchase-required checked.
			.IsPurchaseReqFilterCheckBox.IsChecked = True
			
			' The flag is cleared before Refresh, unlike the filter button, which sets it to true.
			_cfg.IsFilterButtonClicked = False
			_cfg.Refresh()
			
		End With
	End Sub
	
	Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)
		App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
		' Moves focus to the first control of the content panel. The panel is looked up by ID and
		' cast to a TableLayoutPanel.
		_cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing), TableLayoutPanel).Controls(0), True)
	End Sub
	
	Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)
		App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
		_cfg.SelectFirstFilter()
	End Sub

	
	Public Sub ProductTypeIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

		Try
			
			With _cfg.Fields
				' The filter button's modal permission follows the data binder's filter validity
				' after each change: full access when the filters are valid, disabled when they
				' are not.
				If _cfg.DataBinder.Filters_IsValid Then .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.FullAccess Else .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				
				' Product depends on product type, so the old product selection is cleared before
				' the product list is rebuilt.
				.ProductIDFilterComboBox.SelectedValue = Nothing
				
				If .ProductTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
					' Loads the products of the chosen type. A failed result is turned into a
					' ScreenDataException, which the first catch handles.
					FILTER_PANEL_DATA.ProductID_CACHEITEM = Helpers.RENNONOR.DataLayer.Product_SimpleList.Get(False, .ProductTypeIDFilterComboBox.SelectedValue)
					If Not FILTER_PANEL_DATA.ProductID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ProductID_CACHEITEM, False)
					' Events are suppressed while the combo box is repopulated, so its own change
					' handler does not run for the new items.
					WFSV.IsSuppressEvents = True
					.ProductIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductID_CACHEITEM.Data, Product_SimpleList.Fields.PRODUCTID, Product_SimpleList.Fields.PRODUCTNAMEANDCODE)
					WFSV.IsSuppressEvents = False
					.ProductIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.FullAccess
				Else
					' With no product type chosen, the product combo box is emptied and made
					' read-only until a type is picked.
					.ProductIDFilterComboBox.Clear()
					.ProductIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
				End If
				
				GRID_DATA.CacheItem = Nothing
				' The check on IsInitialised keeps the initial setup from hiding the content
				' panel. After setup, any filter change hides results until Filter is pressed
				' again.
				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If
			End With
		Catch ex1 As ScreenDataException
			' A data failure passes on the exception's own error type, message, parameter text and
			' user message.
			_cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, ex1.ParameterText, ex1.UserErrorMessage)
		Catch ex As Exception
			' Any other exception is recorded as an unhandled screen error, with its stack trace
			' as the parameter text.
			_cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
		Finally
			' Finally checks the abort flag on the configuration, so the critical-error path runs
			' after either catch.
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
		End Try

	End Sub

	''' <summary>
	''' Product has no dependent filter. Its handler only updates the filter button and invalidates
	''' the grid.
	''' </summary>
	Public Sub ProductIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

		Try
			
			With _cfg.Fields
				If _cfg.DataBinder.Filters_IsValid Then .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.FullAccess Else .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled

				GRID_DATA.CacheItem = Nothing
				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If
			End With
		Catch ex1 As ScreenDataException
			_cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, ex1.ParameterText, ex1.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
		Finally
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
		End Try

	End Sub

	
	''' <summary>
	''' Supplier uses the same pattern as the product handler, with no dependent combo box.
	''' </summary>
	Public Sub SupplierIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

		Try
			
			With _cfg.Fields
				If _cfg.DataBinder.Filters_IsValid Then .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.FullAccess Else .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled

				GRID_DATA.CacheItem = Nothing
				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If
			End With
		Catch ex1 As ScreenDataException
			_cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, ex1.ParameterText, ex1.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
		Finally
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
		End Try

	End Sub

	
	''' <summary>
	''' Client drives the job combo box the same way product type drives the product combo box.
	''' </summary>
	Public Sub ClientIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

		Try
			
			With _cfg.Fields
				If _cfg.DataBinder.Filters_IsValid Then .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.FullAccess Else .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				
				.JobIDFilterComboBox.SelectedValue = Nothing
				
				If .ClientIDFilterComboBox.SelectedValue IsNot Nothing Then
					' The client ID is passed first and False second, the reverse of the argument
					' order used for the product list.
					FILTER_PANEL_DATA.JobID_CACHEITEM = Helpers.RENNONOR.DataLayer.Job_SimpleList.Get(.ClientIDFilterComboBox.SelectedValue, False)
					If Not FILTER_PANEL_DATA.JobID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.JobID_CACHEITEM, False)
					WFSV.IsSuppressEvents = True
					.JobIDFilterComboBox.Initialize(FILTER_PANEL_DATA.JobID_CACHEITEM.Data, Job_SimpleList.Fields.JOBID, Job_SimpleList.Fields.JOBFULLNAME)
					WFSV.IsSuppressEvents = False
					.JobIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.FullAccess
				Else
					' With no client chosen, the job combo box is emptied and made read-only.
					.JobIDFilterComboBox.Clear()
					.JobIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
				End If
				
				GRID_DATA.CacheItem = Nothing
				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If
			End With
		Catch ex1 As ScreenDataException
			_cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, ex1.ParameterText, ex1.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
		Finally
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
		End Try

	End Sub

	
	''' <summary>
	''' Job is the dependent end of the client chain. It only updates the filter button and
	''' invalidates the grid.
	''' </summary>
	Public Sub JobIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

		Try
			
			With _cfg.Fields
				If _cfg.DataBinder.Filters_IsValid Then .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.FullAccess Else .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled

				GRID_DATA.CacheItem = Nothing
				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If
			End With
		Catch ex1 As ScreenDataException
			_cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, ex1.ParameterText, ex1.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
		Finally
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
		End Try

	End Sub

	
	''' <summary>
	''' Toggling the consumable check box is treated like any other filter change.
	''' </summary>
	Public Sub IsConsumableFilterCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)

		Try
			
			With _cfg.Fields
				If _cfg.DataBinder.Filters_IsValid Then .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.FullAccess Else .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled

				GRID_DATA.CacheItem = Nothing
				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If
			End With
		Catch ex1 As ScreenDataException
			_cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, ex1.ParameterText, ex1.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
		Finally
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
		End Try

	End Sub

	
	''' <summary>
	''' The purchase-required check box also invalidates the grid. Clearing the filters sets it back
	''' to checked.
	''' </summary>
	Public Sub IsPurchaseReqFilterCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)

		Try
			
			With _cfg.Fields
				If _cfg.DataBinder.Filters_IsValid Then .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.FullAccess Else .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled

				GRID_DATA.CacheItem = Nothing
				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If
			End With
		Catch ex1 As ScreenDataException
			_cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, ex1.ParameterText, ex1.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
		Finally
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
		End Try

	End Sub

	#End Region
	
End Class

End Namespace
