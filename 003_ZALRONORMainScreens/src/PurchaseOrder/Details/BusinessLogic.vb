' Runs the user interaction, permission and save logic for a purchase order details screen that
' has Main, order line, stock allocation, delivery, credit line and report tabs. Button clicks
' open editor dialogs or other screens, and data actions run data-layer procedures, after which
' the screen reloads through the injected configuration's Refresh. Permissions come in two layers:
' RefreshState and the per-grid RefreshState methods set a state permission from the order-status
' snapshot built by GetState, while the RefreshControlPermissions methods set a modal permission
' from dirtiness, and ApplyPermissionType then applies the combination. Exceptions in refresh and
' change handlers go to SetAbortAndClose, and each Finally block raises a critical screen error
' whenever the abort flag is set.
Imports Telerik.WinControls.UI
Imports ZALRONOR.Common
Imports ZALRONOR.Common.Structures
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Interfaces
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.DAL
Imports ZALRONOR.Common.DAL.Framework

Namespace PurchaseOrder.Details
''' <summary>
''' The only fields are the configuration reference and two modality flags. Every other decision is
''' read fresh from _cfg.Fields, _cfg.DataBinder and cached screen data on each call, so handlers
''' can run in any order without stale local state.
''' </summary>
Public Class BusinessLogic

    ''' <summary>
    ''' Shared screen context supplying fields, binder, grids, cached data, refresh and abort
    ''' handling. Several handlers call back into this logic through _cfg.BusinessLogic rather than
    ''' through Me.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' Any tab switch triggers a full refresh, so the newly shown tab's grids, captions and
    ''' permissions are rebuilt from current data rather than left from the previous tab.
    ''' </summary>
    Friend Sub TabChanged(sender As System.Object, e As System.EventArgs)
        ' Tab has changed
        _cfg.Refresh()
    End Sub

#Region "Command Bar Button Click"

    ' ADDPURCHASEORDERBUTTON
    Public Sub ADDPURCHASEORDERBUTTON_Click(sender As System.Object, e As System.EventArgs)
        With _cfg.Fields
            ' Opens the order editor modally with defaults: delivery location preset to the depot
            ' enum value, and purchaser id and display name taken from the current user. The call
            ' returns both a dialog result and the editor's fields.
            Dim result = App.MainForm.OpenDialog(GetType(Screens.PurchaseOrder.Editor.Configuration), New Screens.PurchaseOrder.Editor.SpawnParameters With {
                         .DeliveryLocationID = ZALRONOR.Common.DAL.Constants.Enums.Location.ZALRONORDepot,
                         .PurchaseByUID = WFSV.CurrentUser.UserID,
                         .PurchaseByUserDisplayName = WFSV.CurrentUser.UserName})
            ' DirectCast throws InvalidCastException if the dialog returns fields of any other
            ' type, so this handler relies on the editor configuration opened just above.
            Dim editorFields = DirectCast(result.Fields, Screens.PurchaseOrder.Editor.Fields)

            ' A new details screen opens only when the dialog was not cancelled and the editor
            ' produced an id. For example, OK with PurchaseOrderID still Nothing opens nothing,
            ' and this screen is left as it was.
            If (result.Result <> Windows.Forms.DialogResult.Cancel AndAlso editorFields.PurchaseOrderID.HasValue) Then
                MainForm.OpenScreen(GetType(Configuration), New SpawnParameters With {
                                               .PurchaseOrderID = editorFields.PurchaseOrderID}, False)
            End If
        End With
    End Sub

    ' EDITPURCHASEORDER_PROCESSBUTTON
    Public Sub EDITPURCHASEORDER_PROCESSBUTTON_Click(sender As System.Object, e As System.EventArgs)
        With _cfg.Fields
            ' Opens the processing editor for the order currently shown. Its result decides below
            ' whether this screen reloads.
            Dim result = App.MainForm.OpenDialog(GetType(Screens.PurchaseOrder_Process.Editor.Configuration), New Screens.PurchaseOrder_Process.Editor.SpawnParameters With {
                         .PurchaseOrderID = _cfg.Fields.PurchaseOrderID})
            ' The refresh is skipped while this screen has unsaved edits, so a reload never
            ' discards pending changes. In that case the editor's outcome is ignored until the
            ' user saves or cancels.
            If (Not _cfg.DataBinder.IsDirty) Then
                ' Reloads on any non-cancel result, and also on Cancel when the dialog reports
                ' HasRowVersionValidation. For example, Cancel without that flag leaves the screen
                ' untouched, while Cancel with it still reloads.
                If (result.Result <> Windows.Forms.DialogResult.Cancel OrElse result.HasRowVersionValidation) Then
                    _cfg.Refresh() ' Screen has been saved, or is dirty and saved from within the res3bar button
                End If
            End If
        End With
    End Sub

#End Region

#Region "PurchaseOrderLine Command Bar Button Click"

    ' PURCHASEORDERLINE_ADDPURCHASEORDERLINEBUTTON
    Public Sub PURCHASEORDERLINE_ADDPURCHASEORDERLINEBUTTON_Click(sender As System.Object, e As System.EventArgs)
        With _cfg.Fields
            ' The line editor receives the supplier as well as the order id. The dirty check and
            ' refresh rule that follow are the same as for the processing editor.
            Dim result = App.MainForm.OpenDialog(GetType(Screens.PurchaseOrderLine.Editor.Configuration), New Screens.PurchaseOrderLine.Editor.SpawnParameters With {
                    .PurchaseOrderID = _cfg.Fields.PurchaseOrderID,
                    .SupplierID = _cfg.Fields.SupplierID})
            If (Not _cfg.DataBinder.IsDirty) Then
                If (result.Result <> Windows.Forms.DialogResult.Cancel OrElse result.HasRowVersionValidation) Then
                    _cfg.Refresh() ' Screen has been saved, or is dirty and saved from within the res3bar button
                End If
            End If
        End With
    End Sub

    ' PURCHASEORDERLINE_ADDPRODUCTBUTTON
    Public Sub PURCHASEORDERLINE_ADDPRODUCTBUTTON_Click(sender As System.Object, e As System.EventArgs)
        With _cfg.Fields
            ' Opens an empty product details screen. Nothing from this order is passed and nothing
            ' here waits for it, so this screen is not refreshed afterwards.
            App.MainForm.OpenScreen(GetType(Screens.Product.Details.Configuration), New Screens.Product.Details.SpawnParameters, False)
        End With
    End Sub

    ' PURCHASEORDERLINE_VIEWSUPPLIERPRODUCTBUTTON
    Public Sub PURCHASEORDERLINE_VIEWSUPPLIERPRODUCTBUTTON_Click(sender As System.Object, e As System.EventArgs)
        With _cfg.Fields
            ' Opens the supplier product list filtered to this order's supplier. If SupplierID is
            ' Nothing, the filter value passed is Nothing.
            App.MainForm.OpenScreen(GetType(Screens.SupplierProduct.List.Configuration), New Screens.SupplierProduct.List.SpawnParameters With {
                    .SupplierID = _cfg.Fields.SupplierID
                }, False)
        End With
    End Sub

    ' PURCHASEORDERLINE_DELIVERY_VIEWSTOCK_MOVEMENTBUTTON
    Public Sub PURCHASEORDERLINE_DELIVERY_VIEWSTOCK_MOVEMENTBUTTON_Click(sender As System.Object, e As System.EventArgs)
        With _cfg.Fields
            ' Opens stock movements matched by this order's number rather than its id, with
            ' IsCurrent set to False.
            App.MainForm.OpenScreen(GetType(Screens.Stock_Movement.List.Configuration), New Screens.Stock_Movement.List.SpawnParameters With {
                    .IsCurrent = False,
                    .PurchaseOrderNo = _cfg.Fields.PurchaseOrderNo
                }, False)
        End With
    End Sub

#End Region

#Region "PurchaseOrderCreditLine Command Bar Button Click"

    ' PURCHASEORDERCREDITLINE_ADDPURCHASEORDERCREDITLINEBUTTON
    Public Sub PURCHASEORDERCREDITLINE_ADDPURCHASEORDERCREDITLINEBUTTON_Click(sender As System.Object, e As System.EventArgs)
        With _cfg.Fields
            ' The credit line editor gets only the order id, and reloads this screen under the
            ' same dirty check as the other editors.
            Dim result = App.MainForm.OpenDialog(GetType(Screens.PurchaseOrderCreditLine.Editor.Configuration), New Screens.PurchaseOrderCreditLine.Editor.SpawnParameters With {
                    .PurchaseOrderID = _cfg.Fields.PurchaseOrderID})
            If (Not _cfg.DataBinder.IsDirty) Then
                If (result.Result <> Windows.Forms.DialogResult.Cancel OrElse result.HasRowVersionValidation) Then
                    _cfg.Refresh() ' Screen has been saved, or is dirty and saved from within the res3bar button
                End If
            End If
        End With
    End Sub

#End Region

#Region "Context Menu Button Click"

    ' CANCELPURCHASEORDERBUTTON
    Public Sub CancelPurchaseOrderButton_Click(sender As System.Object, e As System.EventArgs)
        With _cfg.Fields
            ' Confirmation, the data calls and the refresh all happen inside CancelPurchaseOrder.
            ' Its Boolean result is discarded here.
            _cfg.BusinessLogic.CancelPurchaseOrder()
        End With
    End Sub

    ' PENDINGPURCHASEORDERBUTTON
    Public Sub PendingPurchaseOrderButton_Click(sender As System.Object, e As System.EventArgs)
        With _cfg.Fields
            ' Both branches call the same method, which itself chooses between the pending and
            ' reopen procedures using these same flags. When neither IsNotPending nor IsPending is
            ' set, nothing runs.
            If .IsNotPending Then
                _cfg.BusinessLogic.PendingPurchaseOrder()
            Else
                If .IsPending Then
                    _cfg.BusinessLogic.PendingPurchaseOrder()
                End If
            End If
        End With
    End Sub

#End Region

#Region "Command Button Click"

    ' PURCHASEORDERLINE_UPDATESUPPLIERPRICESBUTTON
    Public Sub PurchaseOrderLine_UpdateSupplierPricesButton_Click(sender As System.Object, e As System.EventArgs)
        With _cfg.Fields
            ' Delegates to the price update, which asks the user for confirmation before calling
            ' the data layer.
            _cfg.BusinessLogic.PurchaseOrderLine_UpdateSupplierPrices()
        End With
    End Sub

#End Region

    ''' <summary>
    ''' Maps keys to screen actions. F7 and F8 pass False and True to SelectNextControl from the
    ''' active control. F12 and F11 only focus the save or cancel button of the Main or order line
    ''' tab, while Alt+S and Alt+C also click them.
    ''' </summary>
    Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        With _cfg
            ' The ElseIf chain handles at most one shortcut per key press, tested in this order.
            ' In Alt tests, And binds after =, so each reads as Alt pressed and the key matching.
            If (e.KeyCode = Windows.Forms.Keys.F7) Then
                _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
            ElseIf (e.KeyCode = Windows.Forms.Keys.F8) Then
                _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
            ElseIf (e.KeyCode = Windows.Forms.Keys.F12) Then
                ' Tabs are matched by name string. On any other tab, such as stock allocation, F12
                ' selects nothing.
                If (_cfg.Fields.Tabs.SelectedTab = "Main") Then
                    _cfg.Fields.MainSaveButton.Select()
                End If
                If (_cfg.Fields.Tabs.SelectedTab = "PurchaseOrderLine") Then
                    _cfg.Fields.PurchaseOrderLineSaveButton.Select()
                End If
            ElseIf (e.Alt And e.KeyCode = Windows.Forms.Keys.S) Then
                ' The shortcut saves only when the button's current permission is Enabled, so it
                ' follows the same validity and modality rules as a mouse click. The save handler
                ' then checks the permission again before saving.
                If (.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled) Then
                    If (.Fields.Tabs.SelectedTab = "Main") Then
                        _cfg.Fields.MainSaveButton.Select()
                        .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                    End If
                End If
                If (.Fields.PurchaseOrderLineSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled) Then
                    If (.Fields.Tabs.SelectedTab = "PurchaseOrderLine") Then
                        _cfg.Fields.PurchaseOrderLineSaveButton.Select()
                        .BusinessLogic.PurchaseOrderLineSaveButton_Click(Nothing, Nothing)
                    End If
                End If
            ElseIf (e.KeyCode = Windows.Forms.Keys.F11) Then
                If (_cfg.Fields.Tabs.SelectedTab = "Main") Then
                    _cfg.Fields.MainCancelButton.Select()
                End If
                If (_cfg.Fields.Tabs.SelectedTab = "PurchaseOrderLine") Then
                    _cfg.Fields.PurchaseOrderLineCancelButton.Select()
                End If
            ElseIf (e.Alt And e.KeyCode = Windows.Forms.Keys.C) Then
                ' Each button's permission is checked before the tab, so a disabled cancel button
                ' ignores Alt+C even on its own tab.
                If (.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled) Then
                    If (.Fields.Tabs.SelectedTab = "Main") Then
                        _cfg.Fields.MainCancelButton.Select()
                        .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If
                End If
                If (.Fields.PurchaseOrderLineCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled) Then
                    If (.Fields.Tabs.SelectedTab = "PurchaseOrderLine") Then
                        _cfg.Fields.PurchaseOrderLineCancelButton.Select()
                        ' Both tabs call the same CancelButton_Click. That handler chooses between
                        ' reload and close based on PurchaseOrderID, not on which tab raised it.
                        .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Initialises the grid once, on first use, then recalculates the edit and delete column states
    ''' from the order status before any data reload.
    ''' </summary>
    Public Sub RefreshGrids_PurchaseOrderLineTab(sender As System.Object, e As System.EventArgs)
        If Not _cfg.Fields.PurchaseOrderLineGrid.IsInitialised Then
            _cfg.Fields.PurchaseOrderLineGrid.Initialise()
        End If

        _cfg.BusinessLogic.RefreshState_PurchaseOrderLineGrid()
        ' Reloads data when the screen is not yet initialised, when the grid is dirty, or when the
        ' cached grid data is not valid. For example, an initialised screen with a clean grid and
        ' valid cache skips the reload and keeps the rows already shown.
        If Not ((_cfg.IsInitialised AndAlso Not _cfg.Fields.PurchaseOrderLineGrid.IsDirty) AndAlso PurchaseOrderLineGrid_DATA.IsValid()) Then
            _cfg.DataBinder.Refresh_PurchaseOrderLineGrid()
        End If
    End Sub

    Public Sub RefreshGrids_StockAllocationTab(sender As System.Object, e As System.EventArgs)
        ' Returns early while a screen-wide tab filter refresh is running. The filter handlers
        ' below raise the event tally around clearing the cache, so a nested call made during that
        ' window also returns without loading.
        If _cfg.IsScreenTabFilterRefreshInProgress Then Exit Sub
        If _cfg.TabFilterEventTally.HasEvents Then Exit Sub
        ' With invalid filters the grid is emptied rather than loaded, so it never shows rows from
        ' an earlier filter choice.
        If _cfg.DataBinder.StockAllocationTabFilters_IsValid() Then
            If (Not _cfg.Fields.StockAllocationGrid.IsInitialised) Then ' Do not defect (Make the tab into a TabUserControl!)
                _cfg.Fields.StockAllocationGrid.Initialise()
            End If
            ' Uses the same reload rule as the order line tab. Because the filter handlers set the
            ' cache item to Nothing first, the validity test here reflects the new filter.
            If Not ((_cfg.IsInitialised AndAlso Not _cfg.Fields.StockAllocationGrid.IsDirty) AndAlso StockAllocationGrid_DATA.IsValid()) Then
                _cfg.DataBinder.Refresh_StockAllocationGrid()
            End If
        Else
            _cfg.Fields.StockAllocationGrid.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Mirrors the stock allocation tab, using the delivery filters, the delivery grid and its
    ''' cache.
    ''' </summary>
    Public Sub RefreshGrids_PurchaseOrderLine_DeliveryTab(sender As System.Object, e As System.EventArgs)
        If _cfg.IsScreenTabFilterRefreshInProgress Then Exit Sub
        If _cfg.TabFilterEventTally.HasEvents Then Exit Sub
        If _cfg.DataBinder.PurchaseOrderLine_DeliveryTabFilters_IsValid() Then
            If (Not _cfg.Fields.PurchaseOrderLine_DeliveryGrid.IsInitialised) Then ' Do not defect (Make the tab into a TabUserControl!)
                _cfg.Fields.PurchaseOrderLine_DeliveryGrid.Initialise()
            End If
            If Not ((_cfg.IsInitialised AndAlso Not _cfg.Fields.PurchaseOrderLine_DeliveryGrid.IsDirty) AndAlso PurchaseOrderLine_DeliveryGrid_DATA.IsValid()) Then
                _cfg.DataBinder.Refresh_PurchaseOrderLine_DeliveryGrid()
            End If
        Else
            _cfg.Fields.PurchaseOrderLine_DeliveryGrid.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Mirrors the order line tab: lazy initialisation, then credit line button state, then a
    ''' conditional reload.
    ''' </summary>
    Public Sub RefreshGrids_PurchaseOrderCreditLineTab(sender As System.Object, e As System.EventArgs)
        If Not _cfg.Fields.PurchaseOrderCreditLineGrid.IsInitialised Then
            _cfg.Fields.PurchaseOrderCreditLineGrid.Initialise()
        End If

        _cfg.BusinessLogic.RefreshState_PurchaseOrderCreditLineGrid()
        If Not ((_cfg.IsInitialised AndAlso Not _cfg.Fields.PurchaseOrderCreditLineGrid.IsDirty) AndAlso PurchaseOrderCreditLineGrid_DATA.IsValid()) Then
            _cfg.DataBinder.Refresh_PurchaseOrderCreditLineGrid()
        End If
    End Sub

    ''' <summary>
    ''' Reset, restrict, apply: Cancelled or Confirmed makes the grid read only and disables the
    ''' edit column. The delete column is also disabled for Delivered, Pending and Sent. Open,
    ''' OverDelivered and PartiallyDelivered leave both columns at their reset state.
    ''' </summary>
    Public Sub RefreshState_PurchaseOrderLineGrid()
        Try
            With _cfg.Fields
                ' The state of the individual grid rows will make a difference
                ' to the state of the grid as a whole and also to columns that contain buttons...

                ' Grid Buttons
                Dim currentState = GetState()
                ' Resetting first stops a restriction from an earlier status surviving a reload,
                ' since the flags below only ever add restrictions. The grid's own permission is
                ' applied later, by PurchaseOrderLine_RefreshControlPermissions.
                .PurchaseOrderLineGrid.ControlPermissions.ResetState() ' The grid is a greedy control
                ' So setting the state permission type explicity overrides the modal permission type
                Fields.PurchaseOrderLineGrid_Columns.EditPurchaseOrderLineButton.ControlPermissions.ResetState()

                Fields.PurchaseOrderLineGrid_Columns.DeleteButton.ControlPermissions.ResetState()
                ' So setting the state permission type explicity overrides the modal permission type
                If currentState.OrderStatusID_Cancelled Then
                    .PurchaseOrderLineGrid.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                End If
                If currentState.OrderStatusID_Confirmed Then
                    .PurchaseOrderLineGrid.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                End If

                If currentState.OrderStatusID_Cancelled Then
                    Fields.PurchaseOrderLineGrid_Columns.EditPurchaseOrderLineButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                End If
                If currentState.OrderStatusID_Confirmed Then
                    Fields.PurchaseOrderLineGrid_Columns.EditPurchaseOrderLineButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                End If

                If currentState.OrderStatusID_Cancelled Then
                    Fields.PurchaseOrderLineGrid_Columns.DeleteButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                End If
                If currentState.OrderStatusID_Confirmed Then
                    Fields.PurchaseOrderLineGrid_Columns.DeleteButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                End If
                If currentState.OrderStatusID_Delivered Then
                    Fields.PurchaseOrderLineGrid_Columns.DeleteButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                End If
                If currentState.OrderStatusID_Pending Then
                    ' Pending disables delete but not edit. So on a pending order, lines can still
                    ' be opened in the editor but cannot be struck out.
                    Fields.PurchaseOrderLineGrid_Columns.DeleteButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                End If
                If currentState.OrderStatusID_Sent Then
                    Fields.PurchaseOrderLineGrid_Columns.DeleteButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                End If

                ' Applied only after every status check, so the final combined state is pushed to
                ' the column once rather than once per matching status.
                Fields.PurchaseOrderLineGrid_Columns.EditPurchaseOrderLineButton.ControlPermissions.ApplyPermissionType()

                Fields.PurchaseOrderLineGrid_Columns.DeleteButton.ControlPermissions.ApplyPermissionType()

            End With
        Catch sdex As ScreenDataException
            ' A ScreenDataException keeps its own error type, parameter text and user message. Any
            ' other exception becomes ScreenUnhandledError with its stack trace as the detail.
            _cfg.SetAbortAndClose(sdex.ErrorType, sdex.Message, sdex.ParameterText, sdex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
        Finally
            ' Checks the shared abort flag whether or not this call set it, so a pending abort
            ' raised anywhere on the screen surfaces here.
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' For credit lines only Cancelled matters: it disables the edit column. The grid itself is
    ''' only reset, so it takes no status restriction from this method.
    ''' </summary>
    Public Sub RefreshState_PurchaseOrderCreditLineGrid()
        Try
            With _cfg.Fields
                ' The state of the individual grid rows will make a difference
                ' to the state of the grid as a whole and also to columns that contain buttons...

                ' Grid Buttons
                Dim currentState = GetState()
                .PurchaseOrderCreditLineGrid.ControlPermissions.ResetState() ' The grid is a greedy control
                ' So setting the state permission type explicity overrides the modal permission type
                Fields.PurchaseOrderCreditLineGrid_Columns.EditPurchaseOrderCreditLineButton.ControlPermissions.ResetState()

                If currentState.OrderStatusID_Cancelled Then
                    Fields.PurchaseOrderCreditLineGrid_Columns.EditPurchaseOrderCreditLineButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                End If

                Fields.PurchaseOrderCreditLineGrid_Columns.EditPurchaseOrderCreditLineButton.ControlPermissions.ApplyPermissionType()

            End With
        Catch sdex As ScreenDataException
            _cfg.SetAbortAndClose(sdex.ErrorType, sdex.Message, sdex.ParameterText, sdex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Writes the row's validity into the hidden IsValid column, which
    ''' PurchaseOrderLineGrid_IsValid later scans. It then recalculates the line tab's modal
    ''' permissions. A Nothing row, for example after a removal leaves no current row, skips only
    ''' the write.
    ''' </summary>
    Public Sub PurchaseOrderLineGrid_GridChanged(sender As System.Object, row As GridRow)
        If row IsNot Nothing Then
            row.Value(Fields.PurchaseOrderLineGrid_Columns.COLUMN_ISVALID) = PurchaseOrderLineGrid_RowIsValid(row)
        End If

        PurchaseOrderLine_RefreshControlPermissions(UserInteractionType.Grid, _cfg.Fields.PurchaseOrderLineGrid.Name)
    End Sub

    Public Sub PurchaseOrderLineGrid_CellValueChanged(sender As System.Object, column As GridColumn, row As GridRow)
        With _cfg.Fields
            ' Built-in change handling runs first, so custom logic sees updated validity and
            ' permissions.
            PurchaseOrderLineGrid_GridChanged(sender, row)

            Try
                ' Custom cell logic returns a result object. A user error message is shown in a
                ' dialog, and exceptions are logged instead of passed on, so the hook never
                ' reaches this screen's abort path.
                _cfg.CustomMethodResult = _cfg.CustomMethods.PurchaseOrderLineGrid_CellValueChanged(sender, row, column)
                If _cfg.CustomMethodResult.HasUserErrorMessage() Then
                    MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserErrorMessage, False)
                End If
            Catch ex As Exception
                MainForm.LogCustomMethodException(ex)
            End Try
        End With
    End Sub

    Public Sub PurchaseOrderLineGrid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As Grids.GridRow)
        With _cfg.Fields
            ' Dispatches on the button's name string. A name with no matching Case is ignored.
            Select Case buttonName
                Case "PURCHASEORDERLINEGRID_EDITPURCHASEORDERLINEBUTTON"
                    ' A row without a stored id returns silently, so an added but unsaved line
                    ' cannot open the editor.
                    If row.Value(Fields.PurchaseOrderLineGrid_Columns.PurchaseOrderLineID) Is Nothing Then
                        Exit Sub ' This button is only enabled when data is committed to the DB
                    End If
                    ' Opens the line editor by id. Unlike the command bar editors, the refresh
                    ' below runs without checking whether this screen is dirty.
                    Dim result = App.MainForm.OpenDialog(GetType(Screens.PurchaseOrderLine.Editor.Configuration), New Screens.PurchaseOrderLine.Editor.SpawnParameters With {
                                .PurchaseOrderLineID = row.Value(Fields.PurchaseOrderLineGrid_Columns.PurchaseOrderLineID)})
                    If (result.Result <> Windows.Forms.DialogResult.Cancel OrElse result.HasRowVersionValidation) Then
                        _cfg.Refresh() ' Screen has been saved, or is dirty and saved from within the res3bar button
                    End If
                Case "PURCHASEORDERLINEGRID_DELETEBUTTON"
                    ' Reads CurrentRow(False) rather than the row argument. A row that was neither
                    ' added here nor given an id cannot be deleted and only shows a message.
                    If Not .PurchaseOrderLineGrid.CurrentRow(False).IsAdded AndAlso _
                        .PurchaseOrderLineGrid.CurrentRow(False).Value(Fields.PurchaseOrderLineGrid_Columns.PurchaseOrderLineID) Is Nothing Then
                        MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database", False)
                    Else

                        ' Added rows without an id, Nothing or DBNull, are removed outright.
                        ' Stored rows only toggle their IsDeleted flag, so a second click restores
                        ' them. For example, a saved line goes False to True to False across two
                        ' clicks, and the grid stays dirty.
                        If .PurchaseOrderLineGrid.CurrentRow(False).Value(Fields.PurchaseOrderLineGrid_Columns.PurchaseOrderLineID) Is Nothing OrElse _
                            .PurchaseOrderLineGrid.CurrentRow(False).Value(Fields.PurchaseOrderLineGrid_Columns.PurchaseOrderLineID) Is DBNull.Value Then
                            .PurchaseOrderLineGrid.DeleteCurrentRow()
                        Else
                            ' Set the IsDeleted state to show the 'delete line through'
                            .PurchaseOrderLineGrid.CurrentRow(False).Value(Fields.PurchaseOrderLineGrid_Columns.COLUMN_ISDELETED) = Not (.PurchaseOrderLineGrid.CurrentRow(False).Value(Fields.PurchaseOrderLineGrid_Columns.COLUMN_ISDELETED))
                        End If

                        ' Force refresh of row if there is a change
                        .PurchaseOrderLineGrid.RepaintCurrentRow()
                        ' Marking the grid dirty makes the following GridChanged call switch the
                        ' line tab to modal mode and enable save if the grid is valid. After an
                        ' outright removal, the row passed on may be Nothing, which GridChanged
                        ' tolerates.
                        .PurchaseOrderLineGrid.IsDirty = True

                        ' Grid has changed
                        PurchaseOrderLineGrid_GridChanged(.PurchaseOrderLineGrid, .PurchaseOrderLineGrid.CurrentRow(False))
                    End If
            End Select
        End With
    End Sub

    ''' <summary>
    ''' The credit line grid has only an edit button, with the same unsaved-row guard and the same
    ''' refresh rule as the order line edit.
    ''' </summary>
    Public Sub PurchaseOrderCreditLineGrid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As Grids.GridRow)
        With _cfg.Fields
            Select Case buttonName
                Case "PURCHASEORDERCREDITLINEGRID_EDITPURCHASEORDERCREDITLINEBUTTON"
                    If row.Value(Fields.PurchaseOrderCreditLineGrid_Columns.PurchaseOrderCreditLineID) Is Nothing Then
                        Exit Sub ' This button is only enabled when data is committed to the DB
                    End If
                    Dim result = App.MainForm.OpenDialog(GetType(Screens.PurchaseOrderCreditLine.Editor.Configuration), New Screens.PurchaseOrderCreditLine.Editor.SpawnParameters With {
                                .PurchaseOrderCreditLineID = row.Value(Fields.PurchaseOrderCreditLineGrid_Columns.PurchaseOrderCreditLineID)})
                    If (result.Result <> Windows.Forms.DialogResult.Cancel OrElse result.HasRowVersionValidation) Then
                        _cfg.Refresh() ' Screen has been saved, or is dirty and saved from within the res3bar button
                    End If
            End Select
        End With
    End Sub

    Friend Sub PurchaseOrderLineGrid_RowClick(sender As System.Object, column As GridColumn, row As GridRow)
        With _cfg.Fields
            ' Show the error message
            If (column.Equals(Fields.PurchaseOrderLineGrid_Columns.COLUMN_ERRORBUTTON) AndAlso _
                CBool(row.Value(Fields.PurchaseOrderLineGrid_Columns.COLUMN_ERRORFLAG))) Then
                ' An empty error text falls back to a generic message, so the user always sees a
                ' dialog after clicking a flagged icon.
                If (row.Value(Fields.PurchaseOrderLineGrid_Columns.COLUMN_ERRORTEXT) <> "") Then
                    MessageBoxHelper.ShowOK(CStr(row.Value(Fields.PurchaseOrderLineGrid_Columns.COLUMN_ERRORTEXT)), False)
                Else
                    MessageBoxHelper.ShowOK("The error message could not be retrieved", False)
                End If
            End If
        End With
    End Sub

    Friend Sub PurchaseOrderLineGrid_RowDoubleClick(sender As System.Object, row As GridRow)
        With _cfg.Fields
            ' Double-click behaves as the edit button when it is Enabled, or when it is ReadOnly
            ' while being neither a data action nor modal. On a cancelled or confirmed order the
            ' button is Disabled, so double-click does nothing.
            If (Fields.PurchaseOrderLineGrid_Columns.EditPurchaseOrderLineButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled OrElse _
                (Fields.PurchaseOrderLineGrid_Columns.EditPurchaseOrderLineButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadOnly AndAlso _
                 Not Fields.PurchaseOrderLineGrid_Columns.EditPurchaseOrderLineButton.IsDataAction AndAlso _
                 Not Fields.PurchaseOrderLineGrid_Columns.EditPurchaseOrderLineButton.ControlPermissions.IsModal)) Then
                PurchaseOrderLineGrid_ButtonClick(sender, "PURCHASEORDERLINEGRID_EDITPURCHASEORDERLINEBUTTON", row)
            End If
        End With
    End Sub

    Friend Sub PurchaseOrderCreditLineGrid_RowDoubleClick(sender As System.Object, row As GridRow)
        With _cfg.Fields
            ' Same double-click rule as order lines, applied to the credit line edit button.
            If (Fields.PurchaseOrderCreditLineGrid_Columns.EditPurchaseOrderCreditLineButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled OrElse _
                (Fields.PurchaseOrderCreditLineGrid_Columns.EditPurchaseOrderCreditLineButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadOnly AndAlso _
                 Not Fields.PurchaseOrderCreditLineGrid_Columns.EditPurchaseOrderCreditLineButton.IsDataAction AndAlso _
                 Not Fields.PurchaseOrderCreditLineGrid_Columns.EditPurchaseOrderCreditLineButton.ControlPermissions.IsModal)) Then
                PurchaseOrderCreditLineGrid_ButtonClick(sender, "PURCHASEORDERCREDITLINEGRID_EDITPURCHASEORDERCREDITLINEBUTTON", row)
            End If
        End With
    End Sub

    Public Sub StockAllocation_JobIDFilterComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)
        Try
            With _cfg.Fields
                ' The tally is raised only while the cache item is cleared, and any tab refresh
                ' triggered in that window returns early. The explicit refresh after the decrement
                ' then reloads once with the new filter.
                _cfg.TabFilterEventTally.Increment()
                StockAllocationGrid_DATA.CacheItem = Nothing
                _cfg.TabFilterEventTally.Decrement()

                ' Called through the configuration's BusinessLogic reference. The Try block also
                ' routes any failure from this tab refresh to the abort path.
                _cfg.BusinessLogic.RefreshGrids_StockAllocationTab(sender, e)
            End With
        Catch sdex As ScreenDataException
            _cfg.SetAbortAndClose(sdex.ErrorType, sdex.Message, sdex.ParameterText, sdex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    Public Sub StockAllocation_ProductIDFilterComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)
        Try
            With _cfg.Fields
                _cfg.TabFilterEventTally.Increment()
                ' Same pattern as the job filter: clear the stock allocation cache under the
                ' tally, then refresh the tab once.
                StockAllocationGrid_DATA.CacheItem = Nothing
                _cfg.TabFilterEventTally.Decrement()

                _cfg.BusinessLogic.RefreshGrids_StockAllocationTab(sender, e)
            End With
        Catch sdex As ScreenDataException
            _cfg.SetAbortAndClose(sdex.ErrorType, sdex.Message, sdex.ParameterText, sdex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    Public Sub PurchaseOrderLine_Delivery_DeliveryStatusIDFilterComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)
        Try
            With _cfg.Fields
                _cfg.TabFilterEventTally.Increment()
                ' Clears the delivery grid cache under the tally, then refreshes the delivery tab
                ' so the new status filter takes effect.
                PurchaseOrderLine_DeliveryGrid_DATA.CacheItem = Nothing
                _cfg.TabFilterEventTally.Decrement()

                _cfg.BusinessLogic.RefreshGrids_PurchaseOrderLine_DeliveryTab(sender, e)
            End With
        Catch sdex As ScreenDataException
            _cfg.SetAbortAndClose(sdex.ErrorType, sdex.Message, sdex.ParameterText, sdex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    Public Sub DeliveryExcVATTextBox_TextChanged(sender As System.Object, e As System.EventArgs)
        Try
            With _cfg.Fields
                ' Any edit marks the main binder dirty and recalculates main permissions. The
                ' first edit therefore switches the whole screen into modal mode and enables save
                ' if Main_IsValid holds.
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.Control)
            End With
        Catch sdex As ScreenDataException
            _cfg.SetAbortAndClose(sdex.ErrorType, sdex.Message, sdex.ParameterText, sdex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    Public Sub PrivateNotesTextBox_TextChanged(sender As System.Object, e As System.EventArgs)
        Try
            With _cfg.Fields
                ' Same dirty-and-recalculate handling as the delivery amount box, for the private
                ' notes field.
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.Control)
            End With
        Catch sdex As ScreenDataException
            _cfg.SetAbortAndClose(sdex.ErrorType, sdex.Message, sdex.ParameterText, sdex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    Public Sub PublicNotesTextBox_TextChanged(sender As System.Object, e As System.EventArgs)
        Try
            With _cfg.Fields
                ' Same dirty-and-recalculate handling for the public notes field.
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.Control)
            End With
        Catch sdex As ScreenDataException
            _cfg.SetAbortAndClose(sdex.ErrorType, sdex.Message, sdex.ParameterText, sdex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    Public Sub ScheduledDeliveryDateTimeDateTimePicker_ValueChanged(sender As System.Object, e As System.EventArgs)
        Try
            With _cfg.Fields
                ' A date change marks the screen dirty as well, so changing only the scheduled
                ' delivery date is enough to enable save.
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.Control)
            End With
        Catch sdex As ScreenDataException
            _cfg.SetAbortAndClose(sdex.ErrorType, sdex.Message, sdex.ParameterText, sdex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Records the modality last applied for the Main tab, so the costly window, menu and tab
    ''' changes below run only when dirtiness flips, not on every keystroke.
    ''' </summary>
    Dim _isMainModal As Boolean
    Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional gridName As String = Nothing)
        Dim addSuccess = True

        With _cfg.Fields
            ' IsValid
            Dim isMainDirty = _cfg.DataBinder.IsDirty
            ' addSuccess is always True here, so validity comes from Main_IsValid alone.
            Dim isMainValid = addSuccess And Main_IsValid()
            ' Modality
            If isMainDirty <> _isMainModal Then
                ' Switching to dirty makes the form modal, sets the left and top menus and other
                ' tabs ReadOnly, and disables other windows and the header buttons. Becoming clean
                ' sets all of them back to Enabled. For example, the first keystroke locks
                ' navigation, and a successful save or cancel reopens it.
                _isMainModal = isMainDirty
                App.MainForm.IsModal = isMainDirty
                Dim leftMenuModalPermissionType As PermissionType
                Dim nonActiveModalPermissionType As PermissionType
                If isMainDirty Then
                    leftMenuModalPermissionType = PermissionType.ReadOnly
                    nonActiveModalPermissionType = PermissionType.Disabled
                Else
                    leftMenuModalPermissionType = PermissionType.Enabled
                    nonActiveModalPermissionType = PermissionType.Enabled
                End If
                App.MainForm.SetNonActiveWindows(leftMenuModalPermissionType, nonActiveModalPermissionType)
                App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = leftMenuModalPermissionType
                App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = leftMenuModalPermissionType
                ' Main is excluded so the tab being edited stays usable while every other tab is
                ' locked.
                SetScreenTabModalPermissionType("Main", leftMenuModalPermissionType)
                .AddPurchaseOrderButton.ControlPermissions.ModalPermissionType = nonActiveModalPermissionType
                .CancelPurchaseOrderButton.ControlPermissions.ModalPermissionType = nonActiveModalPermissionType
                .PendingPurchaseOrderButton.ControlPermissions.ModalPermissionType = nonActiveModalPermissionType
                .EditPurchaseOrder_ProcessButton.ControlPermissions.ModalPermissionType = nonActiveModalPermissionType
            End If

            ' Save is enabled only when there are changes and the required fields are present. For
            ' example, a dirty screen with SupplierID Nothing leaves save disabled.
            If isMainDirty AndAlso isMainValid Then
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            End If
            ' Cancel stays enabled while dirty, and always for an unsaved new order, where
            ' CancelButton_Click closes the screen instead of reloading.
            If isMainDirty OrElse .PurchaseOrderID Is Nothing Then
                .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
                .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            End If

        End With
    End Sub

    Public Sub PurchaseOrderLine_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional gridName As String = Nothing)
        Dim addSuccess = True

        With _cfg.Fields
            ' IsValid
            Dim isPurchaseOrderLineDirty = _cfg.DataBinder.IsDirty Or _cfg.Fields.PurchaseOrderLineGrid.IsDirty
            Dim isPurchaseOrderLineValid = addSuccess And PurchaseOrderLineGrid_IsValid()
            ' Modality
            If isPurchaseOrderLineDirty <> _isPurchaseOrderLineModal Then
                _isPurchaseOrderLineModal = isPurchaseOrderLineDirty
                ' Uses its own modality flag, independent of _isMainModal. Besides the header
                ' buttons, it also sets the line tab's command buttons and the grid edit column.
                App.MainForm.IsModal = isPurchaseOrderLineDirty
                Dim leftMenuModalPermissionType As PermissionType
                Dim nonActiveModalPermissionType As PermissionType
                If isPurchaseOrderLineDirty Then
                    leftMenuModalPermissionType = PermissionType.ReadOnly
                    nonActiveModalPermissionType = PermissionType.Disabled
                Else
                    leftMenuModalPermissionType = PermissionType.Enabled
                    nonActiveModalPermissionType = PermissionType.Enabled
                End If
                App.MainForm.SetNonActiveWindows(leftMenuModalPermissionType, nonActiveModalPermissionType)
                App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = leftMenuModalPermissionType
                App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = leftMenuModalPermissionType
                SetScreenTabModalPermissionType("PurchaseOrderLine", leftMenuModalPermissionType)
                .AddPurchaseOrderButton.ControlPermissions.ModalPermissionType = nonActiveModalPermissionType
                .CancelPurchaseOrderButton.ControlPermissions.ModalPermissionType = nonActiveModalPermissionType
                .PendingPurchaseOrderButton.ControlPermissions.ModalPermissionType = nonActiveModalPermissionType
                .EditPurchaseOrder_ProcessButton.ControlPermissions.ModalPermissionType = nonActiveModalPermissionType
                .PurchaseOrderLine_AddPurchaseOrderLineButton.ControlPermissions.ModalPermissionType = nonActiveModalPermissionType
                .PurchaseOrderLine_AddProductButton.ControlPermissions.ModalPermissionType = nonActiveModalPermissionType
                .PurchaseOrderLine_UpdateSupplierPricesButton.ControlPermissions.ModalPermissionType = nonActiveModalPermissionType
                .PurchaseOrderLine_ViewSupplierProductButton.ControlPermissions.ModalPermissionType = nonActiveModalPermissionType
                ' The edit column takes the menu type, ReadOnly while dirty, rather than Disabled.
                ' The double-click rule treats ReadOnly differently from Disabled.
                Fields.PurchaseOrderLineGrid_Columns.EditPurchaseOrderLineButton.ControlPermissions.ModalPermissionType = leftMenuModalPermissionType
            End If

            If isPurchaseOrderLineDirty AndAlso isPurchaseOrderLineValid Then
                .PurchaseOrderLineSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
                .PurchaseOrderLineSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            End If
            If isPurchaseOrderLineDirty OrElse .PurchaseOrderID Is Nothing Then
                .PurchaseOrderLineCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
                .PurchaseOrderLineCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            End If
            ' Applies the grid's combined permission: the modal part set here and the state part
            ' set in RefreshState_PurchaseOrderLineGrid.
            .PurchaseOrderLineGrid.ApplyPermissionType()
        End With
    End Sub

    ''' <summary>
    ''' Sets the modal type on every screen tab except the named one. A name matching none of the
    ''' six tabs sets it on all six.
    ''' </summary>
    Friend Sub SetScreenTabModalPermissionType(excludeScreenTab As String, permissionType As PermissionType)
        With _cfg.Fields
            If excludeScreenTab <> "Main" Then
                .MainTab.ControlPermissions.ModalPermissionType = permissionType
            End If
            If excludeScreenTab <> "PurchaseOrderLine" Then
                .PurchaseOrderLineTab.ControlPermissions.ModalPermissionType = permissionType
            End If
            If excludeScreenTab <> "StockAllocation" Then
                .StockAllocationTab.ControlPermissions.ModalPermissionType = permissionType
            End If
            If excludeScreenTab <> "PurchaseOrderLine_Delivery" Then
                .PurchaseOrderLine_DeliveryTab.ControlPermissions.ModalPermissionType = permissionType
            End If
            If excludeScreenTab <> "PurchaseOrderCreditLine" Then
                .PurchaseOrderCreditLineTab.ControlPermissions.ModalPermissionType = permissionType
            End If
            If excludeScreenTab <> "Report" Then
                .ReportTab.ControlPermissions.ModalPermissionType = permissionType
            End If
        End With
    End Sub

    ''' <summary>
    ''' Checks five required values in turn and returns False at the first that is Nothing. Both
    ''' text box and picker values are read directly from the controls, not from bound fields.
    ''' </summary>
    Public Function Main_IsValid() As Boolean

        With _cfg.Fields

            ' Required fields
            If (.DeliveryLocationID Is Nothing) Then
                Return False
            End If
            If (.PurchaseByUID Is Nothing) Then
                Return False
            End If
            If (.SupplierID Is Nothing) Then
                Return False
            End If
            If (.DeliveryExcVATTextBox.Value Is Nothing) Then
                Return False
            End If
            If (.ScheduledDeliveryDateTimeDateTimePicker.Value Is Nothing) Then
                Return False
            End If

            ' All True
            Return True

        End With ' _cfg.Fields

    End Function

    Dim _isPurchaseOrderLineModal As Boolean

    ''' <summary>
    ''' A disabled grid or one without data counts as valid, so modality alone cannot disable save
    ''' for an empty grid.
    ''' </summary>
    Public Function PurchaseOrderLineGrid_IsValid() As Boolean
        With _cfg.Fields
            If .PurchaseOrderLineGrid.ControlPermissions.CurrentPermissionType = PermissionType.Disabled OrElse _
                .PurchaseOrderLineGrid.Data Is Nothing Then
                Return True
            End If

            ' Despite its name, validRows collects rows whose IsValid is not True. With Boolean?
            ' values, Not Nothing stays Nothing and Where drops it. For example, IsValid values
            ' True, False and Nothing match only the False row.
            Dim validRows = From row In .PurchaseOrderLineGrid.Data _
                Where Not row.Field(Of Boolean?)(Fields.PurchaseOrderLineGrid_Columns.COLUMN_ISVALID.ColumnName) _
                Select row

            ' With no flagged rows and a dirty grid whose current row is new, the uncommitted new
            ' row is validated directly, because its IsValid value may not be written yet.
            ' Otherwise the grid is valid exactly when no row is flagged.
            If Not validRows.Any() AndAlso .PurchaseOrderLineGrid.IsDirty AndAlso .PurchaseOrderLineGrid.IsCurrentRowNew Then
                Return PurchaseOrderLineGrid_RowIsValid( .PurchaseOrderLineGrid.CurrentRow(True))
            Else
                Return Not validRows.Any()
            End If
        End With

    End Function

    ''' <summary>
    ''' Rows marked deleted are exempt from checks. As written, both return paths yield True, so
    ''' every row is reported OK to save.
    ''' </summary>
    Public Function PurchaseOrderLineGrid_RowIsValid(row As GridRow) As Boolean
        With _cfg.Fields

            ' Do not check for validity if the row has been deleted
            If CBool(row.ValidationValue(Fields.PurchaseOrderLineGrid_Columns.COLUMN_ISDELETED)) Then
                Return True
            End If

            Return True  ' True = OK to save

        End With
    End Function

    Protected Function GetState() As State
        With _cfg.Fields
            ' The arguments are positional, so their order must match the State constructor. They
            ' are: new order, existing order, no line items, then one flag per order status, each
            ' an ExactMatch against that status's enum value.
            Return New State( _
                .PurchaseOrderID Is Nothing, _
                .PurchaseOrderID IsNot Nothing, _
                GeneralHelpers.ExactMatch(.HasLineItems, False), _
                GeneralHelpers.ExactMatch(.OrderStatusID, ZALRONOR.Common.DAL.Constants.Enums.OrderStatus.Cancelled), _
                GeneralHelpers.ExactMatch(.OrderStatusID, ZALRONOR.Common.DAL.Constants.Enums.OrderStatus.Confirmed), _
                GeneralHelpers.ExactMatch(.OrderStatusID, ZALRONOR.Common.DAL.Constants.Enums.OrderStatus.Delivered), _
                GeneralHelpers.ExactMatch(.OrderStatusID, ZALRONOR.Common.DAL.Constants.Enums.OrderStatus.Open), _
                GeneralHelpers.ExactMatch(.OrderStatusID, ZALRONOR.Common.DAL.Constants.Enums.OrderStatus.OverDelivered), _
                GeneralHelpers.ExactMatch(.OrderStatusID, ZALRONOR.Common.DAL.Constants.Enums.OrderStatus.PartiallyDelivered), _
                GeneralHelpers.ExactMatch(.OrderStatusID, ZALRONOR.Common.DAL.Constants.Enums.OrderStatus.Pending), _
                GeneralHelpers.ExactMatch(.OrderStatusID, ZALRONOR.Common.DAL.Constants.Enums.OrderStatus.Sent) _
                )

        End With
    End Function

    ''' <summary>
    ''' Rebuilds state permissions for tabs, the delivery date picker and the command buttons from
    ''' the status snapshot. Every control is reset first, then restrictions are added by status,
    ''' then everything is applied.
    ''' </summary>
    Public Sub RefreshState()
        Try

            ' Skipped while tab filters are refreshing, leaving permissions as they were until the
            ' next call.
            If (_cfg.IsScreenTabFilterRefreshInProgress) Then Exit Sub

            With _cfg.Fields
                Dim currentState = GetState()

                ' Every tab is reset whichever is selected. The selected-tab blocks below add the
                ' order line save button, which is reset only when that tab is showing.
                .MainTab.ControlPermissions.ResetState()
                .PurchaseOrderLineTab.ControlPermissions.ResetState()
                .StockAllocationTab.ControlPermissions.ResetState()
                .PurchaseOrderLine_DeliveryTab.ControlPermissions.ResetState()
                .PurchaseOrderCreditLineTab.ControlPermissions.ResetState()
                .ReportTab.ControlPermissions.ResetState()
                If .Tabs.SelectedTab = .PurchaseOrderLineTab.Name Then
                    .PurchaseOrderLineTab.ControlPermissions.ResetState()
                End If
                If .Tabs.SelectedTab = .PurchaseOrderLineTab.Name Then
                    .PurchaseOrderLineSaveButton.ControlPermissions.ResetState()
                End If
                If .Tabs.SelectedTab = .StockAllocationTab.Name Then
                    .StockAllocationTab.ControlPermissions.ResetState()
                End If
                If .Tabs.SelectedTab = .PurchaseOrderLine_DeliveryTab.Name Then
                    .PurchaseOrderLine_DeliveryTab.ControlPermissions.ResetState()
                End If
                If .Tabs.SelectedTab = .PurchaseOrderCreditLineTab.Name Then
                    .PurchaseOrderCreditLineTab.ControlPermissions.ResetState()
                End If
                If .Tabs.SelectedTab = .ReportTab.Name Then
                    .ReportTab.ControlPermissions.ResetState()
                End If
                .ScheduledDeliveryDateTimeDateTimePicker.ControlPermissions.ResetState()
                .AddPurchaseOrderButton.ControlPermissions.ResetState()
                .CancelPurchaseOrderButton.ControlPermissions.ResetState()
                .PendingPurchaseOrderButton.ControlPermissions.ResetState()
                .EditPurchaseOrder_ProcessButton.ControlPermissions.ResetState()
                .PurchaseOrderLine_AddPurchaseOrderLineButton.ControlPermissions.ResetState()
                .PurchaseOrderLine_AddProductButton.ControlPermissions.ResetState()
                .PurchaseOrderCreditLine_AddPurchaseOrderCreditLineButton.ControlPermissions.ResetState()

                ' The state of the individual grid rows will make a difference
                ' to the state of the grid as a whole and also to columns that contain buttons...

                If currentState.OrderStatusID_Cancelled Then
                    ' The scheduled date becomes read only for Cancelled, Delivered and
                    ' OverDelivered orders. Every other status leaves it at its reset state.
                    .ScheduledDeliveryDateTimeDateTimePicker.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                End If
                If currentState.OrderStatusID_Delivered Then
                    .ScheduledDeliveryDateTimeDateTimePicker.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                End If
                If currentState.OrderStatusID_OverDelivered Then
                    .ScheduledDeliveryDateTimeDateTimePicker.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                End If

                If currentState.Add Then
                    ' A new, unsaved order disables every tab except Main. If the user is on one
                    ' of them, the default tab is selected. The save button check that follows
                    ' then sees the tab after that switch.
                    .PurchaseOrderLineTab.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    If .Tabs.SelectedTab = .PurchaseOrderLineTab.Name Then
                        .Tabs.SelectDefaultTab(False)
                    End If
                    If .Tabs.SelectedTab = .PurchaseOrderLineTab.Name Then
                        .PurchaseOrderLineSaveButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                End If
                If currentState.Add Then
                    .StockAllocationTab.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    If .Tabs.SelectedTab = .StockAllocationTab.Name Then
                        .Tabs.SelectDefaultTab(False)
                    End If
                End If
                If currentState.Add Then
                    .PurchaseOrderLine_DeliveryTab.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    If .Tabs.SelectedTab = .PurchaseOrderLine_DeliveryTab.Name Then
                        .Tabs.SelectDefaultTab(False)
                    End If
                End If
                If currentState.Add Then
                    .PurchaseOrderCreditLineTab.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    If .Tabs.SelectedTab = .PurchaseOrderCreditLineTab.Name Then
                        .Tabs.SelectDefaultTab(False)
                    End If
                End If
                If currentState.Add Then
                    .ReportTab.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    If .Tabs.SelectedTab = .ReportTab.Name Then
                        .Tabs.SelectDefaultTab(False)
                    End If
                End If

                ' Cancelled disables stock allocation and deliveries but makes credit lines
                ' ReadOnly, so existing credits stay viewable.
                If currentState.OrderStatusID_Cancelled Then
                    .StockAllocationTab.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    If .Tabs.SelectedTab = .StockAllocationTab.Name Then
                        .Tabs.SelectDefaultTab(False)
                    End If
                End If
                If currentState.OrderStatusID_Cancelled Then
                    .PurchaseOrderLine_DeliveryTab.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    If .Tabs.SelectedTab = .PurchaseOrderLine_DeliveryTab.Name Then
                        .Tabs.SelectDefaultTab(False)
                    End If
                End If
                If currentState.OrderStatusID_Cancelled Then
                    .PurchaseOrderCreditLineTab.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                End If
                If currentState.OrderStatusID_Open Then
                    ' Open orders have the stock allocation, delivery and credit line tabs
                    ' disabled, with the same move to the default tab when one of them is
                    ' selected.
                    .StockAllocationTab.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    If .Tabs.SelectedTab = .StockAllocationTab.Name Then
                        .Tabs.SelectDefaultTab(False)
                    End If
                End If
                If currentState.OrderStatusID_Open Then
                    .PurchaseOrderLine_DeliveryTab.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    If .Tabs.SelectedTab = .PurchaseOrderLine_DeliveryTab.Name Then
                        .Tabs.SelectDefaultTab(False)
                    End If
                End If
                If currentState.OrderStatusID_Open Then
                    .PurchaseOrderCreditLineTab.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    If .Tabs.SelectedTab = .PurchaseOrderCreditLineTab.Name Then
                        .Tabs.SelectDefaultTab(False)
                    End If
                End If

                If currentState.Add Then
                    ' The cancel order button ends up enabled only for an existing order whose
                    ' status is Open or matches none of the listed statuses; every other listed
                    ' status disables it.
                    .AddPurchaseOrderButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                End If
                If currentState.Add Then
                    .CancelPurchaseOrderButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                End If
                If currentState.OrderStatusID_Cancelled Then
                    .CancelPurchaseOrderButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                End If
                If currentState.OrderStatusID_Confirmed Then
                    .CancelPurchaseOrderButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                End If
                If currentState.OrderStatusID_Delivered Then
                    .CancelPurchaseOrderButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                End If
                If currentState.OrderStatusID_OverDelivered Then
                    .CancelPurchaseOrderButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                End If
                If currentState.OrderStatusID_PartiallyDelivered Then
                    .CancelPurchaseOrderButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                End If
                If currentState.OrderStatusID_Pending Then
                    .CancelPurchaseOrderButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                End If
                If currentState.OrderStatusID_Sent Then
                    .CancelPurchaseOrderButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                End If
                If currentState.Add Then
                    ' The pending button is disabled for new orders, orders without lines, and
                    ' every status except Open and Pending. For example, an Open order with lines
                    ' can be set pending, and a Pending order can be reopened.
                    .PendingPurchaseOrderButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                End If
                If currentState.HasNoLineItems Then
                    .PendingPurchaseOrderButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                End If
                If currentState.OrderStatusID_Cancelled Then
                    .PendingPurchaseOrderButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                End If
                If currentState.OrderStatusID_Confirmed Then
                    .PendingPurchaseOrderButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                End If
                If currentState.OrderStatusID_Delivered Then
                    .PendingPurchaseOrderButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                End If
                If currentState.OrderStatusID_OverDelivered Then
                    .PendingPurchaseOrderButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                End If
                If currentState.OrderStatusID_PartiallyDelivered Then
                    .PendingPurchaseOrderButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                End If
                If currentState.OrderStatusID_Sent Then
                    .PendingPurchaseOrderButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                End If
                If currentState.Add Then
                    ' The processing editor is blocked for new, Cancelled and Open orders, so
                    ' processing is available only once an order has left Open.
                    .EditPurchaseOrder_ProcessButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                End If
                If currentState.OrderStatusID_Cancelled Then
                    .EditPurchaseOrder_ProcessButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                End If
                If currentState.OrderStatusID_Open Then
                    .EditPurchaseOrder_ProcessButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                End If
                If currentState.OrderStatusID_Cancelled Then
                    ' Adding lines or products is disabled for every status except Open, so an
                    ' order's lines can only be extended while it is Open.
                    .PurchaseOrderLine_AddPurchaseOrderLineButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                End If
                If currentState.OrderStatusID_Confirmed Then
                    .PurchaseOrderLine_AddPurchaseOrderLineButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                End If
                If currentState.OrderStatusID_Delivered Then
                    .PurchaseOrderLine_AddPurchaseOrderLineButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                End If
                If currentState.OrderStatusID_OverDelivered Then
                    .PurchaseOrderLine_AddPurchaseOrderLineButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                End If
                If currentState.OrderStatusID_PartiallyDelivered Then
                    .PurchaseOrderLine_AddPurchaseOrderLineButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                End If
                If currentState.OrderStatusID_Pending Then
                    .PurchaseOrderLine_AddPurchaseOrderLineButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                End If
                If currentState.OrderStatusID_Sent Then
                    .PurchaseOrderLine_AddPurchaseOrderLineButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                End If
                If currentState.OrderStatusID_Cancelled Then
                    .PurchaseOrderLine_AddProductButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                End If
                If currentState.OrderStatusID_Confirmed Then
                    .PurchaseOrderLine_AddProductButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                End If
                If currentState.OrderStatusID_Delivered Then
                    .PurchaseOrderLine_AddProductButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                End If
                If currentState.OrderStatusID_OverDelivered Then
                    .PurchaseOrderLine_AddProductButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                End If
                If currentState.OrderStatusID_PartiallyDelivered Then
                    .PurchaseOrderLine_AddProductButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                End If
                If currentState.OrderStatusID_Pending Then
                    .PurchaseOrderLine_AddProductButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                End If
                If currentState.OrderStatusID_Sent Then
                    .PurchaseOrderLine_AddProductButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                End If
                If currentState.OrderStatusID_Cancelled Then
                    ' Credit lines can be added for any status except Cancelled, including new
                    ' orders, whose credit tab is already disabled above.
                    .PurchaseOrderCreditLine_AddPurchaseOrderCreditLineButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                End If

                ' Apply 'the' rules

                .ScheduledDeliveryDateTimeDateTimePicker.ControlPermissions.ApplyPermissionType()
                ' Buttons and the date picker are applied first, then the tabs, only after every
                ' restriction has been set, so each control is applied once with its final state.
                .AddPurchaseOrderButton.ControlPermissions.ApplyPermissionType()
                .CancelPurchaseOrderButton.ControlPermissions.ApplyPermissionType()
                .PendingPurchaseOrderButton.ControlPermissions.ApplyPermissionType()
                .EditPurchaseOrder_ProcessButton.ControlPermissions.ApplyPermissionType()
                .PurchaseOrderLine_AddPurchaseOrderLineButton.ControlPermissions.ApplyPermissionType()
                .PurchaseOrderLine_AddProductButton.ControlPermissions.ApplyPermissionType()
                .PurchaseOrderCreditLine_AddPurchaseOrderCreditLineButton.ControlPermissions.ApplyPermissionType()

                .MainTab.ControlPermissions.ApplyPermissionType()
                .PurchaseOrderLineTab.ControlPermissions.ApplyPermissionType()
                .StockAllocationTab.ControlPermissions.ApplyPermissionType()
                .PurchaseOrderLine_DeliveryTab.ControlPermissions.ApplyPermissionType()
                .PurchaseOrderCreditLineTab.ControlPermissions.ApplyPermissionType()
                .ReportTab.ControlPermissions.ApplyPermissionType()

                ' The selected tab is applied once more, along with the order line save button
                ' when that tab is showing.
                If .Tabs.SelectedTab = .PurchaseOrderLineTab.Name Then
                    .PurchaseOrderLineTab.ControlPermissions.ApplyPermissionType()
                End If
                If .Tabs.SelectedTab = .PurchaseOrderLineTab.Name Then
                    .PurchaseOrderLineSaveButton.ControlPermissions.ApplyPermissionType()
                End If
                If .Tabs.SelectedTab = .StockAllocationTab.Name Then
                    .StockAllocationTab.ControlPermissions.ApplyPermissionType()
                End If
                If .Tabs.SelectedTab = .PurchaseOrderLine_DeliveryTab.Name Then
                    .PurchaseOrderLine_DeliveryTab.ControlPermissions.ApplyPermissionType()
                End If
                If .Tabs.SelectedTab = .PurchaseOrderCreditLineTab.Name Then
                    .PurchaseOrderCreditLineTab.ControlPermissions.ApplyPermissionType()
                End If
                If .Tabs.SelectedTab = .ReportTab.Name Then
                    .ReportTab.ControlPermissions.ApplyPermissionType()
                End If

            End With
        Catch sdex As ScreenDataException
            _cfg.SetAbortAndClose(sdex.ErrorType, sdex.Message, sdex.ParameterText, sdex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Pre-save, save, post-save, then refresh. The permission check also guards the keyboard path.
    ''' A False from Main_PreSave ends the handler silently and leaves the edits on screen.
    ''' </summary>
    Public Sub MainSaveButton_Click(sender As System.Object, e As System.EventArgs)
        Dim saveIsSuccess = True
        Dim gridSaved = True
        Dim postSaveIsSuccess As Boolean = False

        With _cfg.Fields

            If .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then

                '' Pre Save
                If Not _cfg.DataBinder.Main_PreSave() Then Exit Sub

                '' Save
                saveIsSuccess = _cfg.DataBinder.Main_Save()

                ' There are no data actions for this save, so there is nothing to add here

                '' Post Save
                If saveIsSuccess Then postSaveIsSuccess = True
                ' Post-save runs only after a successful save, and its Boolean result is not
                ' checked. So the refresh below still runs when a totals recalculation fails.
                If postSaveIsSuccess Then
                    _cfg.BusinessLogic.Main_PostSave()
                End If
                '' Refresh
                If saveIsSuccess And gridSaved Then
                    ' gridSaved is never changed in this handler, so the refresh depends only on
                    ' the save result. A failed save leaves the user's edits in place for
                    ' correction.
                    _cfg.Refresh()
                End If

            End If ' SaveButtonEnabled

        End With
    End Sub

    Public Sub PurchaseOrderLineSaveButton_Click(sender As System.Object, e As System.EventArgs)
        Dim saveIsSuccess = True
        Dim gridSaved = True
        Dim postSaveIsSuccess As Boolean = False

        With _cfg.Fields

            ' The line tab has no pre-save step. Both the grid save and its error message depend
            ' on the save button being Enabled.
            If .PurchaseOrderLineSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then

                ' No pre-save event

                '' Save
                If saveIsSuccess Then
                    ' The grid save result replaces gridSaved. A save where some rows fail returns
                    ' False and takes the partial path below.
                    If gridSaved Then gridSaved = _cfg.DataBinder.PurchaseOrderLineGrid_Save()

                    ' Grid Data Action Tasks
                    If .PurchaseOrderLineGrid.IsPartialSuccess Then postSaveIsSuccess = True

                    ' Grid Message
                    If .PurchaseOrderLineGrid.HasError Then
                        ' Builds the message from the grid's error count. For example, with two
                        ' failed rows the user reads "2 record(s) could not be saved", and the
                        ' message is cleared once there are no errors.
                        .PurchaseOrderLineGrid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .PurchaseOrderLineGrid.ErrorCount)
                    Else
                        .PurchaseOrderLineGrid.SaveErrorMessage = Nothing
                    End If

                End If

                '' Post Save
                If postSaveIsSuccess Then
                    ' Post-save totals run whenever the grid reports partial success, even when
                    ' other rows failed, so totals reflect the rows that did save.
                    _cfg.BusinessLogic.PurchaseOrderLine_PostSave()
                End If

                '' Refresh
                If saveIsSuccess And gridSaved Then
                    ' Full success reloads the whole screen. Otherwise only the grid is reloaded
                    ' and the error message is shown, so failed rows keep their red error icons
                    ' for review.
                    _cfg.Refresh()
                Else
                    ' Grids always save
                    If saveIsSuccess Then
                        _cfg.DataBinder.Refresh_PurchaseOrderLineGrid()

                        ' Grid Message
                        If .PurchaseOrderLineGrid.HasError Then
                            MessageBoxHelper.ShowOK(.PurchaseOrderLineGrid.SaveErrorMessage, False)
                        End If
                    End If
                End If

            End If ' SaveButtonEnabled

        End With
    End Sub

    Public Sub CancelButton_Click(sender As System.Object, e As System.EventArgs)
        With _cfg.Fields
            ' An existing order is simply reloaded, discarding edits. A new, unsaved order clears
            ' the dirty flag and recalculates permissions before closing, so the form's modal lock
            ' is lifted before the screen goes.
            If Not .PurchaseOrderID Is Nothing Then
                _cfg.Refresh()
            Else
                _cfg.DataBinder.IsDirty = False
                Main_RefreshControlPermissions(UserInteractionType.CancelButton)
                App.MainForm.CloseScreen(_cfg)
            End If
        End With
    End Sub

    Friend Sub PurchaseOrderLineGrid_Leave(sender As System.Object, e As System.EventArgs)
        With _cfg.Fields
            ' On leaving the grid, a new current row that fails validation is removed, so an
            ' incomplete row never stays behind unnoticed.
            If .PurchaseOrderLineGrid.CurrentRow(False) IsNot Nothing AndAlso .PurchaseOrderLineGrid.CurrentRow(False).IsNewRow Then
                If Not PurchaseOrderLineGrid_RowIsValid(.PurchaseOrderLineGrid.CurrentRow(True)) Then
                    .PurchaseOrderLineGrid.DeleteCurrentRow()
                End If
            End If
        End With
    End Sub

    Friend Sub ApplyTrafficLight()
        With _cfg.Fields
            ' Starts from the default text colour and the background for value 12, so an order
            ' without a traffic light value keeps that fallback.
            .OrderStatusNameTextBox.ForeColor = Nothing
            .OrderStatusNameTextBox.ReadOnlyBackColor = TrafficLightHelper.TrafficLightBGColour(12)
            If .PurchaseOrderID IsNot Nothing Then
                ' Colours come from the cached traffic light id only for an existing order with
                ' cached data and a non-null id. Both colours are derived from the same value.
                If GeneralHelpers.IsNotEmpty(SCREENDATA.CacheItem.Data) AndAlso SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.PurchaseOrder.Fields.TRAFFICLIGHTID, True) IsNot Nothing Then
                    .OrderStatusNameTextBox.ForeColor = TrafficLightHelper.TrafficLightFGColour(SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.PurchaseOrder.Fields.TRAFFICLIGHTID, True).Value)
                    .OrderStatusNameTextBox.ReadOnlyBackColor = TrafficLightHelper.TrafficLightBGColour(SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.PurchaseOrder.Fields.TRAFFICLIGHTID, True).Value)
                End If
            End If
            ' The permission is applied after the colours are set.
            .OrderStatusNameTextBox.ControlPermissions.ApplyPermissionType()
        End With
    End Sub

    Friend Sub ApplyTabCount()
        With _cfg.Fields
            Dim value As Integer? = .PurchaseOrderID
            If value IsNot Nothing Then
                ' Captions take counts from the cached order record. Deliveries reuses the order
                ' line count. A Nothing count concatenates as empty text, giving for example
                ' "Stock Allocation ()". The tab name keys must match the names the tab control
                ' uses.
                .Tabs.SetCaption("PurchaseOrderLine", "Purchase Order Lines (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.PurchaseOrder.Fields.PURCHASEORDERLINECOUNT, True) & ")")
                .Tabs.SetCaption("StockAllocation", "Stock Allocation (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.PurchaseOrder.Fields.STOCKALLOCATIONCOUNT, True) & ")")
                .Tabs.SetCaption("PurchaseOrderLine_Delivery", "Deliveries (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.PurchaseOrder.Fields.PURCHASEORDERLINECOUNT, True) & ")")
                .Tabs.SetCaption("PurchaseOrderCreditLine", "Credit Requests (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.PurchaseOrder.Fields.PURCHASEORDERCREDITLINECOUNT, True) & ")")
            Else
                .Tabs.SetCaption("PurchaseOrderLine", "Purchase Order Lines")
                .Tabs.SetCaption("StockAllocation", "Stock Allocation")
                .Tabs.SetCaption("PurchaseOrderLine_Delivery", "Deliveries")
                .Tabs.SetCaption("PurchaseOrderCreditLine", "Credit Requests")
            End If
        End With
    End Sub

    ''' <summary>
    ''' Asks for confirmation, then runs the cancel procedure and a totals recalculation. The
    ''' recalculation runs even if cancelling failed. Each failure logs non-validation errors and
    ''' shows the user message, the screen always reloads, and any failure returns False.
    ''' </summary>
    Friend Function CancelPurchaseOrder() As Boolean
        With _cfg.Fields
            Dim msg As String = "Are you sure you want to cancel this Purchase?"
            If Not String.IsNullOrEmpty(msg) AndAlso MessageBoxHelper.ShowYesNo(msg, False) = DialogResult.No Then
                Return False
            End If

            Dim purchaseOrder_CancelResult As ProcResult
            Dim overallSuccess = True

            purchaseOrder_CancelResult = RENNONOR.DataLayer.PurchaseOrder_Cancel.Execute(.PurchaseOrderID)
            If Not purchaseOrder_CancelResult.Success Then
                overallSuccess = False
                If purchaseOrder_CancelResult.IsNotValidation Then
                    MainForm.LogScreenProcResultError(purchaseOrder_CancelResult)
                End If
                MessageBoxHelper.ShowOK(purchaseOrder_CancelResult.UserErrorMessage, False)
            End If

            ' The same result variable is reused for the totals call, so only the returned
            ' overallSuccess reflects both steps.
            purchaseOrder_CancelResult = RENNONOR.DataLayer.PurchaseOrder_CalcTotals.Execute(.PurchaseOrderID)
            If Not purchaseOrder_CancelResult.Success Then
                overallSuccess = False
                If purchaseOrder_CancelResult.IsNotValidation Then
                    MainForm.LogScreenProcResultError(purchaseOrder_CancelResult)
                End If
                MessageBoxHelper.ShowOK(purchaseOrder_CancelResult.UserErrorMessage, False)
            End If

            _cfg.Refresh()

            Return overallSuccess
        End With
    End Function

    Friend Function Main_PostSave() As Boolean
        With _cfg.Fields
            Dim overallSuccess As Boolean

            ' A saved main record should always have an id by now. If it does not, the user is
            ' told and totals are not recalculated.
            If .PurchaseOrderID Is Nothing Then
                MessageBoxHelper.ShowOK("Post Save Field PurchaseOrderID is NULL", False)
                Return False
            End If

            ' Perform Data Action
            overallSuccess = True

            ' Recalculates the order's totals after the main record is saved. A failure is logged
            ' unless it is a validation failure, and is always shown to the user.
            Dim purchaseOrder_CalcTotalsResult = RENNONOR.DataLayer.PurchaseOrder_CalcTotals.Execute(.PurchaseOrderID)
            If Not purchaseOrder_CalcTotalsResult.Success Then
                overallSuccess = False
                If purchaseOrder_CalcTotalsResult.IsNotValidation Then
                    MainForm.LogScreenProcResultError(purchaseOrder_CalcTotalsResult)
                End If
                MessageBoxHelper.ShowOK(purchaseOrder_CalcTotalsResult.UserErrorMessage, False)
            End If

            Return overallSuccess
        End With
    End Function

    Friend Function PendingPurchaseOrder() As Boolean
        With _cfg.Fields
            Dim result As ProcResult
            Dim overallSuccess As Boolean

            ' Perform Data Action
            overallSuccess = True

            ' Both checks run in turn against the flags in Fields: not pending calls the pending
            ' procedure, pending calls the reopen procedure. Totals are recalculated afterwards in
            ' either case, and the screen always reloads.
            If .IsNotPending Then
                result = RENNONOR.DataLayer.PurchaseOrder_Pending.Execute(.PurchaseOrderID)
                If Not result.Success Then
                    overallSuccess = False
                    If result.IsNotValidation Then
                        MainForm.LogScreenProcResultError(result)
                    End If
                    MessageBoxHelper.ShowOK(result.UserErrorMessage, False)
                End If
            End If

            If .IsPending Then
                result = RENNONOR.DataLayer.PurchaseOrder_ReOpen.Execute(.PurchaseOrderID)
                If Not result.Success Then
                    overallSuccess = False
                    If result.IsNotValidation Then
                        MainForm.LogScreenProcResultError(result)
                    End If
                    MessageBoxHelper.ShowOK(result.UserErrorMessage, False)
                End If
            End If

            ' Secondary Post Save
            Dim purchaseOrder_CalcTotalsResult = RENNONOR.DataLayer.PurchaseOrder_CalcTotals.Execute(.PurchaseOrderID)
            If Not purchaseOrder_CalcTotalsResult.Success Then
                overallSuccess = False
                If purchaseOrder_CalcTotalsResult.IsNotValidation Then
                    MainForm.LogScreenProcResultError(purchaseOrder_CalcTotalsResult)
                End If
                MessageBoxHelper.ShowOK(purchaseOrder_CalcTotalsResult.UserErrorMessage, False)
            End If

            _cfg.Refresh()

            Return overallSuccess
        End With
    End Function

    Friend Function PurchaseOrderLine_PostSave() As Boolean
        With _cfg.Fields
            Dim overallSuccess As Boolean

            ' Perform Data Action
            ' No specific processing for data actions or success

            ' Secondary Post Save
            overallSuccess = True

            ' Line totals are recalculated before order totals, so the order total is built from
            ' updated lines. The second call still runs when the first fails.
            Dim purchaseOrderLine_CalcTotalsResult = RENNONOR.DataLayer.PurchaseOrderLine_CalcTotals.Execute(.PurchaseOrderID)
            If Not purchaseOrderLine_CalcTotalsResult.Success Then
                overallSuccess = False
                If purchaseOrderLine_CalcTotalsResult.IsNotValidation Then
                    MainForm.LogScreenProcResultError(purchaseOrderLine_CalcTotalsResult)
                End If
                MessageBoxHelper.ShowOK(purchaseOrderLine_CalcTotalsResult.UserErrorMessage, False)
            End If

            Dim purchaseOrder_CalcTotalsResult = RENNONOR.DataLayer.PurchaseOrder_CalcTotals.Execute(.PurchaseOrderID)
            If Not purchaseOrder_CalcTotalsResult.Success Then
                overallSuccess = False
                If purchaseOrder_CalcTotalsResult.IsNotValidation Then
                    MainForm.LogScreenProcResultError(purchaseOrder_CalcTotalsResult)
                End If
                MessageBoxHelper.ShowOK(purchaseOrder_CalcTotalsResult.UserErrorMessage, False)
            End If

            Return overallSuccess
        End With
    End Function

    ''' <summary>
    ''' After confirmation, one batch procedure call for this order sets supplier prices to match
    ''' the order's prices. The screen then reloads whatever the outcome, and False reports a
    ''' cancelled prompt or a failed call.
    ''' </summary>
    Friend Function PurchaseOrderLine_UpdateSupplierPrices() As Boolean
        With _cfg.Fields
            Dim msg As String = "This action will update Supplier Prices, setting them to match the prices on this PO. Are you sure you want to update Supplier Prices?"
            If Not String.IsNullOrEmpty(msg) AndAlso MessageBoxHelper.ShowYesNo(msg, False) = DialogResult.No Then
                Return False
            End If

            Dim supplierproduct_batchpriceResult As ProcResult
            Dim overallSuccess As Boolean

            overallSuccess = True
            supplierproduct_batchpriceResult = RENNONOR.DataLayer.SupplierProduct_BatchPrice.Execute(.PurchaseOrderID)
            If Not supplierproduct_batchpriceResult.Success Then
                overallSuccess = False
                If supplierproduct_batchpriceResult.IsNotValidation Then
                    MainForm.LogScreenProcResultError(supplierproduct_batchpriceResult)
                End If
                MessageBoxHelper.ShowOK(supplierproduct_batchpriceResult.UserErrorMessage, False)
            End If

            _cfg.Refresh()

            Return overallSuccess
        End With
    End Function

End Class
End Namespace
