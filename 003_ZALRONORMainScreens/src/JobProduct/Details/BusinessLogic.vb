Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Helpers
Imports ZALRONOR.Common.Helpers

Namespace JobProduct.Details

  ''' <summary>
  ''' Holds no screen data of its own apart from the last applied modal flag; fields, cached data
  ''' and refresh all come from the Configuration passed in, so one instance serves one screen.
  ''' </summary>
  Public Class BusinessLogic

    ''' <summary>
    ''' Shared screen configuration; set once in the constructor and read by every handler for
    ''' fields, data binder, custom methods, cache items and refresh.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Last modal state applied by Main_RefreshControlPermissions. The bulk permission changes
    ''' there run only when a newly computed value differs from this one, so it starts False and a
    ''' clean screen causes no change on the first call.
    ''' </summary>
    Private _isModal As Boolean

    ''' <summary>
    ''' Only stores the configuration; nothing is loaded or wired here, so the handlers rely on _cfg
    ''' already holding its fields and data binder when they run.
    ''' </summary>
    Public Sub New(ByVal config As Configuration)
      _cfg = config
    End Sub

    ''' <summary>
    ''' Any tab switch runs a full _cfg.Refresh instead of reloading only the tab that was chosen.
    ''' </summary>
    Friend Sub TabChanged(ByVal sender As Object, ByVal e As EventArgs)
      _cfg.Refresh()
    End Sub

    '//****************************
    '//Button Click Navigation
    '//****************************

    Public Sub EDITJOBBUTTON_Click(ByVal sender As Object, ByVal e As EventArgs)
      ' Opens the job details screen for the job currently chosen in the JobID filter; the screen
      ' is opened with OpenScreen, so nothing is returned or checked and this screen is not
      ' refreshed afterwards.
      With _cfg.Fields

        '//Open screen
        App.MainForm.OpenScreen(GetType(Screens.Job.Details.Configuration), New Screens.Job.Details.SpawnParameters With {.JobID = _cfg.Fields.JobIDFilterComboBox.SelectedValue})

      End With
    End Sub

    ''' <summary>
    ''' Runs the custom pre-navigation hook, which can veto the move, then opens the production list
    ''' details for NewProductionListID, a field value rather than anything read from a grid row.
    ''' </summary>
    Public Sub EDITPRODUCTIONLISTBUTTON_Click(ByVal sender As Object, ByVal e As EventArgs)
      With _cfg.Fields

        '//Run the custom method EDITPRODUCTIONLISTBUTTON_PreNav
        Try
          ' The hook's result is kept on _cfg, not in a local, so it stays readable after this
          ' handler ends.
          _cfg.CustomMethodResult = _cfg.CustomMethods.EditProductionListButton_PreNav(sender, e)
          ' A failed hook always stops navigation; its message box is shown only when it supplied
          ' a user message, so a failure with no message cancels silently.
          If Not _cfg.CustomMethodResult.Success Then
            If _cfg.CustomMethodResult.HasUserErrorMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserErrorMessage)
            Exit Sub
          End If
        Catch ex As Exception
          ' An exception thrown by the hook is logged and navigation is cancelled; the screen
          ' itself is not aborted, unlike the filter handlers further down.
          Call MainForm.LogCustomMethodException(ex) : Exit Sub
        End Try

        '//Open screen
        App.MainForm.OpenScreen(GetType(Screens.ProductionList.Details.Configuration), New Screens.ProductionList.Details.SpawnParameters With {.ProductionListID = _cfg.Fields.NewProductionListID})

      End With
    End Sub

    ''' <summary>
    ''' Opens the job-product editor as a modal dialog for the filtered job and decides from the
    ''' returned ScreenResult whether to refresh this screen or move focus to the first filter.
    ''' </summary>
    Public Sub MAIN_ADDJOBPRODUCTBUTTON_Click(ByVal sender As Object, ByVal e As EventArgs)
      ' The dialog's outcome is acted on only while the data binder reports no unsaved changes;
      ' with pending edits both branches below are skipped and the screen is left as it was.
      With _cfg.Fields

        '//Open Dialog
        Dim result As RalnoRo.WinForms.Layout.Screens.ScreenResult = App.MainForm.OpenDialog(GetType(Screens.JobProduct.Editor.Configuration), New Screens.JobProduct.Editor.SpawnParameters With {.JobID = _cfg.Fields.JobIDFilterComboBox.SelectedValue})

        'I might need to check if the form is closed by the rowversion validation. 
        If Not _cfg.DataBinder.IsDirty Then

          'When we exit the editor dialog, refresh the parent if we clicked Save or Save&Continue on the child.
          If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
            ' Reached when the dialog was not cancelled, or was cancelled with
            ' HasRowVersionValidation set. Example: Save gives a non-Cancel result and refreshes;
            ' a plain Cancel skips this and only selects the first filter; a Cancel flagged by
            ' row-version validation does both.
            _cfg.Refresh()
          End If

          'When we exit the editor dialog, go to the first filter if we clicked Cancel.
          If result.Result = DialogResult.Cancel Then
            ' Runs on every Cancel, including the row-version case that has just refreshed, so
            ' focus returns to the filter panel.
            _cfg.SelectFirstFilter()
          End If
        End If

      End With
    End Sub

    ''' <summary>
    ''' Opens the create-from-job product selection dialog for the filtered job and, if it produced
    ''' a product, opens that product's selection details; this screen is not refreshed either way.
    ''' </summary>
    Public Sub MAIN_ADDPRODUCTSELECTION_CREATEFROMJOBBUTTON_Click(ByVal sender As Object, ByVal e As EventArgs)
      With _cfg.Fields

        '//Open Dialog
        Dim result As RalnoRo.WinForms.Layout.Screens.ScreenResult = App.MainForm.OpenDialog(GetType(Screens.ProductSelection_CreateFromJob.Editor.Configuration), New Screens.ProductSelection_CreateFromJob.Editor.SpawnParameters With {.JobID = _cfg.Fields.JobIDFilterComboBox.SelectedValue})
        ' The dialog's Fields are read as the editor's own Fields type so its ProductID can be
        ' reached.
        Dim editorFields As ZALRONOR.Main.Screens.ProductSelection_CreateFromJob.Editor.Fields = result.Fields
        ' A cancelled dialog ends here even if a ProductID had been filled in.
        If result.Result <> DialogResult.Cancel Then
          ' ProductID is nullable; a dialog closed without producing one leads to no navigation.
          If editorFields.ProductID.HasValue Then
            ' OpenScreen is reached here through MainForm rather than App.MainForm as elsewhere in
            ' this class.
            MainForm.OpenScreen(GetType(Screens.ProductSelection.Details.Configuration), New Screens.ProductSelection.Details.SpawnParameters With {.ProductID = editorFields.ProductID})
          End If
        End If
      End With
    End Sub

    ''' <summary>
    ''' Opens the product details screen with default spawn parameters, no ProductID set, and no
    ''' result is read back.
    ''' </summary>
    Public Sub MAIN_ADDPRODUCTBUTTON_Click(ByVal sender As Object, ByVal e As EventArgs)
      ' The With block holds only the OpenScreen call; no filter value is passed on, unlike the
      ' other navigation buttons.
      With _cfg.Fields
        '//Open screen
        App.MainForm.OpenScreen(GetType(Screens.Product.Details.Configuration), New Screens.Product.Details.SpawnParameters())

      End With
    End Sub

    ''' <summary>
    ''' Same veto pattern as EDITPRODUCTIONLISTBUTTON_Click, but the hook is the totals-tab one and
    ''' the destination is the return-to-stock list, still keyed on NewProductionListID.
    ''' </summary>
    Public Sub JOBPRODUCT_TOTAL_EDITRETURNTOSTOCKLISTBUTTON_Click(ByVal sender As Object, ByVal e As EventArgs)
      With _cfg.Fields

        '//Run the custom method JOBPRODUCT_TOTAL_EditReturnToStockListButton_PreNav
        Try
          ' The result replaces whatever CustomMethodResult an earlier handler left on _cfg.
          _cfg.CustomMethodResult = _cfg.CustomMethods.JobProduct_Total_EditReturnToStockListButton_PreNav(sender, e)
          ' Failure stops navigation; the message is shown only when one was given.
          If Not _cfg.CustomMethodResult.Success Then
            If _cfg.CustomMethodResult.HasUserErrorMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserErrorMessage)
            Exit Sub
          End If
        Catch ex As Exception
          ' The hook's exception is logged and the handler stops without opening the screen.
          Call MainForm.LogCustomMethodException(ex) : Exit Sub
        End Try

        '//Open screen
        App.MainForm.OpenScreen(GetType(Screens.ReturnToStockList.Details.Configuration), New Screens.ReturnToStockList.Details.SpawnParameters With {.ProductionListID = _cfg.Fields.NewProductionListID})

      End With
    End Sub


    '//****************************
    '//Custom Event Handlers (Buttons, Dropdowns)
    '//****************************

    Public Sub ViewProductionListButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

      ' The custom method does all the work for this button; this handler only shows its user
      ' message. Unlike the PreNav handlers, a failed result without a message is not acted on.
      With _cfg.Fields

        ' Only exceptions thrown by the custom method are caught here; they are logged rather than
        ' sent to SetAbortAndClose.
        Try
          ' Call the Custom Method ViewProductionListButton_Click
          _cfg.CustomMethodResult = _cfg.CustomMethods.ViewProductionListButton_Click(sender, e)

          ' If a user error message has been returned, display it
          If _cfg.CustomMethodResult.HasUserErrorMessage Then
            ' The message is shown whenever one was returned, whether or not the method reported
            ' success.
            MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserErrorMessage)
          End If

        Catch ex As Exception
          ' Exit Sub here ends the handler exactly as falling out of the Try would.
          Call MainForm.LogCustomMethodException(ex) : Exit Sub
        End Try

      End With
    End Sub

    '//****************************
    'KEYBOARD SHORTCUTS
    '//****************************

    Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)

      ' Each shortcut below is checked on its own, so one key event can match more than one block;
      ' the blocks test separate keys or Alt combinations, so in practice one fires.
      With _cfg
        ' Do Screen specific key events - leave a blank Select Case statement to terminate
        ' Common keys below shouldn't need to be changed
        Select Case True

          ' F12 only moves focus to the Save button, and only on the Main tab; it does not save.
          Case e.KeyCode = Keys.F12
            ' SAVE SHORTCUT
            If .Fields.Tabs.SelectedTab = "Main" Then
              _cfg.Fields.MainSaveButton.Select()
            End If

        End Select

        ' Alt+S saves directly, but only when the Save button's current permission is Enabled and
        ' the Main tab is selected; Main_RefreshControlPermissions hides Save when nothing is
        ' dirty or a row is invalid, so the shortcut follows the same rule as the button. The And
        ' here combines two Booleans, because = is evaluated before And.
        If e.Alt And e.KeyCode = Keys.S Then
          If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
            If .Fields.Tabs.SelectedTab = "Main" Then
              .Fields.MainSaveButton.Select()
              ' Nothing is passed for sender and e; MainSaveButton_Click does not read them and
              ' checks the permission again itself.
              .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
            End If
          End If
        End If

        Select Case True

          ' F11 is the cancel counterpart of F12: focus only, Main tab only.
          Case e.KeyCode = Keys.F11
            If .Fields.Tabs.SelectedTab = "Main" Then
              _cfg.Fields.MainCancelButton.Select()
            End If

        End Select

        ' Alt+C cancels only when Cancel is Enabled, which Main_RefreshControlPermissions allows
        ' only while the screen is modal.
        If e.Alt And e.KeyCode = Keys.C Then
          If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
            If .Fields.Tabs.SelectedTab = "Main" Then
              .Fields.MainCancelButton.Select()
              ' CancelButton_Click ignores its arguments and just refreshes the screen.
              .BusinessLogic.CancelButton_Click(Nothing, Nothing)
            End If
          End If
        End If

        ' F4 highlights whichever filter panel button applies: the expanded filter column has
        ' width 0 when the panel is collapsed, so Expand is highlighted then and Collapse
        ' otherwise; neither button is clicked.
        If e.KeyCode = Keys.F4 Then
          If App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
            _cfg.Fields.FilterPanelExpandButton.Highlight()
          Else
            _cfg.Fields.FilterPanelCollapseButton.Highlight()
          End If
        End If

        ' FILTER SHORTCUTS
        If e.Alt And e.KeyCode = Keys.F Then
          ' Alt+F is ignored while the Filter button is not Enabled, for example while the screen
          ' is modal or after a filter handler set it Hidden because the filters failed
          ' validation.
          If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
            .Fields.FilterPanelFilterButton.Select()
            .BusinessLogic.FilterButton_Click(Nothing, Nothing)
          End If
        End If

        ' Alt+L clears the filters only when the Clear button is enabled.
        If e.Alt And e.KeyCode = Keys.L Then
          If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
            ' The Clear button is focused before its handler runs, as with the other Alt
            ' shortcuts.
            .Fields.FilterPanelClearButton.Select()
            .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
          End If
        End If

      End With

    End Sub

    '//****************************
    '//Refresh Grids
    '//****************************

    Public Sub RefreshGrids_MainTab(ByVal sender As Object, ByVal e As EventArgs)

      ' The grid is initialised lazily the first time this tab is refreshed.
      If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()
      ' Permissions are applied before any reload, so the tab shows the right state even when no
      ' reload follows.
      _cfg.BusinessLogic.RefreshState_Grid()
      ' Reloads when any one holds: the screen is not yet initialised, the grid has unsaved edits,
      ' or Grid_DATA is not valid. Example: an initialised screen with a clean grid and valid
      ' cached data skips the reload and keeps the grid as shown.
      If Not (_cfg.IsInitialised AndAlso Not _cfg.Fields.Grid.IsDirty AndAlso Grid_DATA.IsValid) Then
        _cfg.DataBinder.Refresh_Grid()
        ' The first load has no cached data when the state is set above, so it is set again
        ' once the data is there.
        _cfg.BusinessLogic.RefreshState_Grid()
      End If

    End Sub

    ''' <summary>
    ''' Refreshes the totals tab grid, loading data only when its tab filters pass validation and
    ''' clearing the grid otherwise.
    ''' </summary>
    Public Sub RefreshGrids_JobProduct_TotalTab(ByVal sender As Object, ByVal e As EventArgs)

      ' Returns at once during a screen tab filter refresh, so no partial reload runs while tab
      ' filters are being reset.
      If _cfg.IsScreenTabFilterRefreshInProgress Then Exit Sub
      ' The tab checkbox handlers raise this tally around clearing the cache and lower it again
      ' before calling this method, so a refresh fired inside that window does nothing and the
      ' handler's own call then does the reload.
      If _cfg.TabFilterEventTally.HasEvents Then Exit Sub
      ' Tab filter validity is decided by the data binder; when it fails the grid is emptied
      ' rather than left showing rows for the old filters.
      If _cfg.DataBinder.JobProduct_TotalTabFilters_IsValid Then
        ' Initialised lazily, and only on the valid-filter path, so an invalid filter never
        ' initialises the grid.
        If Not _cfg.Fields.JobProduct_TotalGrid.IsInitialised Then _cfg.Fields.JobProduct_TotalGrid.Initialise()
        ' Same reload rule as the main grid: reload unless the screen is initialised, the grid is
        ' clean and the cached data is valid.
        If Not (_cfg.IsInitialised AndAlso Not _cfg.Fields.JobProduct_TotalGrid.IsDirty AndAlso JobProduct_TotalGrid_DATA.IsValid) Then
          _cfg.DataBinder.Refresh_JobProduct_TotalGrid()
        End If
      Else
        ' Clearing happens on every call while the tab filters are invalid, whatever the grid held
        ' before.
        _cfg.Fields.JobProduct_TotalGrid.Clear()
      End If

    End Sub

    ''' <summary>
    ''' Mirrors the totals tab logic for the stock allocation grid, with the same guards and the
    ''' same clear-on-invalid rule.
    ''' </summary>
    Public Sub RefreshGrids_StockAllocationTab(ByVal sender As Object, ByVal e As EventArgs)

      ' Skipped during a screen tab filter refresh, as for the totals tab.
      If _cfg.IsScreenTabFilterRefreshInProgress Then Exit Sub
      ' Skipped while the purchase-order filter handler still has its tally raised.
      If _cfg.TabFilterEventTally.HasEvents Then Exit Sub
      ' Only valid stock allocation tab filters let the grid load.
      If _cfg.DataBinder.StockAllocationTabFilters_IsValid Then
        ' Initialised on first valid use only.
        If Not _cfg.Fields.StockAllocationGrid.IsInitialised Then _cfg.Fields.StockAllocationGrid.Initialise()
        ' Reloads when the screen is not initialised, the grid is dirty or its cached data is not
        ' valid.
        If Not (_cfg.IsInitialised AndAlso Not _cfg.Fields.StockAllocationGrid.IsDirty AndAlso StockAllocationGrid_DATA.IsValid) Then
          ' The data binder does the actual load for this grid.
          _cfg.DataBinder.Refresh_StockAllocationGrid()
        End If
      Else
        ' Invalid filters empty the grid.
        _cfg.Fields.StockAllocationGrid.Clear()
      End If

    End Sub

    ''' <summary>
    ''' The BOM costing tab has no tab filters, so there is no tally or validity guard; only lazy
    ''' initialisation and the reload rule apply.
    ''' </summary>
    Public Sub RefreshGrids_BOMCostingTab(ByVal sender As Object, ByVal e As EventArgs)

      ' Initialised on the first refresh of this tab.
      If Not _cfg.Fields.BOMCostingGrid.IsInitialised Then _cfg.Fields.BOMCostingGrid.Initialise()
      ' Reloads under the same three conditions as the other grids.
      If Not (_cfg.IsInitialised AndAlso Not _cfg.Fields.BOMCostingGrid.IsDirty AndAlso BOMCostingGrid_DATA.IsValid) Then
        _cfg.DataBinder.Refresh_BOMCostingGrid()
      End If

    End Sub

    ''' <summary>
    ''' Same as the BOM costing tab, for the sign-out grid.
    ''' </summary>
    Public Sub RefreshGrids_BOMSignOutTab(ByVal sender As Object, ByVal e As EventArgs)

      ' Initialised on the first refresh of this tab.
      If Not _cfg.Fields.BOMSignOutGrid.IsInitialised Then _cfg.Fields.BOMSignOutGrid.Initialise()
      ' Reloads when the screen is not initialised, the grid is dirty or its cached data is not
      ' valid.
      If Not (_cfg.IsInitialised AndAlso Not _cfg.Fields.BOMSignOutGrid.IsDirty AndAlso BOMSignOutGrid_DATA.IsValid) Then
        _cfg.DataBinder.Refresh_BOMSignOutGrid()
      End If

    End Sub

    '//****************************
    '//StateRefresh
    '//****************************

    Public Sub RefreshState_Grid()

      ' Recomputes grid and column permissions from the current JobID filter and cache state; any
      ' failure aborts the screen through the Finally block.
      Try
        With _cfg.Fields

          ' A fresh snapshot is taken on every call, so the rules below always reflect the filter
          ' and cache as they stand now.
          Dim currentState As State = GetState()

          'Grid
          .Grid.ControlPermissions.ResetState()
          ' Each control's state is reset before the rules run, so a condition that no longer
          ' holds stops restricting the control; without the resets a Disabled or Hidden state
          ' would stick after the job changed.
          Fields.Grid_Columns.DeleteButton.ControlPermissions.ResetState()
          Fields.Grid_Columns.Child.EditJobProductItemButton.ControlPermissions.ResetState()
          ' The dropdown item is addressed by position; reordering that menu would move these
          ' rules onto a different item.
          Fields.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(2).ControlPermissions.ResetState()
          Fields.Grid_Columns.ProductOptionID.ControlPermissions.ResetState()
          Fields.Grid_Columns.ItemQty.ControlPermissions.ResetState()
          ' Each of the three conditions alone disables the grid; they only ever set Disabled, so
          ' the order of these lines does not matter.
          If currentState.HasNoJobIDFilterOrHasNoGridDataCacheItem Then .Grid.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
          If currentState.JobIDFilter_HasOpenProductionList Then .Grid.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
          If currentState.JobIDFilter_IsNotCurrent Then .Grid.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
          ' The two editable columns are disabled under the same three conditions as the grid.
          If currentState.HasNoJobIDFilterOrHasNoGridDataCacheItem Then Fields.Grid_Columns.ProductOptionID.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
          If currentState.HasNoJobIDFilterOrHasNoGridDataCacheItem Then Fields.Grid_Columns.ItemQty.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
          If currentState.JobIDFilter_HasOpenProductionList Then Fields.Grid_Columns.ProductOptionID.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
          If currentState.JobIDFilter_HasOpenProductionList Then Fields.Grid_Columns.ItemQty.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
          If currentState.JobIDFilter_IsNotCurrent Then Fields.Grid_Columns.ProductOptionID.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
          If currentState.JobIDFilter_IsNotCurrent Then Fields.Grid_Columns.ItemQty.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
          ' The row buttons are hidden, not just disabled, under the same three conditions.
          If currentState.HasNoJobIDFilterOrHasNoGridDataCacheItem Then Fields.Grid_Columns.DeleteButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
          If currentState.JobIDFilter_HasOpenProductionList Then Fields.Grid_Columns.DeleteButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
          If currentState.JobIDFilter_IsNotCurrent Then Fields.Grid_Columns.DeleteButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
          ' The child-row edit button follows the same rule as the parent row's Delete button.
          If currentState.HasNoJobIDFilterOrHasNoGridDataCacheItem Then Fields.Grid_Columns.Child.EditJobProductItemButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
          If currentState.JobIDFilter_HasOpenProductionList Then Fields.Grid_Columns.Child.EditJobProductItemButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
          If currentState.JobIDFilter_IsNotCurrent Then Fields.Grid_Columns.Child.EditJobProductItemButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
          ' The index-2 dropdown item is hidden under the same three conditions.
          If currentState.HasNoJobIDFilterOrHasNoGridDataCacheItem Then Fields.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(2).ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
          If currentState.JobIDFilter_HasOpenProductionList Then Fields.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(2).ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
          If currentState.JobIDFilter_IsNotCurrent Then Fields.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(2).ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden

          ' Only the column-level states are applied here; the grid-level state set above takes
          ' effect when Main_RefreshControlPermissions calls .Grid.ApplyPermissionType.
          Fields.Grid_Columns.DeleteButton.ControlPermissions.ApplyPermissionType()
          Fields.Grid_Columns.Child.EditJobProductItemButton.ControlPermissions.ApplyPermissionType()
          Fields.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(2).ControlPermissions.ApplyPermissionType()
          Fields.Grid_Columns.ProductOptionID.ControlPermissions.ApplyPermissionType()
          Fields.Grid_Columns.ItemQty.ControlPermissions.ApplyPermissionType()
        End With

      Catch ex As ZALRONOR.Common.Structures.ScreenDataException
        ' A ScreenDataException already carries the error type, parameter text and user message
        ' from the failed data call, so they are passed on unchanged.
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        ' Any other exception becomes ScreenUnhandledError, with the stack trace as parameter text
        ' and no user message.
        _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
      Finally
        ' Checked on every exit, so it also fires when the abort flag was already set before this
        ' method ran.
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub

    '//****************************
    'Grid Event Handlers
    '//****************************

    Public Sub Grid_GridChanged(ByVal sender As Object, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)

      ' The row's validity is stored in its hidden ISVALID column so Grid_IsValid can find invalid
      ' rows by query instead of revalidating each one; a Nothing row, as after a deletion, skips
      ' this step.
      If Not row Is Nothing Then row(Fields.Grid_Columns.COLUMN_ISVALID) = Grid_RowIsValid(row)
      ' Every grid change recomputes modal mode and Save/Cancel permissions, tagged as a
      ' GridChange so the grid's own modal permission is left alone.
      Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.GridChange, _cfg.Fields.Grid.Name)

    End Sub

    ''' <summary>
    ''' Called when a cell editor opens; only the ProductOptionID column needs work, its combo list
    ''' being reloaded for the row's product.
    ''' </summary>
    Public Sub Grid_CellEditorInitialised(ByVal sender As Object, ByVal column As RalnoRo.WinForms.Controls.Grids.GridColumn, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)

      With _cfg.Fields

        ' Any other column falls through with no effect.
        Select Case column.ColumnName

          'Rebind the ProductOptionID combobox editor to the options of the row's product
          Case Fields.Grid_Columns.ProductOptionID.ColumnName
            ' Without a product on the row the combo is rebound to Nothing, leaving no options to
            ' choose.
            If Not row(Fields.Grid_Columns.ProductID) Is Nothing Then
              ' Option data is fetched per row, so two rows with different products show different
              ' option lists.
              Dim cacheItem As Common.DAL.Framework.CacheItem = RENNONOR.DataLayer.ProductOption.Get(True, row(Fields.Grid_Columns.ProductID), Nothing, Nothing)
              ' There is no Try in this handler, so the exception reaches whoever raised the
              ' editor event.
              If Not cacheItem.Success Then Throw New ZALRONOR.Common.Structures.ScreenDataException(cacheItem)
              ' The combo is rebound to the fetched rows each time the editor opens.
              .Grid.RebindCombo(cacheItem.Data)
            Else
              ' Clears the option list so no option from a previously edited row remains offered.
              .Grid.RebindCombo(Nothing)
            End If

        End Select

      End With

    End Sub


    ''' <summary>
    ''' Dispatches grid button clicks by name; Delete acts on the grid's current row, while the
    ''' navigation buttons use the row passed in.
    ''' </summary>
    Public Sub Grid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)

      ' The Select Case runs inside the With so the Delete branch can reach .Grid directly.
      With _cfg.Fields

        ' Button names are compared as exact strings; a button not listed here does nothing.
        Select Case buttonName

          ' Delete either removes an unsaved row or toggles the delete mark on a saved one.
          Case "GRID_DELETEBUTTON"
            ' A row that is neither newly added nor has a JobProductID cannot be deleted, and a
            ' message says so.
            If Not .Grid.CurrentRow(False).IsAdded AndAlso .Grid.CurrentRow(False)(Fields.Grid_Columns.JobProductID) Is Nothing Then
              MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database")
              ' Nothing is marked dirty on this path.
              Exit Sub
            End If
            ' A row with no JobProductID, either Nothing or DBNull, is removed from the grid at
            ' once; a saved row is only toggled. Example: first click on a saved row sets
            ' ISDELETED True, a second click sets it back to False.
            If ((.Grid.CurrentRow(False)(Fields.Grid_Columns.JobProductID) Is Nothing) OrElse (.Grid.CurrentRow(False)(Fields.Grid_Columns.JobProductID) Is System.DBNull.Value)) Then
              ' If Revision No is Nothing then delete it
              .Grid.DeleteCurrentRow()
            Else
              ' Toggling means the same button also undoes a pending delete.
              .Grid.CurrentRow(False)(Fields.Grid_Columns.COLUMN_ISDELETED) = Not .Grid.CurrentRow(False)(Fields.Grid_Columns.COLUMN_ISDELETED)
            End If
            ' The row is repainted so the delete mark shows, and the grid is marked dirty so the
            ' screen enters modal mode.
            .Grid.RepaintCurrentRow()
            ' Setting IsDirty directly is what makes Main_RefreshControlPermissions treat the
            ' delete as an unsaved edit.
            .Grid.IsDirty = True
            ' After DeleteCurrentRow the current row may be another row or Nothing;
            ' Grid_GridChanged handles both.
            Grid_GridChanged(.Grid, .Grid.CurrentRow(False))

          ' Rows without a JobProductID are ignored; the product screen is opened by the row's
          ' ProductID.
          Case "GRID_EDITPRODUCTBUTTON"
            If row(Fields.Grid_Columns.JobProductID) Is Nothing Then Exit Sub
            ' Opened as a separate screen, so this grid is not refreshed afterwards.
            App.MainForm.OpenScreen(GetType(Screens.Product.Details.Configuration), New Screens.Product.Details.SpawnParameters With {.ProductID = row(Fields.Grid_Columns.ProductID)})

          ' Same presence check; opens the product selection details for the row's product.
          Case "GRID_EDITPRODUCTSELECTIONBUTTON"
            If row(Fields.Grid_Columns.JobProductID) Is Nothing Then Exit Sub
            ' Keyed on ProductID, not JobProductID.
            App.MainForm.OpenScreen(GetType(Screens.ProductSelection.Details.Configuration), New Screens.ProductSelection.Details.SpawnParameters With {.ProductID = row(Fields.Grid_Columns.ProductID)})

          ' Opens the product option editor for the row's product as a dialog.
          Case "GRID_ADDPRODUCTOPTIONBUTTON"
            ' A row with no JobProductID opens no dialog.
            If row(Fields.Grid_Columns.JobProductID) Is Nothing Then Exit Sub
            ' The dialog's ScreenResult decides whether this screen is refreshed.
            Dim result As RalnoRo.WinForms.Layout.Screens.ScreenResult = App.MainForm.OpenDialog(GetType(Screens.ProductOption.Editor.Configuration), New Screens.ProductOption.Editor.SpawnParameters With {.ProductID = row(Fields.Grid_Columns.ProductID)})
            'I might need to check if the form is closed by the rowversion validation. 
            If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
              ' Refreshes after a non-Cancel close or a row-version close, so the option combo
              ' data can pick up the change.
              _cfg.Refresh()
            End If

          ' Child rows carry their own JobProductItemID, which must be present before the item
          ' editor opens.
          Case "GRID_EDITJOBPRODUCTITEMBUTTON"
            ' A child row without an item ID opens nothing.
            If row(Fields.Grid_Columns.Child.JobProductItemID) Is Nothing Then Exit Sub
            ' The item editor is opened as a dialog keyed on the child row's item ID.
            Dim result As RalnoRo.WinForms.Layout.Screens.ScreenResult = App.MainForm.OpenDialog(GetType(Screens.JobProductItem.Editor.Configuration), New Screens.JobProductItem.Editor.SpawnParameters With {.JobProductItemID = row(Fields.Grid_Columns.Child.JobProductItemID)})
            'I might need to check if the form is closed by the rowversion validation. 
            If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
              ' Same refresh rule as the option editor.
              _cfg.Refresh()
            End If

        End Select

      End With
    End Sub

    ''' <summary>
    ''' Dispatches totals-grid button clicks; this grid only navigates and never edits data here.
    ''' </summary>
    Public Sub JobProduct_TotalGrid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)

      ' Column references inside the With reach the totals-grid columns through Fields.
      With _cfg.Fields

        ' Only two button names are handled; anything else does nothing.
        Select Case buttonName

          ' RowNo serves as the presence check; a row without it opens nothing.
          Case "JOBPRODUCT_TOTALGRID_VIEWSTOCK_TOTALBUTTON"
            ' Exits before reading ProductID or ProductTypeID.
            If row(Fields.JobProduct_TotalGrid_Columns.RowNo) Is Nothing Then Exit Sub
            ' Stock totals are opened filtered by both the row's product and its product type.
            App.MainForm.OpenScreen(GetType(Screens.Stock_Total.List.Configuration),
              New Screens.Stock_Total.List.SpawnParameters With {.ProductID = row(Fields.JobProduct_TotalGrid_Columns.ProductID), .ProductTypeID = row(Fields.JobProduct_TotalGrid_Columns.ProductTypeID)})

          ' Child rows of the totals grid carry production list items.
          Case "JOBPRODUCT_TOTALGRID_EDITPRODUCTIONLISTBUTTON"
            ' A child row with no ProductionListItemID opens nothing.
            If row(.JobProduct_TotalGrid_Columns.Child.ProductionListItemID) Is Nothing Then Exit Sub
            ' The two flags are tested independently: a row with both True opens both screens, a
            ' row with neither opens none.
            If row(.JobProduct_TotalGrid_Columns.Child.IsPickToProduction) Then
              ' Both destinations take the same ProductionListID from the child row.
              App.MainForm.OpenScreen(GetType(Screens.ProductionList.Details.Configuration),
                                    New Screens.ProductionList.Details.SpawnParameters With {.ProductionListID = row(Fields.JobProduct_TotalGrid_Columns.Child.ProductionListID)})
            End If
            ' The return-to-stock list is opened for the same production list ID.
            If row(.JobProduct_TotalGrid_Columns.Child.IsNotPickToProduction) Then
              ' Opened as a separate screen.
              App.MainForm.OpenScreen(GetType(Screens.ReturnToStockList.Details.Configuration),
                                    New Screens.ReturnToStockList.Details.SpawnParameters With {.ProductionListID = row(Fields.JobProduct_TotalGrid_Columns.Child.ProductionListID)})
            End If

        End Select

      End With
    End Sub

    ''' <summary>
    ''' One button only: opens the purchase order behind a stock allocation row.
    ''' </summary>
    Public Sub StockAllocationGrid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)

      ' Columns are reached through Fields inside the With.
      With _cfg.Fields

        ' Other button names fall through.
        Select Case buttonName

          ' The button name is matched as an exact string.
          Case "STOCKALLOCATIONGRID_EDITPURCHASEORDERBUTTON"
            ' Rows with no StockAllocationID open nothing; the screen is keyed on PurchaseOrderID.
            If row(Fields.StockAllocationGrid_Columns.StockAllocationID) Is Nothing Then Exit Sub
            ' Opened as a separate screen.
            App.MainForm.OpenScreen(GetType(Screens.PurchaseOrder.Details.Configuration),
              New Screens.PurchaseOrder.Details.SpawnParameters With {.PurchaseOrderID = row(Fields.StockAllocationGrid_Columns.PurchaseOrderID)})

        End Select
      End With
    End Sub

    ''' <summary>
    ''' Clicking the error-button column of a row whose ERRORFLAG is set shows that row's stored
    ''' save error.
    ''' </summary>
    Friend Sub Grid_RowClick(ByVal sender As Object, ByVal column As RalnoRo.WinForms.Controls.Grids.GridColumn, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)

      ' Only the error-button column matters; clicks elsewhere fall through.
      With _cfg.Fields

        'Display error message in a dialog box if user clicks on column with Error button
        If column.Equals(Fields.Grid_Columns.COLUMN_ERRORBUTTON) AndAlso row(Fields.Grid_Columns.COLUMN_ERRORFLAG) Then
          ' An empty error text gets a fixed fallback message instead of an empty box.
          If row(Fields.Grid_Columns.COLUMN_ERRORTEXT) <> "" Then
            ' The row's stored error text is shown as is.
            MessageBoxHelper.ShowOK(row(Fields.Grid_Columns.COLUMN_ERRORTEXT))
          Else
            ' Shown when the row is flagged but its text is empty.
            MessageBoxHelper.ShowOK("The error message could not be retrieved")
          End If
          ' Exit Sub here is the last action of the handler either way.
          Exit Sub
        End If

      End With
    End Sub

    ''' <summary>
    ''' A double-click stands in for the View Stock button when that button is Enabled, or Disabled
    ''' but neither a data action nor modal.
    ''' </summary>
    Friend Sub JobProduct_TotalGrid_RowDoubleClick(ByVal sender As Object, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)

      ' The permission check reads the button column, not the row.
      With _cfg.Fields
        ' AndAlso binds tighter than OrElse, so this is Enabled OrElse (Disabled AndAlso not data
        ' action AndAlso not modal). Example: Disabled, IsDataAction False, IsModal False runs the
        ' action; Disabled with IsDataAction True, or Hidden, does nothing.
        If Fields.JobProduct_TotalGrid_Columns.ViewStock_TotalButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled OrElse
           Fields.JobProduct_TotalGrid_Columns.ViewStock_TotalButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled AndAlso
           Not Fields.JobProduct_TotalGrid_Columns.ViewStock_TotalButton.IsDataAction AndAlso
           Not Fields.JobProduct_TotalGrid_Columns.ViewStock_TotalButton.ControlPermissions.IsModal Then
          ' The row is passed to the same handler the button uses.
          JobProduct_TotalGrid_ButtonClick(sender, "JOBPRODUCT_TOTALGRID_VIEWSTOCK_TOTALBUTTON", row)
        End If
      End With
    End Sub

    ''' <summary>
    ''' Same rule as the other double-click handlers; here the parentheses make the grouping
    ''' explicit.
    ''' </summary>
    Friend Sub StockAllocationGrid_RowDoubleClick(ByVal sender As Object, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)

      ' Reads the Edit Purchase Order column's permissions.
      With _cfg.Fields
        ' Enabled, or Disabled while neither a data action nor modal, lets the double-click
        ' through.
        If Fields.StockAllocationGrid_Columns.EditPurchaseOrderButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled OrElse
           (Fields.StockAllocationGrid_Columns.EditPurchaseOrderButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled AndAlso
           Not Fields.StockAllocationGrid_Columns.EditPurchaseOrderButton.IsDataAction AndAlso
           Not Fields.StockAllocationGrid_Columns.EditPurchaseOrderButton.ControlPermissions.IsModal) Then
          ' Reuses the button path, including its StockAllocationID check.
          StockAllocationGrid_ButtonClick(sender, "STOCKALLOCATIONGRID_EDITPURCHASEORDERBUTTON", row)
        End If
      End With
    End Sub

    ''' <summary>
    ''' Double-clicking a child row of the main grid acts as the item edit button under the same
    ''' permission rule.
    ''' </summary>
    Friend Sub Grid_ChildRowDoubleClick(ByVal sender As Object, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)

      ' Reads the child column's edit button permissions.
      With _cfg.Fields
        ' The grouping is Enabled OrElse (Disabled AndAlso not data action AndAlso not modal).
        If Fields.Grid_Columns.Child.EditJobProductItemButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled OrElse
          Fields.Grid_Columns.Child.EditJobProductItemButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled AndAlso
          Not Fields.Grid_Columns.Child.EditJobProductItemButton.IsDataAction AndAlso
          Not Fields.Grid_Columns.Child.EditJobProductItemButton.ControlPermissions.IsModal Then
          ' Goes through Grid_ButtonClick, so the JobProductItemID check applies.
          Grid_ButtonClick(sender, "GRID_EDITJOBPRODUCTITEMBUTTON", row)
        End If
      End With
    End Sub

    ''' <summary>
    ''' Double-clicking a child row of the totals grid acts as its Edit Production List button.
    ''' </summary>
    Friend Sub JobProduct_TotalGrid_ChildRowDoubleClick(ByVal sender As Object, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)

      ' Reads the child column's button permissions.
      With _cfg.Fields
        ' Same grouping: Enabled, or Disabled but not a data action and not modal.
        If Fields.JobProduct_TotalGrid_Columns.Child.EditProductionListButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled OrElse
          Fields.JobProduct_TotalGrid_Columns.Child.EditProductionListButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled AndAlso
          Not Fields.JobProduct_TotalGrid_Columns.Child.EditProductionListButton.IsDataAction AndAlso
          Not Fields.JobProduct_TotalGrid_Columns.Child.EditProductionListButton.ControlPermissions.IsModal Then
          ' Reuses the button path with its ProductionListItemID check.
          JobProduct_TotalGrid_ButtonClick(sender, "JOBPRODUCT_TOTALGRID_EDITPRODUCTIONLISTBUTTON", row)
        End If
      End With
    End Sub
    '//****************************
    '//FILTERS
    '//****************************

    Public Sub FilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)

      ' Applying filters drops every grid cache, marks the filters as applied and refreshes the
      ' screen.
      With _cfg.Fields

        ' All five caches are cleared, so every tab reloads against the new filter values.
        Grid_DATA.CacheItem = Nothing
        JobProduct_TotalGrid_DATA.CacheItem = Nothing
        StockAllocationGrid_DATA.CacheItem = Nothing
        BOMCostingGrid_DATA.CacheItem = Nothing
        BOMSignOutGrid_DATA.CacheItem = Nothing
        ' Set before Refresh so the refresh sees the filters as applied.
        _cfg.IsFilterButtonClicked = True
        ' Full refresh after the caches are cleared.
        _cfg.Refresh()

      End With
    End Sub

    ''' <summary>
    ''' Resets every filter control to empty and refreshes with the filters marked as not applied.
    ''' </summary>
    Public Sub ClearFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)

      ' Caches are cleared first, as in FilterButton_Click.
      With _cfg.Fields

        ' All five grid caches are dropped.
        Grid_DATA.CacheItem = Nothing
        JobProduct_TotalGrid_DATA.CacheItem = Nothing
        StockAllocationGrid_DATA.CacheItem = Nothing
        BOMCostingGrid_DATA.CacheItem = Nothing
        BOMSignOutGrid_DATA.CacheItem = Nothing
        ' Spawn parameters are replaced with defaults so later reads see none of the values the
        ' screen was opened with.
        _cfg.SpawnParameters = New SpawnParameters
        ' Client and job are cleared together with the other panel filters.
        .ClientIDFilterComboBox.SelectedValue = Nothing
        ' JobID is cleared alongside its parent ClientID filter.
        .JobIDFilterComboBox.SelectedValue = Nothing
        ' Product type filter emptied.
        .ProductTypeIDFilterComboBox.SelectedValue = Nothing
        ' Search text emptied.
        .DBSearchTextFilterTextBox.Value = Nothing
        ' Checkbox unticked.
        .IsNotConsumableFilterCheckBox.IsChecked = False
        ' IsCurrentFilter is a plain field set to False, not a checkbox.
        .IsCurrentFilter = False
        ' The totals tab checkboxes are cleared too, not only the filter panel ones.
        .JobProduct_Total_IsPurchaseReqFilterCheckBox.IsChecked = False
        ' Cleared like the other totals tab checkbox.
        .JobProduct_Total_IsOnOrderFilterCheckBox.IsChecked = False
        ' Cleared like the other totals tab checkboxes.
        .JobProduct_Total_IsInstockFilterCheckBox.IsChecked = False
        ' The stock allocation purchase order filter is emptied.
        .StockAllocation_PurchaseOrderIDFilterComboBox.SelectedValue = Nothing
        ' False here, unlike FilterButton_Click, so the refresh treats the filters as not applied.
        _cfg.IsFilterButtonClicked = False
        ' One refresh after all controls are reset.
        _cfg.Refresh()

      End With
    End Sub

    ''' <summary>
    ''' Collapses the filter panel and moves focus into the content area.
    ''' </summary>
    Public Sub CollapseFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)

      ' Focus goes to the first control of the content panel; this assumes that panel exists, is a
      ' TableLayoutPanel and has at least one control.
      App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)

      ' Select next control in sequence after collapse
      _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL), TableLayoutPanel).Controls(0), True)
    End Sub

    ''' <summary>
    ''' Expands the filter panel and moves focus to the first filter.
    ''' </summary>
    Public Sub ExpandFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)

      ' IsContentShowing is passed so the main form can lay out the panel around the content's
      ' visibility.
      App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)

      ' Focus goes to the first filter so typing continues there.
      _cfg.SelectFirstFilter()

    End Sub

    ''' <summary>
    ''' The client filter drives the job filter: changing it resets the job, reloads the job list
    ''' for the new client and invalidates every grid.
    ''' </summary>
    Public Sub ClientIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

      ' Data-layer failures below are caught and abort the screen.
      Try
        ' Everything below reads the filter controls through the With.
        With _cfg.Fields

          ' Enable FilterButton if validation is satisfied
          If _cfg.DataBinder.Filters_IsValid Then
            ' The Filter button is shown only while all filters validate; otherwise it is hidden,
            ' not just disabled.
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
          Else
            ' Hidden while the filters fail validation.
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
          End If

          ' Clear all filter fields dependant upon changes to field
          ' JobID
          .JobIDFilterComboBox.SelectedValue = Nothing

          ' When value is selected, ensure value is valid then repopulate Filter combobox control data

          If .ClientIDFilterComboBox.SelectedValue IsNot Nothing Then
            ' The job list is reloaded for the chosen client; a failed load throws and aborts the
            ' screen through the Finally block.
            FILTER_PANEL_DATA.JobID_CACHEITEM = RENNONOR.DataLayer.Job_SimpleList.Get(.ClientIDFilterComboBox.SelectedValue, True)
            ' A failed load carries its CacheItem into the exception.
            If Not FILTER_PANEL_DATA.JobID_CACHEITEM.Success Then Throw New ZALRONOR.Common.Structures.ScreenDataException(FILTER_PANEL_DATA.JobID_CACHEITEM)
            ' Events are suppressed while the combo is repopulated, so Initialize does not run
            ' JobIDFilterComboBox_SelectedValueChanged part-way through this handler.
            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
            ' Value and display columns come from the job simple-list silo.
            .JobIDFilterComboBox.Initialize(FILTER_PANEL_DATA.JobID_CACHEITEM.Data, ZALRONOR.Common.DAL.Silos.Job_SimpleList.Fields.JOBID, ZALRONOR.Common.DAL.Silos.Job_SimpleList.Fields.JOBFULLNAME)
            ' Suppression is turned off straight after the combo is filled.
            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
            ' The job combo is usable only while a client is chosen.
            .JobIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
          Else
            ' With no client the job combo is emptied and disabled.
            .JobIDFilterComboBox.Clear()
            ' Disabled through its dependency permission.
            .JobIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
          End If

          ' Clear filterCacheitems all filter fields dependant upon changes to field
          Grid_DATA.CacheItem = Nothing
          ' The caches are cleared here too, so a later refresh cannot show rows for the old
          ' client.
          JobProduct_TotalGrid_DATA.CacheItem = Nothing
          ' Stock allocation cache dropped.
          StockAllocationGrid_DATA.CacheItem = Nothing
          ' BOM costing cache dropped.
          BOMCostingGrid_DATA.CacheItem = Nothing
          ' BOM sign-out cache dropped.
          BOMSignOutGrid_DATA.CacheItem = Nothing

          ' When screen is loaded, then change is made to field, re-enable filter button and close contentpanel
          If _cfg.IsInitialised Then
            ' Only after the first load does a filter change hide the content and require Filter
            ' to be clicked again; during start-up the panel is left alone.
            _cfg.IsFilterButtonClicked = False
            ' Content stays hidden until the filters are applied again.
            _cfg.SetContentPanelVisibility(False)
          End If
          ' Tab and button permissions are recomputed from the new, now empty, job selection.
          RefreshState()

          'Run the custom method ClientIDFilterComboBox_SelectedValueChanged
          _cfg.CustomMethodResult = _cfg.CustomMethods.ClientIDFilterComboBox_SelectedValueChanged(sender, e)

          ' If a user error message has been returned, display it
          If _cfg.CustomMethodResult.HasUserErrorMessage Then
            ' The custom method's message is shown whether or not it succeeded, and it runs after
            ' the built-in work.
            MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserErrorMessage)
          End If

        End With

      Catch ex As ZALRONOR.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub

    ''' <summary>
    ''' The job filter drives the purchase-order tab filter and every grid; it mirrors the client
    ''' handler one level down.
    ''' </summary>
    Public Sub JobIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

      ' Failures abort the screen through the Finally block.
      Try
        ' Filter controls are reached through the With.
        With _cfg.Fields

          ' Enable FilterButton if validation is satisfied
          If _cfg.DataBinder.Filters_IsValid Then
            ' Filter button shown only while all filters validate.
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
          Else
            ' Hidden otherwise.
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
          End If

          ' Clear all filter fields dependant upon changes to field
          ' PurchaseOrderID
          .StockAllocation_PurchaseOrderIDFilterComboBox.SelectedValue = Nothing

          ' When value is selected, ensure value is valid then repopulate Filter combobox control data

          If .JobIDFilterComboBox.SelectedValue IsNot Nothing Then
            ' The purchase-order filter on the stock allocation tab is reset above and reloaded
            ' for the chosen job; a failed load aborts the screen.
            TAB_STOCKALLOCATION_FILTER_DATA.PurchaseOrderID_CACHEITEM = RENNONOR.DataLayer.PurchaseOrder_ByJob.Get(.JobIDFilterComboBox.SelectedValue)
            ' The failed CacheItem is carried in the exception.
            If Not TAB_STOCKALLOCATION_FILTER_DATA.PurchaseOrderID_CACHEITEM.Success Then Throw New ZALRONOR.Common.Structures.ScreenDataException(TAB_STOCKALLOCATION_FILTER_DATA.PurchaseOrderID_CACHEITEM)
            ' Events are suppressed so filling the combo does not run its own change handler,
            ' which would clear the cache and refresh the grid mid-update.
            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
            ' Value and display columns come from the purchase-order-by-job silo.
            .StockAllocation_PurchaseOrderIDFilterComboBox.Initialize(TAB_STOCKALLOCATION_FILTER_DATA.PurchaseOrderID_CACHEITEM.Data, ZALRONOR.Common.DAL.Silos.PurchaseOrder_ByJob.Fields.PURCHASEORDERID, ZALRONOR.Common.DAL.Silos.PurchaseOrder_ByJob.Fields.PURCHASEORDERNO)
            ' Suppression ends once the combo is filled.
            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
            ' The purchase-order combo is usable only while a job is chosen.
            .StockAllocation_PurchaseOrderIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
          Else
            ' With no job the purchase-order combo is emptied and disabled.
            .StockAllocation_PurchaseOrderIDFilterComboBox.Clear()
            ' Disabled through its dependency permission.
            .StockAllocation_PurchaseOrderIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
          End If

          ' Clear filterCacheitems all filter fields dependant upon changes to field
          Grid_DATA.CacheItem = Nothing
          ' All grid caches are dropped because every tab depends on the job.
          JobProduct_TotalGrid_DATA.CacheItem = Nothing
          ' Stock allocation cache dropped.
          StockAllocationGrid_DATA.CacheItem = Nothing
          ' BOM costing cache dropped.
          BOMCostingGrid_DATA.CacheItem = Nothing
          ' BOM sign-out cache dropped.
          BOMSignOutGrid_DATA.CacheItem = Nothing

          ' When screen is loaded, then change is made to field, re-enable filter button and close contentpanel
          If _cfg.IsInitialised Then
            ' After the first load, a job change hides the content until Filter is clicked.
            _cfg.IsFilterButtonClicked = False
            ' Content hidden until the filters are applied again.
            _cfg.SetContentPanelVisibility(False)
          End If
          ' The State used by RefreshState is built from this job's row, so tab visibility follows
          ' the new job at once.
          RefreshState()

          'Run the custom method JobIDFilterComboBox_SelectedValueChanged
          _cfg.CustomMethodResult = _cfg.CustomMethods.JobIDFilterComboBox_SelectedValueChanged(sender, e)

          ' If a user error message has been returned, display it
          If _cfg.CustomMethodResult.HasUserErrorMessage Then
            ' The message is shown whenever one is returned.
            MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserErrorMessage)
          End If

        End With

      Catch ex As ZALRONOR.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub

    ''' <summary>
    ''' A filter with no dependent controls: revalidate, clear caches, hide content after start-up
    ''' and recompute permissions.
    ''' </summary>
    Public Sub ProductTypeIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

      ' Failures abort the screen.
      Try
        ' Controls reached through the With.
        With _cfg.Fields

          ' Enable FilterButton if validation is satisfied
          If _cfg.DataBinder.Filters_IsValid Then
            ' Filter button shown only while all filters validate.
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
          Else
            ' Hidden otherwise.
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
          End If

          ' Clear filterCacheitems all filter fields dependant upon changes to field
          Grid_DATA.CacheItem = Nothing
          ' All grid caches dropped.
          JobProduct_TotalGrid_DATA.CacheItem = Nothing
          ' Stock allocation cache dropped.
          StockAllocationGrid_DATA.CacheItem = Nothing
          ' BOM costing cache dropped.
          BOMCostingGrid_DATA.CacheItem = Nothing
          ' BOM sign-out cache dropped.
          BOMSignOutGrid_DATA.CacheItem = Nothing
          ' When screen is loaded, then change is made to field, re-enable filter button and close contentpanel
          If _cfg.IsInitialised Then
            ' After the first load, content is hidden until Filter is clicked.
            _cfg.IsFilterButtonClicked = False
            ' Content hidden.
            _cfg.SetContentPanelVisibility(False)
          End If
          ' Permissions recomputed.
          RefreshState()

        End With

      Catch ex As ZALRONOR.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub

    ''' <summary>
    ''' Runs on every text change, so each keystroke clears the caches and hides the content after
    ''' start-up.
    ''' </summary>
    Public Sub DBSearchTextFilterTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)

      ' Failures abort the screen.
      Try
        ' Controls reached through the With.
        With _cfg.Fields

          ' Enable FilterButton if validation is satisfied
          If _cfg.DataBinder.Filters_IsValid Then
            ' Filter button shown only while all filters validate.
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
          Else
            ' Hidden otherwise.
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
          End If

          ' Clear filterCacheitems all filter fields dependant upon changes to field
          Grid_DATA.CacheItem = Nothing
          ' All grid caches dropped.
          JobProduct_TotalGrid_DATA.CacheItem = Nothing
          ' Stock allocation cache dropped.
          StockAllocationGrid_DATA.CacheItem = Nothing
          ' BOM costing cache dropped.
          BOMCostingGrid_DATA.CacheItem = Nothing
          ' BOM sign-out cache dropped.
          BOMSignOutGrid_DATA.CacheItem = Nothing
          ' When screen is loaded, then change is made to field, re-enable filter button and close contentpanel
          If _cfg.IsInitialised Then
            ' After the first load, content is hidden until Filter is clicked.
            _cfg.IsFilterButtonClicked = False
            ' Content hidden.
            _cfg.SetContentPanelVisibility(False)
          End If
          ' Permissions recomputed.
          RefreshState()

        End With

      Catch ex As ZALRONOR.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub

    ''' <summary>
    ''' Same pattern as the product type filter, run on each toggle.
    ''' </summary>
    Public Sub IsNotConsumableFilterCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)

      ' Failures abort the screen.
      Try
        ' Controls reached through the With.
        With _cfg.Fields

          ' Enable FilterButton if validation is satisfied
          If _cfg.DataBinder.Filters_IsValid Then
            ' Filter button shown only while all filters validate.
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
          Else
            ' Hidden otherwise.
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
          End If

          ' Clear filterCacheitems all filter fields dependant upon changes to field
          Grid_DATA.CacheItem = Nothing
          ' All grid caches dropped.
          JobProduct_TotalGrid_DATA.CacheItem = Nothing
          ' Stock allocation cache dropped.
          StockAllocationGrid_DATA.CacheItem = Nothing
          ' BOM costing cache dropped.
          BOMCostingGrid_DATA.CacheItem = Nothing
          ' BOM sign-out cache dropped.
          BOMSignOutGrid_DATA.CacheItem = Nothing
          ' When screen is loaded, then change is made to field, re-enable filter button and close contentpanel
          If _cfg.IsInitialised Then
            ' After the first load, content is hidden until Filter is clicked.
            _cfg.IsFilterButtonClicked = False
            ' Content hidden.
            _cfg.SetContentPanelVisibility(False)
          End If
          ' Permissions recomputed.
          RefreshState()

        End With

      Catch ex As ZALRONOR.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub

    ''' <summary>
    ''' A totals-tab checkbox reloads only the totals grid at once, without touching the filter
    ''' panel or other tabs.
    ''' </summary>
    Public Sub JobProduct_Total_IsPurchaseReqFilterCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)

      ' Failures abort the screen.
      Try
        ' The handler works through _cfg rather than the With.
        With _cfg.Fields
          ' The tally is raised while the cache is cleared so any refresh fired in between is
          ' skipped by RefreshGrids_JobProduct_TotalTab.
          _cfg.TabFilterEventTally.Increment()
          ' Only the totals cache is dropped; the other four tabs keep their data.
          JobProduct_TotalGrid_DATA.CacheItem = Nothing
          ' The tally is lowered before the explicit refresh below, otherwise that refresh would
          ' be skipped too.
          _cfg.TabFilterEventTally.Decrement()
          ' Called through _cfg.BusinessLogic, the screen's BusinessLogic instance.
          _cfg.BusinessLogic.RefreshGrids_JobProduct_TotalTab(sender, e)
        End With

      Catch ex As ZALRONOR.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub

    ''' <summary>
    ''' Same sequence as the purchase-required checkbox.
    ''' </summary>
    Public Sub JobProduct_Total_IsOnOrderFilterCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)

      ' Failures abort the screen.
      Try
        ' Works through _cfg.
        With _cfg.Fields
          ' Tally raised around the cache clear.
          _cfg.TabFilterEventTally.Increment()
          ' Only the totals cache is dropped.
          JobProduct_TotalGrid_DATA.CacheItem = Nothing
          ' Lowered before the refresh so it is not skipped.
          _cfg.TabFilterEventTally.Decrement()
          ' Reloads the totals tab only.
          _cfg.BusinessLogic.RefreshGrids_JobProduct_TotalTab(sender, e)
        End With

      Catch ex As ZALRONOR.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub

    ''' <summary>
    ''' Same sequence as the other totals checkboxes.
    ''' </summary>
    Public Sub JobProduct_Total_IsInstockFilterCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)

      ' Failures abort the screen.
      Try
        ' Works through _cfg.
        With _cfg.Fields
          ' Tally raised around the cache clear.
          _cfg.TabFilterEventTally.Increment()
          ' Only the totals cache is dropped.
          JobProduct_TotalGrid_DATA.CacheItem = Nothing
          ' Lowered before the refresh.
          _cfg.TabFilterEventTally.Decrement()
          ' Reloads the totals tab only.
          _cfg.BusinessLogic.RefreshGrids_JobProduct_TotalTab(sender, e)
        End With

      Catch ex As ZALRONOR.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub

    ''' <summary>
    ''' Same tally-guarded reload, applied to the stock allocation grid.
    ''' </summary>
    Public Sub StockAllocation_PurchaseOrderIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

      ' Failures abort the screen.
      Try
        ' Works through _cfg.
        With _cfg.Fields
          ' Tally raised around the cache clear.
          _cfg.TabFilterEventTally.Increment()
          ' Only the stock allocation cache is dropped.
          StockAllocationGrid_DATA.CacheItem = Nothing
          ' Lowered before the refresh so it runs.
          _cfg.TabFilterEventTally.Decrement()
          ' Reloads the stock allocation tab only.
          _cfg.BusinessLogic.RefreshGrids_StockAllocationTab(sender, e)
        End With

      Catch ex As ZALRONOR.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub

    ''' <summary>
    ''' Switches the screen in and out of modal mode and sets Save and Cancel; modal means the data
    ''' binder or the main grid has unsaved changes.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(Optional ByVal userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType = RalnoRo.WinForms.Constants.UserInteractionType.None, Optional ByVal gridName As String = Nothing)

      ' Holds the permission given to controls that are disabled in modal mode.
      Dim modalPermissionType As RalnoRo.WinForms.Security.PermissionType
      ' Holds the permission given to controls that are hidden in modal mode.
      Dim neutralPermissionType As RalnoRo.WinForms.Security.PermissionType
      ' Always True here, so gridsAreValid is simply the result of Grid_IsValid.
      Dim modalActiveWindow As Boolean = True

      ' Controls below are reached through the With.
      With _cfg.Fields

        ' Refresh isModal Object
        Dim isModal As Boolean = _cfg.DataBinder.IsDirty Or _cfg.Fields.Grid.IsDirty
        ' Computed on every call, even when the modal state does not change, because Save depends
        ' on it.
        Dim gridsAreValid As Boolean = modalActiveWindow And Grid_IsValid()

        ' Refresh controls permissions if isModal status has changed
        If Not isModal = _isModal Then

          ' Stored first, so the block runs once per change of state rather than on every edit.
          _isModal = isModal

          ' Set MainForm isModal status
          App.MainForm.IsModal = isModal

          ' Set modal permission type for screen control
          If isModal = True Then
            ' Modal: navigation and filter inputs are disabled, and action buttons are hidden.
            modalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
            ' Action buttons are hidden in modal mode.
            neutralPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
          Else
            ' Not modal: both kinds are enabled again.
            modalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
            ' Action buttons are enabled outside modal mode.
            neutralPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
          End If

          'Screen top menu and screen tabs enabled/disabled (remember to consider modal dialogs). Desktop toolbar does not need to be changed.
          App.MainForm.SetNonActiveWindows(modalPermissionType, neutralPermissionType)
          ' The main form's side and top menus follow the modal state.
          App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = modalPermissionType
          ' Top menu follows the modal state.
          App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = modalPermissionType

          'Screen tab controls
          SetScreenTabModalPermissionType("Main", modalPermissionType)

          ' Form Controls
          .ClientIDFilterComboBox.ControlPermissions.ModalPermissionType = modalPermissionType
          ' Filter inputs are disabled while edits are pending, so the filters cannot change under
          ' unsaved rows.
          .JobIDFilterComboBox.ControlPermissions.ModalPermissionType = modalPermissionType
          ' Disabled like the other filter inputs.
          .ProductTypeIDFilterComboBox.ControlPermissions.ModalPermissionType = modalPermissionType
          ' Disabled like the other filter inputs.
          .DBSearchTextFilterTextBox.ControlPermissions.ModalPermissionType = modalPermissionType
          ' Disabled like the other filter inputs.
          .IsNotConsumableFilterCheckBox.ControlPermissions.ModalPermissionType = modalPermissionType


          ' The Filter and Clear buttons are hidden in modal mode.
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = neutralPermissionType
          ' Hidden in modal mode.
          .FilterPanelClearButton.ControlPermissions.ModalPermissionType = neutralPermissionType


          ' Navigation buttons hidden in modal mode.
          .EditJobButton.ControlPermissions.ModalPermissionType = neutralPermissionType
          ' Hidden in modal mode.
          .ViewProductionListButton.ControlPermissions.ModalPermissionType = neutralPermissionType
          ' Hidden in modal mode.
          .EditProductionListButton.ControlPermissions.ModalPermissionType = neutralPermissionType

          ' A GridChange leaves the grid's own modal permission untouched so the user can keep
          ' editing; paging and row selection set it like the other controls.
          Select Case userInteractionType
            ' Empty case: the grid stays as it is for grid edits.
            Case RalnoRo.WinForms.Constants.UserInteractionType.GridChange
            ' Paging sets the grid's modal permission.
            Case RalnoRo.WinForms.Constants.UserInteractionType.Paging
              ' Grid permission follows the modal state on paging.
              .Grid.ControlPermissions.ModalPermissionType = modalPermissionType
            ' Row selection sets it too.
            Case RalnoRo.WinForms.Constants.UserInteractionType.RowSelection
              ' Grid permission follows the modal state on row selection.
              .Grid.ControlPermissions.ModalPermissionType = modalPermissionType
          End Select

          ' Add buttons hidden in modal mode.
          .Main_AddJobProductButton.ControlPermissions.ModalPermissionType = neutralPermissionType
          ' Hidden in modal mode.
          .Main_AddProductSelection_CreateFromJobButton.ControlPermissions.ModalPermissionType = neutralPermissionType
          ' Hidden in modal mode.
          .Main_AddProductButton.ControlPermissions.ModalPermissionType = neutralPermissionType
          ' The grid's own row buttons are disabled rather than hidden.
          Fields.Grid_Columns.Child.EditJobProductItemButton.ControlPermissions.ModalPermissionType = modalPermissionType
          ' The dropdown button is disabled rather than hidden.
          Fields.Grid_Columns.GridDropdownButton.ControlPermissions.ModalPermissionType = modalPermissionType

        End If

        ' Enable/Disable Save and Cancel buttons (including Alt+S and Alt+C)
        If Not isModal Then
          ' Save is hidden when nothing is pending and enabled only when edits are pending and
          ' every row is valid. Example: a row with ItemQty -1 is marked invalid, so Save stays
          ' hidden until it is corrected or deleted.
          .MainSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
        ElseIf gridsAreValid Then
          ' Modal with all rows valid: Save enabled.
          .MainSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
        Else
          ' Modal with an invalid row: Save hidden.
          .MainSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
        End If

        ' Cancel is available only while edits are pending.
        If isModal Then
          ' Enabled in modal mode.
          .MainCancelButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
        Else
          ' Hidden otherwise.
          .MainCancelButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
        End If

        'Grid
        .Grid.ApplyPermissionType()

      End With
    End Sub

    ''' <summary>
    ''' Gives every screen tab except the named one the same modal permission; a name matching no
    ''' tab excludes none.
    ''' </summary>
    Friend Sub SetScreenTabModalPermissionType(ByVal excludeScreenTab As String, ByVal permissionType As RalnoRo.WinForms.Security.PermissionType)

      'Assign the designated permission type to all screen tabs (except the tab excluded)
      With _cfg.Fields
        ' Comparison is against fixed tab names, so renaming a tab means changing these strings.
        If Not excludeScreenTab = "Main" Then .MainTab.ControlPermissions.ModalPermissionType = permissionType
        ' Excluded only when the name is JobProduct_Total.
        If Not excludeScreenTab = "JobProduct_Total" Then .JobProduct_TotalTab.ControlPermissions.ModalPermissionType = permissionType
        ' Excluded only when the name is StockAllocation.
        If Not excludeScreenTab = "StockAllocation" Then .StockAllocationTab.ControlPermissions.ModalPermissionType = permissionType
        ' Excluded only when the name is BOMCostingReport.
        If Not excludeScreenTab = "BOMCostingReport" Then .BOMCostingReportTab.ControlPermissions.ModalPermissionType = permissionType
        ' Excluded only when the name is BOMSignOutSheet.
        If Not excludeScreenTab = "BOMSignOutSheet" Then .BOMSignOutSheetTab.ControlPermissions.ModalPermissionType = permissionType
        ' Excluded only when the name is BOMCosting.
        If Not excludeScreenTab = "BOMCosting" Then .BOMCostingTab.ControlPermissions.ModalPermissionType = permissionType
        ' Excluded only when the name is BOMSignOut.
        If Not excludeScreenTab = "BOMSignOut" Then .BOMSignOutTab.ControlPermissions.ModalPermissionType = permissionType
      End With
    End Sub

    ''' <summary>
    ''' Decides whether Save may be offered, using the ISVALID flags Grid_GridChanged stores on each
    ''' row.
    ''' </summary>
    Public Function Grid_IsValid() As Boolean

      ' Works on the main grid only.
      With _cfg.Fields

        'Return true if the Grid is empty or the security is hidden
        If .Grid.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden OrElse
           .Grid.Data Is Nothing Then
          ' A hidden grid or one with no data never blocks saving.
          Return True
        End If

        'Return true if all of the rows are valid, or the current non-dirty
        Dim query = .Grid.Data.AsEnumerable.Where(Function(row) row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName) = False).Select(Function(row) row)
        ' With no row flagged invalid and the grid dirty on a new current row, that row is
        ' validated directly through Grid_RowIsValid instead of relying on its stored flag.
        If query.Any = False AndAlso _
                 .Grid.IsDirty AndAlso _
                 .Grid.IsCurrentRowNew Then
          ' CurrentRow(True) is the row validated here.
          Return Grid_RowIsValid(.Grid.CurrentRow(True))
          'If not, return false
        Else
          ' Otherwise valid exactly when no row's ISVALID is False.
          Return Not query.Any
        End If

      End With
    End Function

    ''' <summary>
    ''' A row is valid when it is marked deleted, or when ItemQty is present and not negative.
    ''' Examples: qty 0 is valid, -1 is invalid, empty is invalid, and a deleted row with -5 is
    ''' valid.
    ''' </summary>
    Public Function Grid_RowIsValid(ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow) As Boolean

      ' Only deletion and ItemQty are checked.
      With _cfg.Fields

        'If the row is deleted, return true
        If row.ValidationValue(Fields.Grid_Columns.COLUMN_ISDELETED) Then
          ' Deletion wins over all other checks.
          Return True
        ElseIf row.ValidationValue(Fields.Grid_Columns.ItemQty) Is Nothing Then
          ' An empty quantity is invalid.
          Return False
        ElseIf row.ValidationValue(Fields.Grid_Columns.ItemQty) < 0 Then
          ' Negative quantities are invalid; zero passes.
          Return False
        Else
          ' Any other value passes.
          Return True
        End If

      End With
    End Function

    ''' <summary>
    ''' Builds the State snapshot that RefreshState and RefreshState_Grid read; the five arguments
    ''' are positional, so their order must match State's constructor.
    ''' </summary>
    Protected Function GetState() As State
      ' Reads only the JobID filter combo and Grid_DATA.
      With _cfg.Fields
        ' The first flag is True with no job selected or no cached grid data. Each later flag is
        ' guarded by HasValue so the selected job's row is read only when a job is chosen, which
        ' makes every job flag False when none is.
        Dim newState As New State(Not .JobIDFilterComboBox.SelectedValue.HasValue OrElse _
                                          Grid_DATA.CacheItem Is Nothing, _
                                 .JobIDFilterComboBox.SelectedValue.HasValue AndAlso _
                                 GeneralHelpers.ExactMatch(.JobIDFilterComboBox.SelectedDataRow.Field(Of Boolean)(ZALRONOR.Common.DAL.Silos.Job_SimpleList.Fields.HASOPENPRODUCTIONLIST), False),
                                 .JobIDFilterComboBox.SelectedValue.HasValue AndAlso _
                                  GeneralHelpers.ExactMatch(.JobIDFilterComboBox.SelectedDataRow.Field(Of Boolean)(ZALRONOR.Common.DAL.Silos.Job_SimpleList.Fields.HASOPENPRODUCTIONLIST), True),
                                 .JobIDFilterComboBox.SelectedValue.HasValue AndAlso _
                                  GeneralHelpers.ExactMatch(.JobIDFilterComboBox.SelectedDataRow.Field(Of Boolean)(ZALRONOR.Common.DAL.Silos.Job_SimpleList.Fields.ISCURRENT), False),
                                  .JobIDFilterComboBox.SelectedValue.HasValue AndAlso _
                                  GeneralHelpers.ExactMatch(.JobIDFilterComboBox.SelectedDataRow.Field(Of Boolean)(ZALRONOR.Common.DAL.Silos.Job_SimpleList.Fields.ISREADYTOPURCHASE), False)
                                  )
        ' A new object each call, so callers never see a stale state.
        Return newState
      End With
    End Function

    ''' <summary>
    ''' Resets and reapplies tab and button permissions from the State snapshot, switching to the
    ''' default tab when the selected tab becomes hidden.
    ''' </summary>
    Public Sub RefreshState()

      ' Failures abort the screen through the Finally block.
      Try
        ' Controls reached through the With.
        With _cfg.Fields

          'See security specs document.

          'Return if screen tab filter is in progress
          If _cfg.IsScreenTabFilterRefreshInProgress Then
            ' Nothing is recomputed while a screen tab filter refresh is under way.
            Exit Sub
          End If

          ' A fresh snapshot is taken on each call.
          Dim currentState As State = GetState()

          'Build permision state embedded objects
          .MainTab.ControlPermissions.ResetState()
          ' Every tab is reset before the rules, so a hidden tab returns once its condition
          ' clears.
          .JobProduct_TotalTab.ControlPermissions.ResetState()
          ' Reset so a previous hide can clear.
          .StockAllocationTab.ControlPermissions.ResetState()
          ' Reset so a previous hide can clear.
          .BOMCostingReportTab.ControlPermissions.ResetState()
          ' Reset so a previous hide can clear.
          .BOMSignOutSheetTab.ControlPermissions.ResetState()
          ' Reset so a previous hide can clear.
          .BOMCostingTab.ControlPermissions.ResetState()
          ' Reset so a previous hide can clear.
          .BOMSignOutTab.ControlPermissions.ResetState()
          ' The selected tab is reset a second time by name.
          If .Tabs.SelectedTab = .MainTab.Name Then .MainTab.ControlPermissions.ResetState()
          ' The Save button's state is reset only when the Main tab is selected, matching where
          ' its state is set and applied below.
          If .Tabs.SelectedTab = .MainTab.Name Then .MainSaveButton.ControlPermissions.ResetState()
          ' Selected-tab reset by name.
          If .Tabs.SelectedTab = .JobProduct_TotalTab.Name Then .JobProduct_TotalTab.ControlPermissions.ResetState()
          ' Selected-tab reset by name.
          If .Tabs.SelectedTab = .StockAllocationTab.Name Then .StockAllocationTab.ControlPermissions.ResetState()
          ' Selected-tab reset by name.
          If .Tabs.SelectedTab = .BOMCostingReportTab.Name Then .BOMCostingReportTab.ControlPermissions.ResetState()
          ' Selected-tab reset by name.
          If .Tabs.SelectedTab = .BOMSignOutSheetTab.Name Then .BOMSignOutSheetTab.ControlPermissions.ResetState()
          ' Selected-tab reset by name.
          If .Tabs.SelectedTab = .BOMCostingTab.Name Then .BOMCostingTab.ControlPermissions.ResetState()
          ' Selected-tab reset by name.
          If .Tabs.SelectedTab = .BOMSignOutTab.Name Then .BOMSignOutTab.ControlPermissions.ResetState()

          ' The totals tab checkboxes are reset and applied here but get no state rules.
          .JobProduct_Total_IsPurchaseReqFilterCheckBox.ControlPermissions.ResetState()
          ' Reset with no rule of its own.
          .JobProduct_Total_IsOnOrderFilterCheckBox.ControlPermissions.ResetState()
          ' Reset with no rule of its own.
          .JobProduct_Total_IsInstockFilterCheckBox.ControlPermissions.ResetState()
          ' Each button is reset before its rules run below.
          .EditJobButton.ControlPermissions.ResetState()
          ' Reset before its rules.
          .ViewProductionListButton.ControlPermissions.ResetState()
          ' Reset before its rules.
          .EditProductionListButton.ControlPermissions.ResetState()

          ' Add buttons are reset before their rules.
          .Main_AddJobProductButton.ControlPermissions.ResetState()
          ' Reset before its rules.
          .Main_AddProductSelection_CreateFromJobButton.ControlPermissions.ResetState()
          ' Reset before its rules.
          .Main_AddProductButton.ControlPermissions.ResetState()
          ' Reset before its rules.
          .JobProduct_Total_EditReturnToStockListButton.ControlPermissions.ResetState()

          'Revert states if conditions are satisfied
          If currentState.HasNoJobIDFilterOrHasNoGridDataCacheItem Then .BOMCostingTab.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
          ' Whenever a tab is hidden and is the selected one, the default tab is selected, so the
          ' user is never left on a hidden tab. Example: no job chosen while on BOM costing moves
          ' the user to the default tab.
          If currentState.HasNoJobIDFilterOrHasNoGridDataCacheItem Then If .Tabs.SelectedTab = .BOMCostingTab.Name Then .Tabs.SelectDefaultTab()
          ' BOM sign-out hidden without a job or cache.
          If currentState.HasNoJobIDFilterOrHasNoGridDataCacheItem Then .BOMSignOutTab.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
          ' Moves off BOM sign-out if it was selected.
          If currentState.HasNoJobIDFilterOrHasNoGridDataCacheItem Then If .Tabs.SelectedTab = .BOMSignOutTab.Name Then .Tabs.SelectDefaultTab()
          ' Without a job or cached data, the Main and totals tabs are disabled rather than
          ' hidden, so they stay in view.
          If currentState.HasNoJobIDFilterOrHasNoGridDataCacheItem Then .MainTab.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
          ' Save is disabled too, but only while the Main tab is selected.
          If currentState.HasNoJobIDFilterOrHasNoGridDataCacheItem Then If .Tabs.SelectedTab = .MainTab.Name Then .MainSaveButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
          ' Totals tab disabled without a job or cache.
          If currentState.HasNoJobIDFilterOrHasNoGridDataCacheItem Then .JobProduct_TotalTab.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled

          ' The BOM costing and sign-out tabs are hidden under both the has-open and has-no-open
          ' production list flags, as well as under the other conditions.
          If currentState.JobIDFilter_HasNoOpenProductionList Then .BOMCostingTab.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
          ' Moves off BOM costing if it was selected.
          If currentState.JobIDFilter_HasNoOpenProductionList Then If .Tabs.SelectedTab = .BOMCostingTab.Name Then .Tabs.SelectDefaultTab()
          ' BOM sign-out hidden under the same flag.
          If currentState.JobIDFilter_HasNoOpenProductionList Then .BOMSignOutTab.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
          ' Moves off BOM sign-out if it was selected.
          If currentState.JobIDFilter_HasNoOpenProductionList Then If .Tabs.SelectedTab = .BOMSignOutTab.Name Then .Tabs.SelectDefaultTab()

          ' An open production list hides the BOM tabs and disables Main, Save and the totals tab.
          If currentState.JobIDFilter_HasOpenProductionList Then .BOMCostingTab.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
          ' Moves off BOM costing if it was selected.
          If currentState.JobIDFilter_HasOpenProductionList Then If .Tabs.SelectedTab = .BOMCostingTab.Name Then .Tabs.SelectDefaultTab()
          ' BOM sign-out hidden.
          If currentState.JobIDFilter_HasOpenProductionList Then .BOMSignOutTab.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
          ' Moves off BOM sign-out if it was selected.
          If currentState.JobIDFilter_HasOpenProductionList Then If .Tabs.SelectedTab = .BOMSignOutTab.Name Then .Tabs.SelectDefaultTab()
          ' Main tab disabled.
          If currentState.JobIDFilter_HasOpenProductionList Then .MainTab.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
          ' Save disabled only while the Main tab is selected.
          If currentState.JobIDFilter_HasOpenProductionList Then If .Tabs.SelectedTab = .MainTab.Name Then .MainSaveButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
          ' Totals tab disabled.
          If currentState.JobIDFilter_HasOpenProductionList Then .JobProduct_TotalTab.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled

          ' A job that is not current hides the BOM tabs and disables the totals tab.
          If currentState.JobIDFilter_IsNotCurrent Then .BOMCostingTab.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
          ' Moves off BOM costing if it was selected.
          If currentState.JobIDFilter_IsNotCurrent Then If .Tabs.SelectedTab = .BOMCostingTab.Name Then .Tabs.SelectDefaultTab()
          ' BOM sign-out hidden.
          If currentState.JobIDFilter_IsNotCurrent Then .BOMSignOutTab.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
          ' Moves off BOM sign-out if it was selected.
          If currentState.JobIDFilter_IsNotCurrent Then If .Tabs.SelectedTab = .BOMSignOutTab.Name Then .Tabs.SelectDefaultTab()
          ' Totals tab disabled.
          If currentState.JobIDFilter_IsNotCurrent Then .JobProduct_TotalTab.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled

          ' A job not ready to purchase hides every tab except Main, moving the user to the
          ' default tab if needed. Example: on stock allocation when such a job is chosen, the tab
          ' disappears and the default tab is selected.
          If currentState.JobIDFilter_IsNotReadyToPurchase Then .JobProduct_TotalTab.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
          ' Moves off the totals tab if it was selected.
          If currentState.JobIDFilter_IsNotReadyToPurchase Then If .Tabs.SelectedTab = .JobProduct_TotalTab.Name Then .Tabs.SelectDefaultTab()
          ' Stock allocation hidden.
          If currentState.JobIDFilter_IsNotReadyToPurchase Then .StockAllocationTab.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
          ' Moves off stock allocation if it was selected.
          If currentState.JobIDFilter_IsNotReadyToPurchase Then If .Tabs.SelectedTab = .StockAllocationTab.Name Then .Tabs.SelectDefaultTab()
          ' BOM costing report hidden.
          If currentState.JobIDFilter_IsNotReadyToPurchase Then .BOMCostingReportTab.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
          ' Moves off it if it was selected.
          If currentState.JobIDFilter_IsNotReadyToPurchase Then If .Tabs.SelectedTab = .BOMCostingReportTab.Name Then .Tabs.SelectDefaultTab()
          ' BOM sign-out sheet hidden.
          If currentState.JobIDFilter_IsNotReadyToPurchase Then .BOMSignOutSheetTab.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
          ' Moves off it if it was selected.
          If currentState.JobIDFilter_IsNotReadyToPurchase Then If .Tabs.SelectedTab = .BOMSignOutSheetTab.Name Then .Tabs.SelectDefaultTab()

          ' BOM costing hidden under the same flag.
          If currentState.JobIDFilter_IsNotReadyToPurchase Then .BOMCostingTab.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
          ' Moves off BOM costing if it was selected.
          If currentState.JobIDFilter_IsNotReadyToPurchase Then If .Tabs.SelectedTab = .BOMCostingTab.Name Then .Tabs.SelectDefaultTab()
          ' BOM sign-out hidden.
          If currentState.JobIDFilter_IsNotReadyToPurchase Then .BOMSignOutTab.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
          ' Moves off BOM sign-out if it was selected.
          If currentState.JobIDFilter_IsNotReadyToPurchase Then If .Tabs.SelectedTab = .BOMSignOutTab.Name Then .Tabs.SelectDefaultTab()


          ' Edit Job is hidden without a job or cached data.
          If currentState.HasNoJobIDFilterOrHasNoGridDataCacheItem Then .EditJobButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
          ' View Production List is hidden without a job or cache.
          If currentState.HasNoJobIDFilterOrHasNoGridDataCacheItem Then .ViewProductionListButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
          ' View is hidden when the job has no open list and Edit is hidden when it has one, so
          ' for a given job the two buttons split on that flag.
          If currentState.JobIDFilter_HasNoOpenProductionList Then .ViewProductionListButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
          ' Edit Production List is hidden without a job or cache.
          If currentState.HasNoJobIDFilterOrHasNoGridDataCacheItem Then .EditProductionListButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
          ' Hidden when an open production list exists.
          If currentState.JobIDFilter_HasOpenProductionList Then .EditProductionListButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
          ' Hidden for a job that is not current.
          If currentState.JobIDFilter_IsNotCurrent Then .EditProductionListButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
          ' Hidden for a job not ready to purchase.
          If currentState.JobIDFilter_IsNotReadyToPurchase Then .EditProductionListButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden


          ' Add Job Product is hidden without a job or cache, with an open production list, or for
          ' a job that is not current.
          If currentState.HasNoJobIDFilterOrHasNoGridDataCacheItem Then .Main_AddJobProductButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
          ' Hidden when an open production list exists.
          If currentState.JobIDFilter_HasOpenProductionList Then .Main_AddJobProductButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
          ' Hidden for a job that is not current.
          If currentState.JobIDFilter_IsNotCurrent Then .Main_AddJobProductButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
          ' The create-from-job button ignores the not-current flag; it follows only the first two
          ' conditions.
          If currentState.HasNoJobIDFilterOrHasNoGridDataCacheItem Then .Main_AddProductSelection_CreateFromJobButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
          ' Hidden when an open production list exists.
          If currentState.JobIDFilter_HasOpenProductionList Then .Main_AddProductSelection_CreateFromJobButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
          ' Add Product likewise follows only the first two conditions.
          If currentState.HasNoJobIDFilterOrHasNoGridDataCacheItem Then .Main_AddProductButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
          ' Hidden when an open production list exists.
          If currentState.JobIDFilter_HasOpenProductionList Then .Main_AddProductButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
          ' Edit Return To Stock List uses the same three conditions as Add Job Product.
          If currentState.HasNoJobIDFilterOrHasNoGridDataCacheItem Then .JobProduct_Total_EditReturnToStockListButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
          ' Hidden when an open production list exists.
          If currentState.JobIDFilter_HasOpenProductionList Then .JobProduct_Total_EditReturnToStockListButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
          ' Hidden for a job that is not current.
          If currentState.JobIDFilter_IsNotCurrent Then .JobProduct_Total_EditReturnToStockListButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden


          'Apply permission states to controls
          .JobProduct_Total_IsPurchaseReqFilterCheckBox.ControlPermissions.ApplyPermissionType()
          ' States only take effect once applied, so each control reset above is applied here.
          .JobProduct_Total_IsOnOrderFilterCheckBox.ControlPermissions.ApplyPermissionType()
          ' Applied after its reset.
          .JobProduct_Total_IsInstockFilterCheckBox.ControlPermissions.ApplyPermissionType()
          ' Applied after its rules.
          .EditJobButton.ControlPermissions.ApplyPermissionType()
          ' Applied after its rules.
          .ViewProductionListButton.ControlPermissions.ApplyPermissionType()
          ' Applied after its rules.
          .EditProductionListButton.ControlPermissions.ApplyPermissionType()
          ' Applied after its rules.
          .Main_AddJobProductButton.ControlPermissions.ApplyPermissionType()
          ' Applied after its rules.
          .Main_AddProductSelection_CreateFromJobButton.ControlPermissions.ApplyPermissionType()
          ' Applied after its rules.
          .Main_AddProductButton.ControlPermissions.ApplyPermissionType()
          ' Applied after its rules.
          .JobProduct_Total_EditReturnToStockListButton.ControlPermissions.ApplyPermissionType()


          ' Every tab is applied, then the selected one again below.
          .MainTab.ControlPermissions.ApplyPermissionType()
          ' Applied after its rules.
          .JobProduct_TotalTab.ControlPermissions.ApplyPermissionType()
          ' Applied after its rules.
          .StockAllocationTab.ControlPermissions.ApplyPermissionType()
          ' Applied after its rules.
          .BOMCostingReportTab.ControlPermissions.ApplyPermissionType()
          ' Applied after its rules.
          .BOMSignOutSheetTab.ControlPermissions.ApplyPermissionType()

          ' The BOM tabs are applied like the others.
          .BOMCostingTab.ControlPermissions.ApplyPermissionType()
          ' Applied after its rules.
          .BOMSignOutTab.ControlPermissions.ApplyPermissionType()

          ' The selected tab is applied a second time by name.
          If .Tabs.SelectedTab = .MainTab.Name Then .MainTab.ControlPermissions.ApplyPermissionType()
          ' Save is applied only on the Main tab, the only tab where its state was reset and set.
          If .Tabs.SelectedTab = .MainTab.Name Then .MainSaveButton.ControlPermissions.ApplyPermissionType()
          ' Selected-tab apply by name.
          If .Tabs.SelectedTab = .JobProduct_TotalTab.Name Then .JobProduct_TotalTab.ControlPermissions.ApplyPermissionType()
          ' Selected-tab apply by name.
          If .Tabs.SelectedTab = .StockAllocationTab.Name Then .StockAllocationTab.ControlPermissions.ApplyPermissionType()
          ' Selected-tab apply by name.
          If .Tabs.SelectedTab = .BOMCostingReportTab.Name Then .BOMCostingReportTab.ControlPermissions.ApplyPermissionType()
          ' Selected-tab apply by name.
          If .Tabs.SelectedTab = .BOMSignOutSheetTab.Name Then .BOMSignOutSheetTab.ControlPermissions.ApplyPermissionType()

          ' Selected-tab apply by name.
          If .Tabs.SelectedTab = .BOMCostingTab.Name Then .BOMCostingTab.ControlPermissions.ApplyPermissionType()
          ' Selected-tab apply by name.
          If .Tabs.SelectedTab = .BOMSignOutTab.Name Then .BOMSignOutTab.ControlPermissions.ApplyPermissionType()

        End With

      Catch ex As ZALRONOR.Common.Structures.ScreenDataException
        ' Data errors carry their own details into the abort.
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        ' Any other error is reported as ScreenUnhandledError with its stack trace.
        _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
      Finally
        ' Hands the screen to the critical-error path whenever the abort flag is set.
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub

    ''' <summary>
    ''' Saves the main grid; full success refreshes the whole screen, while failure reloads the grid
    ''' and shows how many rows failed.
    ''' </summary>
    Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As EventArgs)

      ' Only one grid is saved, so this flag is always True.
      Dim isGrid1 As Boolean = True
      ' Starts True so the save below always runs.
      Dim grid1IsSaveSuccess As Boolean = True
      ' Becomes True only when the grid reports a partial success.
      Dim isPartialSuccess As Boolean = False

      ' Controls reached through the With.
      With _cfg.Fields
        ' Guards every entry point, including Alt+S, so saving runs only while the button is
        ' Enabled.
        If Not (.MainSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled) Then
          ' Leaves without saving when Save is not Enabled.
          Exit Sub
        End If

        ' Save the Grid row
        If isGrid1 Then

          ' Save the Grid
          If grid1IsSaveSuccess Then grid1IsSaveSuccess = _cfg.DataBinder.Grid_Save()

          ' Set IsPartialSuccess
          If .Grid.IsPartialSuccess Then isPartialSuccess = True

          ' Display error message
          If .Grid.HasError Then
            ' Example: three failed rows give "3 record(s) could not be saved..."; the message is
            ' stored on the grid and shown only on the failure path below. Main_PostSave then runs
            ' only when the grid reported partial success, and its result is not checked.
            .Grid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .Grid.ErrorCount)
          Else
            ' Cleared when there are no errors, so an old message does not carry over.
            .Grid.SaveErrorMessage = Nothing
          End If

        End If

        'Post Save
        If isPartialSuccess Then _cfg.BusinessLogic.Main_PostSave()

        ' Refresh the screen if both grids save correctly
        If isGrid1 And grid1IsSaveSuccess Then
          ' A successful grid save refreshes the whole screen, which recomputes permissions and
          ' leaves modal mode.
          _cfg.Refresh()

        Else
          'If data was loaded into a grid where the save was successful then refresh that data
          If isGrid1 Then
            ' On failure only the grid is reloaded, then the stored message is shown if rows
            ' failed, so the red error icons can be clicked.
            _cfg.DataBinder.Refresh_Grid()
            ' Shown only when the grid has errors.
            If .Grid.HasError Then MessageBoxHelper.ShowOK(.Grid.SaveErrorMessage)
          End If

        End If
      End With

    End Sub

    ''' <summary>
    ''' Cancelling is a full screen refresh; no separate undo of grid edits happens here.
    ''' </summary>
    Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As EventArgs)

      ' The With only wraps the refresh call.
      With _cfg.Fields
        ' Refresh the screen
        _cfg.Refresh()
      End With

    End Sub

    ''' <summary>
    ''' Runs as focus leaves the grid.
    ''' </summary>
    Friend Sub Grid_Leave(ByVal sender As Object, ByVal e As System.EventArgs)
      ' CurrentRow(False) is checked for Nothing and for being a new row before the row is
      ' validated.
      With _cfg.Fields
        ' The new current row is dropped only when that row itself is invalid.
        If Not .Grid.CurrentRow(False) Is Nothing AndAlso .Grid.CurrentRow(False).IsNewRow AndAlso Not Grid_RowIsValid(.Grid.CurrentRow(True)) Then .Grid.DeleteCurrentRow()
      End With
    End Sub

    ''' <summary>
    ''' Runs the stock-required procedure after a partial save and reports whether it succeeded.
    ''' </summary>
    Friend Function Main_PostSave() As Boolean
      ' Controls are not read; the With only wraps the procedure call.
      With _cfg.Fields
        ' Stays True unless the procedure fails.
        Dim success As Boolean = True

        ' The procedure is called with no arguments, so nothing from this screen's filters or rows
        ' is passed to it.
        Dim procResult As Common.DAL.Framework.ProcResult = RENNONOR.DataLayer.StockAllocation_StockRequired.Execute()
        ' A failure always shows the procedure's user message.
        If Not procResult.Success Then
          ' False is returned on any failure.
          success = False
          ' Only non-validation failures are logged.
          If procResult.IsNotValidation Then Call MainForm.LogScreenProcResultError(procResult)
          ' The message box is shown for every failure.
          MessageBoxHelper.ShowOK(procResult.UserErrorMessage)
        End If

        ' The caller in MainSaveButton_Click does not read this value.
        Return success
      End With
    End Function
  End Class
End Namespace
