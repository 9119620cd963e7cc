' Handles the user actions and permission rules of a details screen for a return-to-stock
' production list and its grid of items. Every member works through the Configuration passed to
' the constructor: it reads controls from Fields, loads and saves through DataBinder, and reloads
' the whole screen with Refresh. Permissions are set in layers. RefreshState and the grid's
' RefreshState set state permissions from GetState, and Main_RefreshControlPermissions sets modal
' permissions that lock other windows, menus and tabs while edits are pending. Grid edits pass
' through GridChanged, which stores each row's validity in a hidden column that the save button
' depends on. Confirm and discard call data-layer procedures keyed by ProductionListID, then
' refresh or close the screen.
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Structures
Imports ZALRONOR.Main.Screens.Stock_Movement.List
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports System.Windows.Forms.VisualStyles

Namespace ReturnToStockList.Details
    Public Class BusinessLogic

        ''' <summary>
        ''' Shared screen context that every handler reads and writes: fields, data binder,
        ''' initialisation and filter flags, and the abort state.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Only stores the configuration, so the screen's fields and binder must already be
        ''' reachable through it before any handler runs.
        ''' </summary>
        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Any tab switch triggers a full screen refresh, so state and modal permissions are
        ''' recomputed for the newly selected tab.
        ''' </summary>
        Friend Sub TabChanged(sender As System.Object, e As System.EventArgs)
            _cfg.Refresh()
        End Sub

        ''' <summary>
        ''' Opens the stock movement list filtered to this screen's ProductionListNo, with IsCurrent
        ''' set to True in the spawn parameters.
        ''' </summary>
        Public Sub VIEWSTOCK_MOVEMENTBUTTON_Click(sender As System.Object, e As System.EventArgs)
            Dim screenFields = _cfg.Fields
            App.MainForm.OpenScreen(GetType(Stock_Movement.List.Configuration), (New Stock_Movement.List.SpawnParameters With {.IsCurrent = True, .ProductionListNo = _cfg.Fields.ProductionListNo}), False)
        End Sub

        ''' <summary>
        ''' Opens the job product details for the ClientID and JobID held in this screen's fields.
        ''' </summary>
        Public Sub VIEWJOBPRODUCTBUTTON_Click(sender As System.Object, e As System.EventArgs)
            Dim screenFields = _cfg.Fields
            App.MainForm.OpenScreen(GetType(JobProduct.Details.Configuration), (New JobProduct.Details.SpawnParameters With {.ClientID = _cfg.Fields.ClientID, .JobID = _cfg.Fields.JobID}), False)
        End Sub

        ''' <summary>
        ''' Dispatches through the configuration's BusinessLogic, where the confirmation prompt and
        ''' the data-layer calls happen.
        ''' </summary>
        Public Sub ConfirmStockReturnButton_Click(sender As System.Object, e As System.EventArgs)
            Dim screenFields = _cfg.Fields
            _cfg.BusinessLogic.ConfirmStockReturn()
        End Sub

        Public Sub DiscardStockReturnButton_Click(sender As System.Object, e As System.EventArgs)
            Dim screenFields = _cfg.Fields
            _cfg.BusinessLogic.DiscardStockReturn()
        End Sub

        ''' <summary>
        ''' Keyboard shortcuts. F12, F11 and F4 only move focus or highlight a button, while the Alt
        ''' combinations also run the matching handler. Because VB's = binds tighter than And, each
        ''' Alt test reads as e.Alt And (KeyCode = key).
        ''' </summary>
        Public Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)

            With _cfg

                ' F12 selects the save button without saving, and only on the Main tab.
                If e.KeyCode = Keys.F12 Then
                    If .Fields.Tabs.SelectedTab = "Main" Then
                        _cfg.Fields.MainSaveButton.Select()
                    End If

                ElseIf e.Alt And e.KeyCode = Keys.S Then
                    ' Alt+S runs the save handler only when the save button is currently enabled
                    ' and the Main tab is showing. A disabled button makes the shortcut do
                    ' nothing.
                    If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso
                            .Fields.Tabs.SelectedTab = "Main" Then
                        .Fields.MainSaveButton.Select()
                        .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                    End If

                ElseIf e.KeyCode = Keys.F11 Then
                    If .Fields.Tabs.SelectedTab = "Main" Then
                        _cfg.Fields.MainCancelButton.Select()
                    End If

                ElseIf e.Alt And e.KeyCode = Keys.C Then
                    If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso
                        .Fields.Tabs.SelectedTab = "Main" Then
                        .Fields.MainCancelButton.Select()
                        .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If

                ElseIf e.KeyCode = Keys.F4 Then
                    ' F4 highlights whichever filter button applies. A zero-width expanded filter
                    ' column means the panel is collapsed, so the expand button is highlighted;
                    ' otherwise the collapse button is.
                    If App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                        _cfg.Fields.FilterPanelExpandButton.Highlight()
                    Else
                        _cfg.Fields.FilterPanelCollapseButton.Highlight()
                    End If

                ElseIf e.Alt And e.KeyCode = Keys.F Then
                    ' Alt+F and Alt+L mirror the filter and clear buttons and respect their
                    ' current permission, so the shortcuts stay blocked while those buttons are
                    ' disabled.
                    If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                        .Fields.FilterPanelFilterButton.Select()
                        .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                    End If

                ElseIf e.Alt And e.KeyCode = Keys.L Then
                    If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                        .Fields.FilterPanelClearButton.Select()
                        .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                    End If
                End If
            End With
        End Sub

        ''' <summary>
        ''' Prepares the Main tab grid in three steps: initialise it on first use, apply its state
        ''' permissions, then reload its data only when needed.
        ''' </summary>
        Public Sub RefreshGrids_MainTab(sender As System.Object, e As System.EventArgs)

            ' Initialisation happens once. Later calls skip it and reuse the existing grid.
            If _cfg.Fields.ProductionListItem_ReturnToStockGrid.IsInitialised = False Then
                _cfg.Fields.ProductionListItem_ReturnToStockGrid.Initialise()
            End If
            _cfg.BusinessLogic.RefreshState_ProductionListItem_ReturnToStockGrid()
            ' Data is reloaded when the screen has not finished initialising, when the grid has
            ' pending edits, or when the cached grid data is no longer valid. Otherwise the grid
            ' keeps its current rows.
            If Not _cfg.IsInitialised OrElse _cfg.Fields.ProductionListItem_ReturnToStockGrid.IsDirty OrElse Not ProductionListItem_ReturnToStockGrid_DATA.IsValid() Then
                _cfg.DataBinder.Refresh_ProductionListItem_ReturnToStockGrid()
            End If


        End Sub

        ''' <summary>
        ''' Sets state permissions for the grid and its editable columns. The grid's own state
        ''' permission is set here, but it is applied later in Main_RefreshControlPermissions; only
        ''' the columns are applied in this method.
        ''' </summary>
        Public Sub RefreshState_ProductionListItem_ReturnToStockGrid()

            Try

                With _cfg.Fields

                    ' State is derived fresh from the current field values each call, so the
                    ' permissions follow the latest ProductionListID and IsUnconfirmed.
                    Dim state = GetState()

                    ' Set ControlPermition to its default state permissions
                    .ProductionListItem_ReturnToStockGrid.ControlPermissions.ResetState()

                    ' Set RowPermission to its default state permissions
                    Fields.ProductionListItem_ReturnToStockGrid_Columns.DeleteButton.ControlPermissions.ResetState()
                    ' Each column is reset before any rule runs, so a read-only or disabled
                    ' setting from an earlier state does not carry over after the state changes.
                    Fields.ProductionListItem_ReturnToStockGrid_Columns.ActualItemQty.ControlPermissions.ResetState()
                    Fields.ProductionListItem_ReturnToStockGrid_Columns.StockLocationID.ControlPermissions.ResetState()


                    ' Set ControlPermission based on business rules
                    If state.IsNotUnconfirmed Then
                        ' The same IsNotUnconfirmed condition locks the grid, makes quantity and
                        ' stock location read-only, and disables the delete button. In any other
                        ' state all of them keep their reset defaults.
                        .ProductionListItem_ReturnToStockGrid.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If

                    ' Set RowPermission based on business rules
                    If state.IsNotUnconfirmed Then
                        Fields.ProductionListItem_ReturnToStockGrid_Columns.ActualItemQty.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If
                    If state.IsNotUnconfirmed Then
                        Fields.ProductionListItem_ReturnToStockGrid_Columns.StockLocationID.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If
                    If state.IsNotUnconfirmed Then
                        Fields.ProductionListItem_ReturnToStockGrid_Columns.DeleteButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If


                    ' Applying only after all rules have run means each column gets the combined
                    ' result of its reset and rule in one pass.
                    Fields.ProductionListItem_ReturnToStockGrid_Columns.DeleteButton.ControlPermissions.ApplyPermissionType()
                    Fields.ProductionListItem_ReturnToStockGrid_Columns.ActualItemQty.ControlPermissions.ApplyPermissionType()
                    Fields.ProductionListItem_ReturnToStockGrid_Columns.StockLocationID.ControlPermissions.ApplyPermissionType()
                End With

            Catch ex As ScreenDataException

                ' ScreenDataException already carries its own error type, parameter text and user
                ' message, so they are passed through unchanged.
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                ' Any other exception is recorded as an unhandled screen error, with the stack
                ' trace as parameter text and no user message.
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)

            Finally

                ' The Finally block checks the abort flag whether or not this call set it, and
                ' reports a critical screen error naming this method.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\ReturnToStockList\ReturnToStockList.Details\BusinessLogic.vb", "RefreshState_ProductionListItem_ReturnToStockGrid")
                End If

            End Try

        End Sub

        ''' <summary>
        ''' Called after any edit to a grid row. It writes the row's validity into the hidden
        ''' IsValid column and then re-evaluates modal, save and cancel permissions.
        ''' </summary>
        Public Sub ProductionListItem_ReturnToStockGrid_GridChanged(sender As System.Object, row As RalnoRo.WinForms.Controls.Grids.GridRow)

            ' A Nothing row, for example when no row is current after a delete, skips validation
            ' but still refreshes permissions.
            If row IsNot Nothing Then
                ' Set isValid value for the row
                row.Value(Fields.ProductionListItem_ReturnToStockGrid_Columns.COLUMN_ISVALID) = ProductionListItem_ReturnToStockGrid_RowIsValid(row)
            End If
            ' GridChange leaves the grid's own modal permission untouched; only the shared modal,
            ' save and cancel rules are recomputed.
            Me.Main_RefreshControlPermissions(UserInteractionType.GridChange, _cfg.Fields.ProductionListItem_ReturnToStockGrid.Name)

        End Sub

        ''' <summary>
        ''' Handles buttons inside grid rows. Only the delete button is recognised, and any other
        ''' button name falls through the Select Case without effect.
        ''' </summary>
        Public Sub ProductionListItem_ReturnToStockGrid_ButtonClick(sender As System.Object, buttonName As System.String, row As RalnoRo.WinForms.Controls.Grids.GridRow)

            With _cfg.Fields

                Select Case buttonName

                    ' Deletion has three outcomes. A row that is not Added and has no
                    ' ProductionListItemID is refused. A row whose ID is Nothing or DBNull is
                    ' removed outright. A row with an ID only has its IsDeleted flag toggled, so
                    ' the removal is left for the save.
                    Case "PRODUCTIONLISTITEM_RETURNTOSTOCKGRID_DELETEBUTTON"

                        ' If the current row is new and it isn't Added or it has no ProductionListItem (not in database) then simply remove it.
                        If Not .ProductionListItem_ReturnToStockGrid.CurrentRow(False).IsAdded AndAlso .ProductionListItem_ReturnToStockGrid.CurrentRow(False).Value(Fields.ProductionListItem_ReturnToStockGrid_Columns.ProductionListItemID) Is Nothing Then
                            ' Exit Sub here also skips the repaint, dirty flag and revalidation
                            ' below, so a refused delete leaves the grid unchanged.
                            MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database", False)
                            Exit Sub
                        ElseIf .ProductionListItem_ReturnToStockGrid.CurrentRow(False).Value(Fields.ProductionListItem_ReturnToStockGrid_Columns.ProductionListItemID) Is Nothing OrElse
                                .ProductionListItem_ReturnToStockGrid.CurrentRow(False).Value(Fields.ProductionListItem_ReturnToStockGrid_Columns.ProductionListItemID) Is DBNull.Value Then
                            ' This branch is reached by an Added row with no ID, or by any row
                            ' whose ID is DBNull.
                            .ProductionListItem_ReturnToStockGrid.DeleteCurrentRow()
                        Else
                            ' Toggling means a second click on the same row restores it, since
                            ' IsDeleted goes True, then False.
                            .ProductionListItem_ReturnToStockGrid.CurrentRow(False).Value(Fields.ProductionListItem_ReturnToStockGrid_Columns.COLUMN_ISDELETED) = Not .ProductionListItem_ReturnToStockGrid.CurrentRow(False).Value(Fields.ProductionListItem_ReturnToStockGrid_Columns.COLUMN_ISDELETED)
                        End If

                        ' Repainting lets the toggled IsDeleted flag show at once. The grid is
                        ' then marked dirty so the modal lock and the save button react.
                        .ProductionListItem_ReturnToStockGrid.RepaintCurrentRow()
                        .ProductionListItem_ReturnToStockGrid.IsDirty = True

                        ' Revalidates whatever row is current after the delete. A deleted-flag row
                        ' counts as valid in RowIsValid.
                        ProductionListItem_ReturnToStockGrid_GridChanged(.ProductionListItem_ReturnToStockGrid, .ProductionListItem_ReturnToStockGrid.CurrentRow(False))

                End Select

            End With

        End Sub

        ''' <summary>
        ''' Shows a row's stored error text when its error button is clicked, and only if the row's
        ''' error flag is set. Clicks on other columns do nothing.
        ''' </summary>
        Friend Sub ProductionListItem_ReturnToStockGrid_RowClick(sender As System.Object, column As GridColumn, row As GridRow)

            With _cfg.Fields

                If column.Equals(Fields.ProductionListItem_ReturnToStockGrid_Columns.COLUMN_ERRORBUTTON) AndAlso CType(row.Value(Fields.ProductionListItem_ReturnToStockGrid_Columns.COLUMN_ERRORFLAG), Boolean) Then
                    ' Empty error text falls back to a generic message rather than showing a blank
                    ' box.
                    If row.Value(Fields.ProductionListItem_ReturnToStockGrid_Columns.COLUMN_ERRORTEXT) <> "" Then
                        MessageBoxHelper.ShowOK(CType(row.Value(Fields.ProductionListItem_ReturnToStockGrid_Columns.COLUMN_ERRORTEXT), String), False)
                    Else
                        MessageBoxHelper.ShowOK("The error message could not be retrieved", False)
                    End If
                End If

            End With

        End Sub

        ''' <summary>
        ''' Dropping the cached grid data before Refresh forces the grid to reload with the current
        ''' filter values.
        ''' </summary>
        Public Sub FilterButton_Click(sender As System.Object, e As System.EventArgs)

            With _cfg.Fields
                ' Clearing the cache makes ProductionListItem_ReturnToStockGrid_DATA.IsValid
                ' checks in RefreshGrids_MainTab trigger a reload.
                ProductionListItem_ReturnToStockGrid_DATA.CacheItem = Nothing
                _cfg.IsFilterButtonClicked = True
                _cfg.Refresh()
            End With

        End Sub

        ''' <summary>
        ''' Resets the filters to empty and reloads. The spawn parameters are replaced with a blank
        ''' instance as well, so values the screen was opened with no longer apply.
        ''' </summary>
        Public Sub ClearFilterButton_Click(sender As System.Object, e As System.EventArgs)

            With _cfg.Fields
                ProductionListItem_ReturnToStockGrid_DATA.CacheItem = Nothing
                ' The cache is dropped before the parameters and controls change, so the following
                ' Refresh cannot reuse rows loaded under the old filter.
                _cfg.SpawnParameters = New SpawnParameters
                ' Set Filter permission properties
                .ProductTypeIDFilterComboBox.SelectedValue = Nothing
                ' IsFilterButtonClicked is set False before Refresh, unlike FilterButton_Click,
                ' which sets it True.
                .DBSearchTextFilterTextBox.Value = Nothing

                _cfg.IsFilterButtonClicked = False
                _cfg.Refresh()
            End With

        End Sub

        ''' <summary>
        ''' After collapsing, focus moves to the first control of the content panel so keyboard
        ''' input is not left on the hidden filter panel.
        ''' </summary>
        Public Sub CollapseFilterButton_Click(sender As System.Object, e As System.EventArgs)
            App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
            _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing), System.Windows.Forms.TableLayoutPanel).Controls.Item(0), True)
        End Sub

        ''' <summary>
        ''' After expanding, focus goes to the first filter control.
        ''' </summary>
        Public Sub ExpandFilterButton_Click(sender As System.Object, e As System.EventArgs)
            App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
            _cfg.SelectFirstFilter()
        End Sub

        ''' <summary>
        ''' Any filter change enables the Filter button only while the binder reports the filters
        ''' valid. It also discards cached data and, once the screen is initialised, hides the
        ''' content so stale results are not shown against the new filter.
        ''' </summary>
        Public Sub ProductTypeIDFilterComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)

            Try

                With _cfg.Fields

                    ' This sets the modal layer of the button's permission, which
                    ' Main_RefreshControlPermissions also writes, so the later of the two calls
                    ' decides the value.
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    ProductionListItem_ReturnToStockGrid_DATA.CacheItem = Nothing

                    ' During initial loading, IsInitialised is False and the content panel stays
                    ' visible. This lets filter values set at startup avoid hiding the first
                    ' results.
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

                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\ReturnToStockList\ReturnToStockList.Details\BusinessLogic.vb", "ProductTypeIDFilterComboBox_SelectedValueChanged")
                End If

            End Try

        End Sub

        ''' <summary>
        ''' Same rules as the product type combo box: validate filters, drop the cache and, after
        ''' initialisation, hide the content until Filter is pressed again.
        ''' </summary>
        Public Sub DBSearchTextFilterTextBox_TextChanged(sender As System.Object, e As System.EventArgs)

            Try

                With _cfg.Fields

                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    ProductionListItem_ReturnToStockGrid_DATA.CacheItem = Nothing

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

                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\ReturnToStockList\ReturnToStockList.Details\BusinessLogic.vb", "DBSearchTextFilterTextBox_TextChanged")
                End If

            End Try

        End Sub

        ''' <summary>
        ''' Last modal state applied. Comparing against it lets the expensive modal block run only
        ''' when the dirty state flips, not on every edit.
        ''' </summary>
        Private _isCurrentlyDirtyOrModal As Boolean
        ''' <summary>
        ''' Recomputes modal and button permissions. The modal block runs only on a transition of
        ''' the dirty state, while the save, cancel and grid permissions are recomputed on every
        ''' call. Example: the first grid edit turns isDirtyOrModal from False to True. The main
        ''' form then becomes modal, menus, the Report tab and the filter controls become read-only,
        ''' and the action buttons are disabled. Further edits skip that block until both dirty
        ''' flags are False again.
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)
            Dim isValid = True

            Dim isDirtyOrModal As Boolean
            Dim windowModalPermissionType As PermissionType
            Dim lowerScreenPermissionType As PermissionType

            With _cfg.Fields
                ' Do we need to refresh modal rules

                isDirtyOrModal = _cfg.DataBinder.IsDirty Or _cfg.Fields.ProductionListItem_ReturnToStockGrid.IsDirty

                ' Check if the screen is valid
                isValid = isValid And ProductionListItem_ReturnToStockGrid_IsValid()

                ' The screen counts as dirty if either the data binder or the grid has pending
                ' changes. Or evaluates both sides.
                If isDirtyOrModal <> _isCurrentlyDirtyOrModal Then

                    _isCurrentlyDirtyOrModal = isDirtyOrModal


                    ' The two permission levels differ while dirty. Window-level items such as
                    ' menus, tabs and filter inputs go read-only, while buttons that would act on
                    ' other data are disabled.
                    App.MainForm.IsModal = isDirtyOrModal

                    ' Set window permission types based on whether modal
                    If isDirtyOrModal Then
                        windowModalPermissionType = PermissionType.ReadOnly
                        lowerScreenPermissionType = PermissionType.Disabled
                    Else
                        windowModalPermissionType = PermissionType.Enabled
                        lowerScreenPermissionType = PermissionType.Enabled
                    End If

                    ' Disable other screens
                    App.MainForm.SetNonActiveWindows(windowModalPermissionType, lowerScreenPermissionType)

                    ' Set Menu permission properties
                    App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = windowModalPermissionType
                    App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = windowModalPermissionType

                    ' Disable Tabs that do not match the current tab
                    SetScreenTabModalPermissionType("Main", windowModalPermissionType)


                    ' Set Filter permission properties
                    .ProductTypeIDFilterComboBox.ControlPermissions.ModalPermissionType = windowModalPermissionType
                    .DBSearchTextFilterTextBox.ControlPermissions.ModalPermissionType = windowModalPermissionType

                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = lowerScreenPermissionType
                    .FilterPanelClearButton.ControlPermissions.ModalPermissionType = lowerScreenPermissionType

                    ' Set Buttons permission properties
                    .ConfirmStockReturnButton.ControlPermissions.ModalPermissionType = lowerScreenPermissionType
                    .DiscardStockReturnButton.ControlPermissions.ModalPermissionType = lowerScreenPermissionType
                    .ViewStock_MovementButton.ControlPermissions.ModalPermissionType = lowerScreenPermissionType
                    .ViewJobProductButton.ControlPermissions.ModalPermissionType = lowerScreenPermissionType


                    ' Only GridAdd and CancelChanges change the grid's own modal permission.
                    ' GridChange is listed but does nothing here.
                    Select Case userInteractionType

                        Case UserInteractionType.GridChange

                        Case UserInteractionType.GridAdd
                            ' Set other grid permissions if screen is modal
                            .ProductionListItem_ReturnToStockGrid.ControlPermissions.ModalPermissionType = windowModalPermissionType

                        Case UserInteractionType.CancelChanges
                            ' Set other grid permissions if screen is modal
                            .ProductionListItem_ReturnToStockGrid.ControlPermissions.ModalPermissionType = windowModalPermissionType

                    End Select

                End If

                ' Set save button permission
                If isDirtyOrModal AndAlso isValid Then
                    ' Save is enabled only when there is something to save and every grid row
                    ' passes validation. Example: a dirty grid with a row missing its stock
                    ' location keeps Save disabled.
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

                ' Set cancel button permission
                If isDirtyOrModal OrElse Not .ProductionListID.HasValue Then
                    ' Cancel stays enabled for a record with no ProductionListID even when nothing
                    ' is dirty, because cancelling a new record closes the screen.
                    .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

                ' Apply permission rules to grids
                .ProductionListItem_ReturnToStockGrid.ApplyPermissionType()

            End With
        End Sub

        ''' <summary>
        ''' Applies a modal permission to every screen tab except the named one. The name must be
        ''' exactly "Main" or "Report" to exclude a tab; any other string affects both.
        ''' </summary>
        Friend Sub SetScreenTabModalPermissionType(excludeScreenTab As String, permissionType As PermissionType)
            With _cfg.Fields
                If excludeScreenTab <> "Main" Then
                    .MainTab.ControlPermissions.ModalPermissionType = permissionType
                End If

                If excludeScreenTab <> "Report" Then
                    .ReportTab.ControlPermissions.ModalPermissionType = permissionType
                End If
            End With
        End Sub

        ''' <summary>
        ''' Grid-level validity used by the save button. A disabled grid or a grid without data
        ''' always counts as valid.
        ''' </summary>
        Public Function ProductionListItem_ReturnToStockGrid_IsValid() As Boolean
            Dim dataRows As IEnumerable(Of DataRow)

            With _cfg.Fields

                If .ProductionListItem_ReturnToStockGrid.ControlPermissions.CurrentPermissionType = PermissionType.Disabled OrElse .ProductionListItem_ReturnToStockGrid.Data Is Nothing Then
                    Return True
                End If

                ' Check for invalid rows in the grid
                dataRows = (From row In .ProductionListItem_ReturnToStockGrid.Data
                                 Where Not row.Field(Of Boolean?)(Fields.ProductionListItem_ReturnToStockGrid_Columns.COLUMN_ISVALID.ColumnName)
                                 Select row)

                ' When no stored row is flagged invalid but the grid is dirty and its current row
                ' is new, the result comes from validating that new row directly. Otherwise the
                ' grid is valid exactly when no row is flagged invalid.
                If Not dataRows.Any() AndAlso
                    .ProductionListItem_ReturnToStockGrid.IsDirty AndAlso
                    .ProductionListItem_ReturnToStockGrid.IsCurrentRowNew Then
                    Return ProductionListItem_ReturnToStockGrid_RowIsValid(.ProductionListItem_ReturnToStockGrid.CurrentRow(True))
                Else
                    Return Not dataRows.Any()
                End If
            End With

        End Function

        ''' <summary>
        ''' Row rules. A row marked deleted always passes. Otherwise it needs a stock location and a
        ''' quantity that is not negative. Example: a quantity of 0 passes, and -1 fails.
        ''' </summary>
        Public Function ProductionListItem_ReturnToStockGrid_RowIsValid(row As RalnoRo.WinForms.Controls.Grids.GridRow) As Boolean

            With _cfg.Fields

                ' If IsDeleted then return true
                If CType(row.ValidationValue(Fields.ProductionListItem_ReturnToStockGrid_Columns.COLUMN_ISDELETED), Boolean) Then
                    Return True
                End If

                ' A missing stock location fails the row before the quantity is looked at.
                If row.ValidationValue(Fields.ProductionListItem_ReturnToStockGrid_Columns.StockLocationID) Is Nothing Then
                    Return False
                End If
                If row.ValidationValue(Fields.ProductionListItem_ReturnToStockGrid_Columns.ActualItemQty) < 0 Then
                    Return False
                End If


            End With

            Return True
        End Function


        ''' <summary>
        ''' Builds the screen state from four flags: no ProductionListID, a ProductionListID
        ''' present, and two separate ExactMatch tests of IsUnconfirmed against False and against
        ''' True.
        ''' </summary>
        Protected Function GetState() As State
            With _cfg.Fields
                Return New State(Not .ProductionListID.HasValue,
                                              .ProductionListID.HasValue,
                                              ExactMatch(.IsUnconfirmed, False),
                                              ExactMatch(.IsUnconfirmed, True))
            End With
        End Function

        ''' <summary>
        ''' Resets and recomputes state permissions for the tabs and the four action buttons, then
        ''' applies them. Example: in the IsNotUnconfirmed state, Confirm and Discard are disabled
        ''' while View Stock Movement is not disabled by its rules. In the IsUnconfirmed state, View
        ''' Stock Movement is disabled instead.
        ''' </summary>
        Public Sub RefreshState()

            Try

                With _cfg.Fields

                    ' Everything is reset first, so each rule below only ever tightens a button
                    ' from its default, and several rules may disable the same button.
                    Dim state = GetState()

                    ' Reset screen object permissions to default permissions
                    .MainTab.ControlPermissions.ResetState()
                    .ReportTab.ControlPermissions.ResetState()

                    ' Set active tab's objects permissions
                    If .Tabs.SelectedTab = .ReportTab.Name Then
                        .ReportTab.ControlPermissions.ResetState()
                    End If


                    ' Set control permissions based on business rules
                    .ConfirmStockReturnButton.ControlPermissions.ResetState()
                    .DiscardStockReturnButton.ControlPermissions.ResetState()
                    .ViewStock_MovementButton.ControlPermissions.ResetState()
                    .ViewJobProductButton.ControlPermissions.ResetState()

                    ' Set control permissions based on business rules
                    ' Set tab permission
                    If state.Add Then
                        ' In the Add state the Report tab is disabled, and if it was selected the
                        ' screen moves to the default tab so the user is not left on a disabled
                        ' tab.
                        .ReportTab.ControlPermissions.StatePermissionType = PermissionType.Disabled
                        If .Tabs.SelectedTab = .ReportTab.Name Then
                            .Tabs.SelectDefaultTab(False)
                        End If
                    End If
                    If state.Add Then
                        ' Confirm and Discard share the same two rules: disabled in the Add state
                        ' and in the IsNotUnconfirmed state.
                        .ConfirmStockReturnButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    If state.IsNotUnconfirmed Then
                        .ConfirmStockReturnButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    If state.Add Then
                        .DiscardStockReturnButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    If state.IsNotUnconfirmed Then
                        .DiscardStockReturnButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    If state.Add Then
                        ' View Stock Movement is disabled in the Add state and in the
                        ' IsUnconfirmed state.
                        .ViewStock_MovementButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    If state.IsUnconfirmed Then
                        .ViewStock_MovementButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    If state.Add Then
                        ' View Job Product is disabled only in the Add state.
                        .ViewJobProductButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If

                    ' Applying comes after every rule has run, so each control gets its reset
                    ' permission combined with all matching rules.
                    .ConfirmStockReturnButton.ControlPermissions.ApplyPermissionType()
                    .DiscardStockReturnButton.ControlPermissions.ApplyPermissionType()
                    .ViewStock_MovementButton.ControlPermissions.ApplyPermissionType()
                    .ViewJobProductButton.ControlPermissions.ApplyPermissionType()

                    ' Set screen object permissions based on the active tab
                    .MainTab.ControlPermissions.ApplyPermissionType()
                    .ReportTab.ControlPermissions.ApplyPermissionType()

                    ' The Report tab is applied a second time when it is the selected tab.
                    If .Tabs.SelectedTab = .ReportTab.Name Then
                        .ReportTab.ControlPermissions.ApplyPermissionType()
                    End If


                End With

            Catch ex As ScreenDataException

                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)

            Finally

                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\ReturnToStockList\ReturnToStockList.Details\BusinessLogic.vb", "RefreshState")
                End If

            End Try

        End Sub

        ''' <summary>
        ''' Saves the grid. A successful save reloads the whole screen; a failed one reloads only
        ''' the grid and shows how many rows failed.
        ''' </summary>
        Public Sub MainSaveButton_Click(sender As System.Object, e As System.EventArgs)

            Dim validationIsEnabled As Boolean = True
            Dim gridSaved As Boolean = True
            Dim hasPartialSuccess As Boolean = False

            With _cfg.Fields

                ' The guard repeats the permission check here, so a call made directly rather than
                ' through the button or the Alt+S shortcut still cannot save while Save is
                ' disabled.
                If .MainSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.Enabled Then Exit Sub

                If validationIsEnabled Then

                    If gridSaved Then
                        ' validationIsEnabled and gridSaved both start True, so the grid save
                        ' always runs, and its result decides which reload follows.
                        gridSaved = _cfg.DataBinder.ProductionListItem_ReturnToStockGrid_Save()
                    End If
                    ' Partial success is recorded from the grid after the save attempt.
                    If .ProductionListItem_ReturnToStockGrid.IsPartialSuccess Then
                        hasPartialSuccess = True
                    End If
                    If .ProductionListItem_ReturnToStockGrid.HasError Then
                        ' Example: an ErrorCount of 2 produces "2 record(s) could not be saved..."
                        ' followed by the guidance text. Without errors, any earlier message is
                        ' cleared.
                        .ProductionListItem_ReturnToStockGrid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .ProductionListItem_ReturnToStockGrid.ErrorCount)
                    Else
                        .ProductionListItem_ReturnToStockGrid.SaveErrorMessage = Nothing
                    End If
                End If

                ' A full Refresh follows only a successful save. Otherwise only the grid is
                ' reloaded, so the rest of the screen stays as it is.
                If validationIsEnabled And gridSaved Then
                    _cfg.Refresh()
                Else

                    If validationIsEnabled Then
                        ' After the reload, the message composed above is shown if the grid still
                        ' reports errors.
                        _cfg.DataBinder.Refresh_ProductionListItem_ReturnToStockGrid()
                        If .ProductionListItem_ReturnToStockGrid.HasError Then
                            MessageBoxHelper.ShowOK(.ProductionListItem_ReturnToStockGrid.SaveErrorMessage, False)
                        End If
                    End If
                End If


            End With

        End Sub

        ''' <summary>
        ''' For a record that has no ProductionListID yet, cancel closes the screen. For an existing
        ''' record it discards edits by reloading.
        ''' </summary>
        Public Sub CancelButton_Click(sender As System.Object, e As System.EventArgs)

            With _cfg.Fields

                ' The binder's dirty flag is cleared before permissions are recomputed, so the
                ' modal state computed from it reflects the cancel, and then the screen closes.
                If Not .ProductionListID.HasValue Then

                    ' Do the refresh
                    _cfg.DataBinder.IsDirty = False
                    Me.Main_RefreshControlPermissions(UserInteractionType.CancelChanges)
                    App.MainForm.CloseScreen(_cfg)

                Else

                    ' Refresh reloads the stored record, dropping any unsaved grid edits.
                    _cfg.Refresh()

                End If

            End With

        End Sub

        ''' <summary>
        ''' When focus leaves the grid, a new row that fails RowIsValid is removed, so a half-filled
        ''' row is not left behind to block saving.
        ''' </summary>
        Friend Sub ProductionListItem_ReturnToStockGrid_Leave(sender As System.Object, e As System.EventArgs)

            With _cfg.Fields

                If .ProductionListItem_ReturnToStockGrid.CurrentRow(False) IsNot Nothing _
                    AndAlso .ProductionListItem_ReturnToStockGrid.CurrentRow(False).IsNewRow _
                    AndAlso Not ProductionListItem_ReturnToStockGrid_RowIsValid(.ProductionListItem_ReturnToStockGrid.CurrentRow(True)) Then
                    .ProductionListItem_ReturnToStockGrid.DeleteCurrentRow()
                End If

            End With

        End Sub

        ''' <summary>
        ''' Confirms the return after a yes/no prompt. It runs the confirm procedure for this
        ''' ProductionListID, then a current-stock recalculation, and returns True only if both
        ''' succeed.
        ''' </summary>
        Friend Function ConfirmStockReturn() As Boolean

            With _cfg.Fields

                Dim message As String = "This action will confirm this Return To Stock List record and all its items. Are you sure you want to continue?"
                If Not String.IsNullOrEmpty(message) Then
                    Dim result = MessageBoxHelper.ShowYesNo(message, False)
                    ' Answering No returns False before any data-layer call, so nothing changes.
                    If result = DialogResult.No Then
                        Return False
                    End If
                End If

                Dim procResult As ProcResult
                Dim isComplete As Boolean = True

                ' Confirm the return
                procResult = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductionList_Confirm.Execute(.ProductionListID)

                ' Check the result of the execute
                If Not procResult.Success Then
                    ' On a failed confirm, the error is logged only when it is not a validation
                    ' failure, but the user message is always shown. The screen then refreshes and
                    ' the stock recalculation is skipped.
                    isComplete = False
                    If procResult.IsNotValidation Then
                        MainForm.LogScreenProcResultError(procResult, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\ReturnToStockList\ReturnToStockList.Details\BusinessLogic.vb", "ConfirmStockReturn")
                    End If
                    MessageBoxHelper.ShowOK(procResult.UserErrorMessage, False)
                    ' Refreshing before returning keeps the screen in line with whatever state the
                    ' failed call left behind.
                    _cfg.Refresh()
                    Return False
                End If

                ' Recalculate current stock
                procResult = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Movement_PopulateCurrentStock.Execute(1, Nothing, Nothing, Nothing)

                ' Check the result of the execute
                If Not procResult.Success Then
                    ' The stock recalculation runs only after a successful confirm. If it fails,
                    ' the confirm is not undone here; isComplete becomes False and the success
                    ' message is suppressed.
                    isComplete = False
                    If procResult.IsNotValidation Then
                        MainForm.LogScreenProcResultError(procResult, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\ReturnToStockList\ReturnToStockList.Details\BusinessLogic.vb", "ConfirmStockReturn")
                    End If
                    MessageBoxHelper.ShowOK(procResult.UserErrorMessage, False)
                End If

                ' The screen refreshes whether or not the recalculation succeeded, so the new
                ' confirmed state is shown either way.
                _cfg.Refresh()
                If isComplete Then
                    MessageBoxHelper.ShowOK("The Return To Stock List has been confirmed", False)
                End If
                Return isComplete

            End With

        End Function
        ''' <summary>
        ''' Discards the return after a yes/no prompt by deleting the ProductionList record, then
        ''' closes the screen.
        ''' </summary>
        Friend Function DiscardStockReturn() As Boolean
            With _cfg.Fields

                Dim message As String = "This action will discard this Return To Stock List and all its items. Are you sure you want to continue?"
                If Not String.IsNullOrEmpty(message) Then
                    Dim result = MessageBoxHelper.ShowYesNo(message, False)
                    If result = DialogResult.No Then
                        Return False
                    End If
                End If

                Dim procResult As ProcResult
                Dim isComplete As Boolean = True

                ' The delete is keyed only by ProductionListID. Its failure is reported with the
                ' same logging and message rules as ConfirmStockReturn.
                procResult = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductionList.Delete(.ProductionListID)

                ' Check the result of the execute
                If Not procResult.Success Then
                    isComplete = False
                    If procResult.IsNotValidation Then
                        MainForm.LogScreenProcResultError(procResult, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\ReturnToStockList\ReturnToStockList.Details\BusinessLogic.vb", "DiscardStockReturn")
                    End If
                    MessageBoxHelper.ShowOK(procResult.UserErrorMessage, False)
                End If

                ' The screen closes whether or not the delete succeeded. The returned value is the
                ' only signal of failure to the caller.
                MainForm.CloseScreen(_cfg)
                Return isComplete

            End With
        End Function
    End Class


End Namespace
