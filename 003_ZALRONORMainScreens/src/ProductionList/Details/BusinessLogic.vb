' Screen logic for a production list details screen: it reacts to toolbar buttons, shortcut keys,
' filter controls and a grid of production list items, and it keeps each control's permission in
' step with the list's state and with unsaved edits. Every member works through the shared
' Configuration held in _cfg, reaching its Fields, DataBinder, custom methods and data layer.
' State-based permissions come from GetState, which RefreshState and
' RefreshState_ProductionListItemGrid read. Edit-based locking comes from
' Main_RefreshControlPermissions, which is driven by grid changes. Saving, confirming and
' discarding call data layer procedures and then refresh or close the screen through _cfg.
Imports ZALRONOR.Common
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Helpers.RENNONOR
Imports ZALRONOR.Common.Structures
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security

Namespace ProductionList.Details
  Public Class BusinessLogic

    ''' <summary>
    ''' Shared screen configuration that every handler reads and writes; it is set once in the
    ''' constructor and never replaced.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Sub New(config As Configuration)
      _cfg = config
    End Sub

    ''' <summary>
    ''' Changing tab rebuilds the whole screen through _cfg.Refresh instead of refreshing only the
    ''' newly selected tab.
    ''' </summary>
    Friend Sub TabChanged(sender As Object, e As EventArgs)
      _cfg.Refresh()
    End Sub

    Public Sub VIEWSTOCK_MOVEMENTBUTTON_Click(sender As System.Object, e As System.EventArgs)
      With _cfg.Fields
        ' Opens the stock movement list with IsCurrent False and filters it by this production
        ' list's number.
        App.MainForm.OpenScreen(GetType(ZALRONOR.Main.Screens.Stock_Movement.List.Configuration), New ZALRONOR.Main.Screens.Stock_Movement.List.SpawnParameters() With { _
                                                                                                  .IsCurrent = False, .ProductionListNo = _cfg.Fields.ProductionListNo})
      End With
    End Sub

    Public Sub VIEWJOBPRODUCTBUTTON_Click(sender As System.Object, e As System.EventArgs)
      With _cfg.Fields
        ' Opens the job product details screen for the same client and job as this production
        ' list.
        App.MainForm.OpenScreen(GetType(ZALRONOR.Main.Screens.JobProduct.Details.Configuration), New ZALRONOR.Main.Screens.JobProduct.Details.SpawnParameters() With { _
                                                                                                  .ClientID = _cfg.Fields.ClientID, .JobID = _cfg.Fields.JobID})
      End With
    End Sub


    Public Sub ConfirmProductionListButton_Click(sender As System.Object, e As System.EventArgs)
      With _cfg.Fields
        ' This only delegates to ConfirmProductionList, which handles the prompt, the procedure
        ' calls and the refresh; its Boolean result is ignored here.
        _cfg.BusinessLogic.ConfirmProductionList()
      End With
    End Sub

    Public Sub DiscardProductionListButton_Click(sender As System.Object, e As System.EventArgs)
      With _cfg.Fields
        ' This only delegates to DiscardProductionList, which prompts the user, deletes the list
        ' and closes the screen; its Boolean result is ignored here.
        _cfg.BusinessLogic.DiscardProductionList()
      End With
    End Sub


    ''' <summary>
    ''' Keyboard shortcuts for the screen. F12 and F11 only move focus to Save or Cancel, while
    ''' Alt+S and Alt+C also run the click handlers. Every save and cancel shortcut works only while
    ''' the Main tab is selected, and the Alt shortcuts also require the target button to be
    ''' Editable, so a shortcut cannot get around a locked button.
    ''' </summary>
    Public Sub KeyDown(e As KeyEventArgs)
      With _cfg
        If e.KeyCode = Keys.F12 Then
          If .Fields.Tabs.SelectedTab = "Main" Then
            ' Focus moves only; nothing is saved until Enter or a click.
            _cfg.Fields.MainSaveButton.Select()
          End If
        ElseIf e.Alt And e.KeyCode = Keys.S Then 'save
          If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Editable AndAlso _
            .Fields.Tabs.SelectedTab = "Main" Then
            _cfg.Fields.MainSaveButton.Select()
            ' Focus is moved first so that any pending grid edit is committed before the save
            ' runs.
            _cfg.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
          End If
        ElseIf e.KeyCode = Keys.F11 Then
          If .Fields.Tabs.SelectedTab = "Main" Then
            _cfg.Fields.MainCancelButton.Select()
          End If
        ElseIf e.Alt And e.KeyCode = Keys.C Then 'cancel
          If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Editable AndAlso _
             .Fields.Tabs.SelectedTab = "Main" Then
            _cfg.Fields.MainCancelButton.Select()
            _cfg.BusinessLogic.CancelButton_Click(Nothing, Nothing)
          End If
        ElseIf e.KeyCode = Keys.F4 Then
          ' A filter panel column of width 0 means the panel is collapsed, so F4 points the user
          ' at the expand button; otherwise it points at the collapse button.
          If App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
            _cfg.Fields.FilterPanelExpandButton.Highlight()
          Else
            _cfg.Fields.FilterPanelCollapseButton.Highlight()
          End If
        ElseIf e.Alt And e.KeyCode = Keys.F Then
          If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Editable Then
            _cfg.Fields.FilterPanelFilterButton.Select()
            ' Alt+F runs the same path as clicking Filter, so the cache is cleared and the screen
            ' refreshes.
            _cfg.BusinessLogic.FilterButton_Click(Nothing, Nothing)
          End If
        ElseIf e.Alt And e.KeyCode = Keys.L Then
          ' Alt+L clears the filters only when the Clear button is editable.
          If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Editable Then
            _cfg.Fields.FilterPanelClearButton.Select()
            _cfg.BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
          End If
        End If
      End With
    End Sub


#Region " Refresh Grid "

    ''' <summary>
    ''' Prepares the main tab grid. The grid is initialised the first time it is needed, its
    ''' permissions are applied, and its data is rebound when the screen is not yet initialised,
    ''' when the grid is dirty, or when the cached ProductionListItemGrid_DATA reports it is no
    ''' longer valid.
    ''' </summary>
    Public Sub RefreshGrids_MainTab(sender As Object, e As EventArgs)
      If Not _cfg.Fields.ProductionListItemGrid.IsInitialised Then _cfg.Fields.ProductionListItemGrid.Initialise()
      _cfg.BusinessLogic.RefreshState_ProductionListItemGrid()
      If Not (_cfg.IsInitialised AndAlso Not _cfg.Fields.ProductionListItemGrid.IsDirty) OrElse Not ProductionListItemGrid_DATA.IsValid Then _cfg.DataBinder.Refresh_ProductionListItemGrid()
    End Sub

#End Region

#Region "Refresh State clubbed"

#Region "RefreshState"


#Region " ProductionListItemGrid "

#Region " RefreshState "

    ''' <summary>
    ''' Applies state-based permissions to the item grid and its editable columns. Each column is
    ''' reset to its default first, so a state change in either direction starts from a clean slate.
    ''' Once the list is no longer unconfirmed, the grid and its columns become read-only and the
    ''' delete button becomes inaccessible. Any failure marks the screen for abort and close.
    ''' </summary>
    Public Sub RefreshState_ProductionListItemGrid()
      Try
        With _cfg.Fields
          Dim currentState As State = GetState()
          'initialise to default permissions
          .ProductionListItemGrid.ControlPermissions.ResetState()
          ' Columns are reset one by one, so any new editable column must be added to the reset,
          ' state and apply blocks alike, or it keeps stale permissions.
          Fields.ProductionListItemGrid_Columns.DeleteButton.ControlPermissions.ResetState()
          Fields.ProductionListItemGrid_Columns.ProductTypeID.ControlPermissions.ResetState()
          Fields.ProductionListItemGrid_Columns.ProductID.ControlPermissions.ResetState()
          Fields.ProductionListItemGrid_Columns.ProductOptionID.ControlPermissions.ResetState()
          Fields.ProductionListItemGrid_Columns.StockLocationID.ControlPermissions.ResetState()
          Fields.ProductionListItemGrid_Columns.ActualItemQty.ControlPermissions.ResetState()


          If currentState.IsNotUnconfirmed Then .ProductionListItemGrid.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
          If currentState.IsNotUnconfirmed Then Fields.ProductionListItemGrid_Columns.ProductTypeID.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
          If currentState.IsNotUnconfirmed Then Fields.ProductionListItemGrid_Columns.ProductID.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
          If currentState.IsNotUnconfirmed Then Fields.ProductionListItemGrid_Columns.ProductOptionID.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
          If currentState.IsNotUnconfirmed Then Fields.ProductionListItemGrid_Columns.StockLocationID.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
          If currentState.IsNotUnconfirmed Then Fields.ProductionListItemGrid_Columns.ActualItemQty.ControlPermissions.StatePermissionType = PermissionType.ReadOnly


          If currentState.IsNotUnconfirmed Then Fields.ProductionListItemGrid_Columns.DeleteButton.ControlPermissions.StatePermissionType = PermissionType.Inaccessible

          ' State permissions have no effect until they are applied, and that happens only after
          ' every rule above has been evaluated.
          Fields.ProductionListItemGrid_Columns.DeleteButton.ControlPermissions.ApplyPermissionType()
          Fields.ProductionListItemGrid_Columns.ProductTypeID.ControlPermissions.ApplyPermissionType()
          Fields.ProductionListItemGrid_Columns.ProductID.ControlPermissions.ApplyPermissionType()
          Fields.ProductionListItemGrid_Columns.ProductOptionID.ControlPermissions.ApplyPermissionType()
          Fields.ProductionListItemGrid_Columns.StockLocationID.ControlPermissions.ApplyPermissionType()
          Fields.ProductionListItemGrid_Columns.ActualItemQty.ControlPermissions.ApplyPermissionType()
        End With

      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
      Finally
        ' This runs in Finally, so a critical error from either catch branch reaches the main form
        ' exactly once.
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub

#End Region

    ''' <summary>
    ''' Stores the row's validity in the hidden ISVALID column so ProductionListItemGrid_IsValid can
    ''' scan all rows cheaply, then recomputes Save and Cancel and the modal locking.
    ''' </summary>
    Public Sub ProductionListItemGrid_GridChanged(sender As Object, row As GridRow)
      If row IsNot Nothing Then row.Item(Fields.ProductionListItemGrid_Columns.COLUMN_ISVALID) = ProductionListItemGrid_RowIsValid(row)
      Main_RefreshControlPermissions(UserInteractionType.Grid, _cfg.Fields.ProductionListItemGrid.Name)
    End Sub


    ''' <summary>
    ''' Handles a cell edit. It revalidates the row, clears dependent lookups down the chain, and
    ''' finally runs the custom hook. Example: changing ProductTypeID clears ProductID and recurses
    ''' for ProductID, which clears ProductOptionID and recurses once more. ProductOptionID matches
    ''' no case, so the chain stops, and the custom hook runs once for each of the three columns.
    ''' </summary>
    Public Sub ProductionListItemGrid_CellValueChanged(sender As Object, column As GridColumn, row As GridRow)
      With _cfg.Fields

        ProductionListItemGrid_GridChanged(sender, row)

        Select Case column.ColumnName
          Case Fields.ProductionListItemGrid_Columns.ProductID.ColumnName
            ' A product option belongs to one product, so a new product invalidates the option
            ' that was chosen before.
            row.Item(Fields.ProductionListItemGrid_Columns.ProductOptionID) = Nothing
            ProductionListItemGrid_CellValueChanged(sender, Fields.ProductionListItemGrid_Columns.ProductOptionID, row)
            ProductionListItemGrid_GridChanged(sender, row)

          Case Fields.ProductionListItemGrid_Columns.ProductTypeID.ColumnName
            ' The product list is filtered by type, so a new type invalidates the selected product
            ' and, through the recursion, its option.
            row.Item(Fields.ProductionListItemGrid_Columns.ProductID) = Nothing
            ProductionListItemGrid_CellValueChanged(sender, Fields.ProductionListItemGrid_Columns.ProductID, row)
            ProductionListItemGrid_GridChanged(sender, row)
        End Select

        Try
          ' Exceptions from the custom hook are logged and not rethrown, so a failing hook never
          ' blocks the edit. A user error message it returns is shown but does not undo the
          ' change.
          _cfg.CustomMethodResult = _cfg.CustomMethods.ProductionListItemGrid_CellValueChanged(sender, row, column)
          If _cfg.CustomMethodResult.HasUserErrorMessage Then
            MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserErrorMessage)
          End If
        Catch ex As Exception
          MainForm.LogCustomMethodException(ex)
        End Try

      End With
    End Sub

    ''' <summary>
    ''' Runs before a cell editor opens. It stamps the parent ProductionListID on an unsaved row and
    ''' rebinds the editor's combo to the correct lookup list. Product and option lists depend on
    ''' the row's earlier choices; with no parent value the combo is bound to Nothing, so nothing
    ''' can be picked. A failed lookup throws ScreenDataException to the caller.
    ''' </summary>
    Public Sub ProductionListItemGrid_CellEditorInitialised(sender As Object, column As GridColumn, row As GridRow)
      With _cfg.Fields
        ' A row with no ProductionListItemID has not been saved yet, so it still needs the header
        ' key before it can be saved.
        If row.Item(Fields.ProductionListItemGrid_Columns.ProductionListItemID) Is Nothing Then
          If row.Item(Fields.ProductionListItemGrid_Columns.ProductionListID) Is Nothing Then
            row.Item(Fields.ProductionListItemGrid_Columns.ProductionListID) = .ProductionListID
          End If
        End If

        Select Case column.ColumnName
          Case Fields.ProductionListItemGrid_Columns.ProductTypeID.ColumnName
            ' Type and stock location lists are rebound only for unsaved rows; for saved rows the
            ' combo keeps whatever it is already bound to.
            If row.Item(Fields.ProductionListItemGrid_Columns.ProductionListItemID) Is Nothing Then
              Dim lookupItem As CacheItem = DataLayer.ProductType.Get(True)
              If Not lookupItem.Success Then Throw New ScreenDataException(lookupItem)
              .ProductionListItemGrid.RebindCombo(lookupItem.Data)
            End If
          Case Fields.ProductionListItemGrid_Columns.ProductID.ColumnName
            If row.Item(Fields.ProductionListItemGrid_Columns.ProductTypeID) IsNot Nothing Then
              ' The product list is narrowed to the row's current product type.
              Dim lookupItem As CacheItem = DataLayer.Product_SimpleList.Get(True, row.Item(Fields.ProductionListItemGrid_Columns.ProductTypeID))
              If Not lookupItem.Success Then Throw New ScreenDataException(lookupItem)
              .ProductionListItemGrid.RebindCombo(lookupItem.Data)
            Else
              .ProductionListItemGrid.RebindCombo(Nothing)
            End If
          Case Fields.ProductionListItemGrid_Columns.ProductOptionID.ColumnName
            If row.Item(Fields.ProductionListItemGrid_Columns.ProductID) IsNot Nothing Then
              ' The option list is narrowed to the row's current product.
              Dim lookupItem As CacheItem = DataLayer.ProductOption.Get(True, row.Item(Fields.ProductionListItemGrid_Columns.ProductID))
              If Not lookupItem.Success Then Throw New ScreenDataException(lookupItem)
              .ProductionListItemGrid.RebindCombo(lookupItem.Data)
            Else
              .ProductionListItemGrid.RebindCombo(Nothing)
            End If
          Case Fields.ProductionListItemGrid_Columns.StockLocationID.ColumnName
            If row.Item(Fields.ProductionListItemGrid_Columns.ProductionListItemID) Is Nothing Then
              Dim lookupItem As CacheItem = DataLayer.StockLocation.Get(True)
              If Not lookupItem.Success Then Throw New ScreenDataException(lookupItem)
              .ProductionListItemGrid.RebindCombo(lookupItem.Data)
            End If
        End Select

      End With
    End Sub

    ''' <summary>
    ''' Handles the row delete button. A row that is not newly added but has no ProductionListItemID
    ''' is refused. A row with no saved ID, as Nothing or DBNull, is removed from the grid outright.
    ''' A saved row has its ISDELETED flag toggled, so pressing delete again restores it. Every
    ''' successful path marks the grid dirty and revalidates.
    ''' </summary>
    Public Sub ProductionListItemGrid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
      With _cfg.Fields
        Select Case buttonName
          Case "PRODUCTIONLISTITEMGRID_DELETEBUTTON"
            If Not .ProductionListItemGrid.CurrentRow.IsAdded AndAlso .ProductionListItemGrid.CurrentRow.Item(Fields.ProductionListItemGrid_Columns.ProductionListItemID) Is Nothing Then
              MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database")
              Exit Sub
            End If

            'if the row is not persisted then delete the row completely
            If .ProductionListItemGrid.CurrentRow.Item(Fields.ProductionListItemGrid_Columns.ProductionListItemID) Is Nothing OrElse _
              .ProductionListItemGrid.CurrentRow.Item(Fields.ProductionListItemGrid_Columns.ProductionListItemID) Is DBNull.Value Then
              ' The row never reached the database, so removing it leaves nothing to delete on
              ' save.
              .ProductionListItemGrid.DeleteCurrentRow()
            Else
              'already in the database so toggle the isdeleted flag
              .ProductionListItemGrid.CurrentRow(False).Item(Fields.ProductionListItemGrid_Columns.COLUMN_ISDELETED) = Not (.ProductionListItemGrid.CurrentRow.Item(Fields.ProductionListItemGrid_Columns.COLUMN_ISDELETED))
            End If

            .ProductionListItemGrid.RepaintCurrentRow()
            ' Setting IsDirty makes Main_RefreshControlPermissions treat the screen as modal and
            ' enable Save.
            .ProductionListItemGrid.IsDirty = True
            ProductionListItemGrid_GridChanged(.ProductionListItemGrid, .ProductionListItemGrid.CurrentRow)


        End Select
      End With
    End Sub

    ''' <summary>
    ''' Shows a saved row error when the user clicks the red error button on a flagged row, with a
    ''' fallback text when the stored error text is empty.
    ''' </summary>
    Friend Sub ProductionListItemGrid_RowClick(sender As Object, column As GridColumn, row As GridRow)
      With _cfg.Fields
        If column.Equals(Fields.ProductionListItemGrid_Columns.COLUMN_ERRORBUTTON) AndAlso row.Item(Fields.ProductionListItemGrid_Columns.COLUMN_ERRORFLAG) Then
          If row.Item(Fields.ProductionListItemGrid_Columns.COLUMN_ERRORTEXT) <> "" Then
            MessageBoxHelper.ShowOK(row.Item(Fields.ProductionListItemGrid_Columns.COLUMN_ERRORTEXT))
          Else
            MessageBoxHelper.ShowOK("The error message could not be retrieved")
          End If
        End If
      End With
    End Sub


#End Region


#Region "Filters"

#Region "Filter Buttons"

    ''' <summary>
    ''' Dropping the cached grid data forces the next refresh to query again with the current filter
    ''' values.
    ''' </summary>
    Public Sub FilterButton_Click(sender As System.Object, e As System.EventArgs)
      With _cfg.Fields
        ProductionListItemGrid_DATA.CacheItem = Nothing
        _cfg.IsFilterButtonClicked = True
        _cfg.Refresh()
      End With
    End Sub

    ''' <summary>
    ''' Resets the filters to an empty state. The spawn parameters are replaced as well as the
    ''' visible filter controls, so values the screen was opened with are not applied again on
    ''' refresh.
    ''' </summary>
    Public Sub ClearFilterButton_Click(sender As System.Object, e As System.EventArgs)
      With _cfg.Fields
        ProductionListItemGrid_DATA.CacheItem = Nothing
        _cfg.SpawnParameters = New SpawnParameters()
        .ProductTypeIDFilterComboBox.SelectedValue = Nothing
        .DBSearchTextFilterTextBox.Value = Nothing
        _cfg.IsFilterButtonClicked = False
        _cfg.Refresh()
      End With
    End Sub

    ''' <summary>
    ''' After collapsing, focus moves to the first focusable control after the first control in the
    ''' content panel, so keyboard focus does not stay in the hidden filter area.
    ''' </summary>
    Public Sub CollapseFilterButton_Click(sender As System.Object, e As System.EventArgs)
      App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
      _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL), TableLayoutPanel).Controls(0), True)
    End Sub


    Public Sub ExpandFilterButton_Click(sender As System.Object, e As System.EventArgs)
      App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
      _cfg.SelectFirstFilter()
    End Sub

#End Region

#Region "Filter Field Entities"
    ''' <summary>
    ''' Any filter change makes the Filter button available only while the filters validate and
    ''' drops the cached data. After initialisation it also hides the content panel, so stale
    ''' results are not shown until Filter is clicked again.
    ''' </summary>
    Public Sub ProductTypeIDFilterComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)
      Try
        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Inaccessible
          End If
          ProductionListItemGrid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)

            'decided that changes in list filters does not warrant messagebox warning on focus shift 
          End If
        End With

      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub


    ''' <summary>
    ''' Same rules as the product type filter: button availability follows Filters_IsValid, the
    ''' cache is cleared, and results are hidden after initialisation.
    ''' </summary>
    Public Sub DBSearchTextFilterTextBox_TextChanged(sender As System.Object, e As System.EventArgs)
      Try
        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Inaccessible
          End If
          ProductionListItemGrid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
            'decided that changes in list filters does not warrant messagebox warning on focus shift 
          End If
        End With

      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

#End Region

#End Region

    ''' <summary>
    ''' Modal state applied by the last call to Main_RefreshControlPermissions. Keeping it means the
    ''' wider window and toolbar permissions are rewritten only when the dirty state changes. It
    ''' starts as False, so a first call while clean skips that block.
    ''' </summary>
    Dim lastModalTrueState_Main As Boolean

    ''' <summary>
    ''' Recomputes main tab permissions from unsaved changes. When the screen becomes dirty, menus,
    ''' the Report tab and filters become read-only, and action buttons plus other windows become
    ''' inaccessible. When it becomes clean, all of them become Editable again. Save and Cancel are
    ''' recomputed on every call.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)
      'refresh the toolbar permissions for main tab

      Dim viewPermission As Boolean = True
      Dim modalActiveWindows As PermissionType
      Dim modalNonActiveWindows As PermissionType

      With _cfg.Fields

        ' Dirty means either bound header fields or grid rows have unsaved changes.
        Dim isModal As Boolean = _cfg.DataBinder.IsDirty Or _cfg.Fields.ProductionListItemGrid.IsDirty
        Dim canSave As Boolean = viewPermission And ProductionListItemGrid_IsValid()

        ' The transition check keeps repeated grid events from reapplying the same window-wide
        ' permissions.
        If isModal <> lastModalTrueState_Main Then
          lastModalTrueState_Main = isModal
          App.MainForm.IsModal = isModal

          If isModal Then
            modalActiveWindows = PermissionType.ReadOnly
            modalNonActiveWindows = PermissionType.Inaccessible
          Else
            modalActiveWindows = PermissionType.Editable
            modalNonActiveWindows = PermissionType.Editable
          End If
          'setting the active window
          App.MainForm.SetNonActiveWindows(modalActiveWindows, modalNonActiveWindows)

          App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = modalActiveWindows
          App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = modalActiveWindows
          ' "Main" is excluded here, so only the other tabs are locked while the user edits on the
          ' Main tab.
          SetScreenTabModalPermissionType("Main", modalActiveWindows)
          .ProductTypeIDFilterComboBox.ControlPermissions.ModalPermissionType = modalActiveWindows
          .DBSearchTextFilterTextBox.ControlPermissions.ModalPermissionType = modalActiveWindows




          'setting the non active window controls permission
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = modalNonActiveWindows
          .FilterPanelClearButton.ControlPermissions.ModalPermissionType = modalNonActiveWindows
          .ConfirmProductionListButton.ControlPermissions.ModalPermissionType = modalNonActiveWindows
          .DiscardProductionListButton.ControlPermissions.ModalPermissionType = modalNonActiveWindows

          .ViewStock_MovementButton.ControlPermissions.ModalPermissionType = modalNonActiveWindows

          .ViewJobProductButton.ControlPermissions.ModalPermissionType = modalNonActiveWindows


          ' A Grid interaction leaves the grid's own modal permission alone so editing can
          ' continue; a refresh or reset applies the active-window permission to it.
          Select Case userInteractionType
            Case UserInteractionType.Grid
            Case UserInteractionType.DataBinderRefresh
              .ProductionListItemGrid.ControlPermissions.ModalPermissionType = modalActiveWindows
            Case UserInteractionType.ResetPageButton
              .ProductionListItemGrid.ControlPermissions.ModalPermissionType = modalActiveWindows

          End Select
        End If

        ' Save needs both unsaved changes and every grid row valid; for example, a dirty grid with
        ' one row missing its stock location keeps Save inaccessible.
        If isModal AndAlso canSave Then
          .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
        Else
          .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Inaccessible
        End If

        ' In create mode, with no ProductionListID, Cancel stays available even when nothing is
        ' dirty, so the user can close the new screen.
        If isModal OrElse Not .ProductionListID.HasValue Then
          .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
        Else
          .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Inaccessible
        End If

        .ProductionListItemGrid.ApplyPermissionType()
      End With

    End Sub


    ''' <summary>
    ''' Sets the modal permission on every tab except the one named, which keeps the tab being
    ''' edited usable.
    ''' </summary>
    Friend Sub SetScreenTabModalPermissionType(excludeScreenTab As String, tabPermissionType As PermissionType)
      With _cfg.Fields
        If excludeScreenTab <> "Main" Then .MainTab.ControlPermissions.ModalPermissionType = tabPermissionType
        If excludeScreenTab <> "Report" Then .ReportTab.ControlPermissions.ModalPermissionType = tabPermissionType
      End With
    End Sub

    ''' <summary>
    ''' True when the grid can be saved. An inaccessible grid or a grid with no data counts as
    ''' valid. Otherwise rows whose stored ISVALID flag is False make it invalid. When no such rows
    ''' exist but a dirty grid has a new current row, that row is validated directly, because its
    ''' flag may not have been written yet.
    ''' </summary>
    Public Function ProductionListItemGrid_IsValid() As Boolean
      With _cfg.Fields
        'check for rows that are invalid
        If .ProductionListItemGrid.ControlPermissions.CurrentPermissionType = PermissionType.Inaccessible OrElse .ProductionListItemGrid.Data Is Nothing Then Return True
        Dim inValidRows = From row In .ProductionListItemGrid.Data Where Not row.Field(Of Boolean?)(Fields.ProductionListItemGrid_Columns.COLUMN_ISVALID.ColumnName) Select row

        If Not inValidRows.Any AndAlso .ProductionListItemGrid.IsDirty AndAlso .ProductionListItemGrid.IsCurrentRowNew Then
          Return ProductionListItemGrid_RowIsValid(.ProductionListItemGrid.CurrentRow(True))
        Else
          Return Not inValidRows.Any
        End If
      End With
    End Function

    ''' <summary>
    ''' Row rule: a row marked deleted always passes; otherwise it needs a ProductID and a
    ''' StockLocationID and a quantity that is not negative. For example, a quantity of 0 passes and
    ''' -1 fails. Product type and product option are not required here.
    ''' </summary>
    Public Function ProductionListItemGrid_RowIsValid(row As GridRow) As Boolean
      With _cfg.Fields
        If CType(row.ValidationValue(Fields.ProductionListItemGrid_Columns.COLUMN_ISDELETED), Boolean) Then Return True
        If row.ValidationValue(Fields.ProductionListItemGrid_Columns.ProductID) Is Nothing Then Return False
        If row.ValidationValue(Fields.ProductionListItemGrid_Columns.StockLocationID) Is Nothing Then Return False
        If row.ValidationValue(Fields.ProductionListItemGrid_Columns.ActualItemQty) < 0 Then Return False

        Return True


      End With
    End Function

#End Region

#End Region

#Region "Refresh State"

    ''' <summary>
    ''' Builds the State that drives permissions from two facts: whether ProductionListID has a
    ''' value (Add mode when it does not) and how IsUnconfirmed matches False or True through
    ''' GeneralHelpers.ExactMatch.
    ''' </summary>
    Protected Function GetState() As State
      With _cfg.Fields
        Return New State( _
          Not .ProductionListID.HasValue, _
          .ProductionListID.HasValue, _
          GeneralHelpers.ExactMatch(.IsUnconfirmed, False), _
          GeneralHelpers.ExactMatch(.IsUnconfirmed, True) _
        )

      End With
    End Function

    ''' <summary>
    ''' Applies state-based permissions to the tabs and action buttons, using the same pattern of
    ''' reset, set and apply as the grid. In Add mode the Report tab and every action button become
    ''' inaccessible. Confirm and Discard also need an unconfirmed list, and View Stock Movement is
    ''' hidden while the list is unconfirmed.
    ''' </summary>
    Public Sub RefreshState()
      Try

        With _cfg.Fields

          Dim currentState As State = GetState()

          .MainTab.ControlPermissions.ResetState()
          .ReportTab.ControlPermissions.ResetState()

          If .Tabs.SelectedTab = .ReportTab.Name Then .ReportTab.ControlPermissions.ResetState()

          .ConfirmProductionListButton.ControlPermissions.ResetState()
          .DiscardProductionListButton.ControlPermissions.ResetState()

          .ViewStock_MovementButton.ControlPermissions.ResetState()

          .ViewJobProductButton.ControlPermissions.ResetState()

          If currentState.Add Then
            .ReportTab.ControlPermissions.StatePermissionType = PermissionType.Inaccessible
            ' The Report tab becomes inaccessible in Add mode, so a user sitting on it is moved
            ' back to the default tab.
            If .Tabs.SelectedTab = .ReportTab.Name Then .Tabs.SelectDefaultTab(False)
          End If

          If currentState.Add Then .ConfirmProductionListButton.ControlPermissions.StatePermissionType = PermissionType.Inaccessible
          If currentState.IsNotUnconfirmed Then .ConfirmProductionListButton.ControlPermissions.StatePermissionType = PermissionType.Inaccessible
          If currentState.Add Then .DiscardProductionListButton.ControlPermissions.StatePermissionType = PermissionType.Inaccessible
          If currentState.IsNotUnconfirmed Then .DiscardProductionListButton.ControlPermissions.StatePermissionType = PermissionType.Inaccessible

          If currentState.Add Then .ViewStock_MovementButton.ControlPermissions.StatePermissionType = PermissionType.Inaccessible
          If currentState.IsUnconfirmed Then .ViewStock_MovementButton.ControlPermissions.StatePermissionType = PermissionType.Inaccessible
          If currentState.Add Then .ViewJobProductButton.ControlPermissions.StatePermissionType = PermissionType.Inaccessible

          .ConfirmProductionListButton.ControlPermissions.ApplyPermissionType()
          .DiscardProductionListButton.ControlPermissions.ApplyPermissionType()
          .ViewStock_MovementButton.ControlPermissions.ApplyPermissionType()
          .ViewJobProductButton.ControlPermissions.ApplyPermissionType()
          .MainTab.ControlPermissions.ApplyPermissionType()
          .ReportTab.ControlPermissions.ApplyPermissionType()
          If .Tabs.SelectedTab = .ReportTab.Name Then .ReportTab.ControlPermissions.ApplyPermissionType()

        End With
      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

#End Region

#Region "Button Clicks"

    ''' <summary>
    ''' Saves the item grid. The permission check guards the direct calls from Alt+S and other code
    ''' paths. A full save refreshes the whole screen. A failed save only rebinds the grid and shows
    ''' a message, so rows with errors stay visible for correction.
    ''' </summary>
    Public Sub MainSaveButton_Click(sender As System.Object, e As System.EventArgs)

      'check, button clicked backdoor during screen construction
      Dim mainTabValid As Boolean = True
      Dim itemTabValid As Boolean = True
      Dim isPartialSuccess As Boolean = False

      With _cfg.Fields
        ' Leaving early keeps a save from running while the button is not Editable, such as during
        ' screen construction.
        If .MainSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.Editable Then Exit Sub

        If mainTabValid Then
          If itemTabValid Then itemTabValid = _cfg.DataBinder.ProductionListItemGrid_Save
          If .ProductionListItemGrid.IsPartialSuccess Then isPartialSuccess = True
          If .ProductionListItemGrid.HasError Then
            ' The message includes the failed row count; for example, an ErrorCount of 3 gives "3
            ' record(s) could not be saved. ..."
            .ProductionListItemGrid.SaveErrorMessage = $"{ .ProductionListItemGrid.ErrorCount} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes."
          Else
            .ProductionListItemGrid.SaveErrorMessage = Nothing
          End If
        End If

        If mainTabValid And itemTabValid Then
          _cfg.Refresh()
        ElseIf mainTabValid Then
          _cfg.DataBinder.Refresh_ProductionListItemGrid()
          If .ProductionListItemGrid.HasError Then MessageBoxHelper.ShowOK(.ProductionListItemGrid.SaveErrorMessage)
        End If
      End With
    End Sub


    ''' <summary>
    ''' In create mode the dirty flag is cleared and permissions are recomputed, which lifts the
    ''' modal locks, before the screen closes. For an existing list, _cfg.Refresh rebuilds the
    ''' screen.
    ''' </summary>
    Public Sub CancelButton_Click(sender As System.Object, e As System.EventArgs)
      With _cfg.Fields

        'create mode
        If Not .ProductionListID.HasValue Then
          _cfg.DataBinder.IsDirty = False
          Main_RefreshControlPermissions(UserInteractionType.ResetPageButton)
          App.MainForm.CloseScreen(_cfg)
          Exit Sub
        End If
        _cfg.Refresh()
      End With
    End Sub

    ''' <summary>
    ''' When focus leaves the grid, a new row that fails validation is removed, so an abandoned
    ''' blank row does not keep Save disabled.
    ''' </summary>
    Friend Sub ProductionListItemGrid_Leave(sender As Object, e As EventArgs)
      With _cfg.Fields
        'leave on add mode with active row
        If .ProductionListItemGrid.CurrentRow IsNot Nothing AndAlso .ProductionListItemGrid.CurrentRow.IsNewRow AndAlso Not ProductionListItemGrid_RowIsValid(.ProductionListItemGrid.CurrentRow(True)) Then .ProductionListItemGrid.DeleteCurrentRow()
      End With
    End Sub

    ''' <summary>
    ''' Ask the user to confirm, then confirm the production list, populate the current stock and refresh the screen.
    ''' </summary>
    ''' <returns>False if any validation or other error occurs or user selects No at the confirm message.</returns>
    ''' <remarks></remarks>
    Friend Function ConfirmProductionList() As Boolean

      ' The user is asked first; answering No returns False with nothing executed.
      With _cfg.Fields
        Dim confirmMessage As String
        confirmMessage = "This action will confirm this Production List and all its items. Are you sure you want to continue?"
        If Not String.IsNullOrEmpty(confirmMessage) Then
          If MessageBoxHelper.ShowYesNo(confirmMessage) = DialogResult.No Then Return False
        End If

        Dim success As Boolean = True

        'execute proc
        Dim result As ProcResult = DataLayer.ProductionList_Confirm.Execute( _
          .ProductionListID)
        ' Validation failures are only shown to the user, while other failures are also logged.
        ' The screen is refreshed before returning False.
        If Not result.Success Then
          success = False
          If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
          MessageBoxHelper.ShowOK(result.UserErrorMessage)
          _cfg.Refresh()
          Return False
        Else

          '* Populate Current Stock
          result = DataLayer.Movement_PopulateCurrentStock.Execute( _
            1, _
            Nothing, _
            Nothing, _
            Nothing)
          If Not result.Success Then
            success = False
            If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
            MessageBoxHelper.ShowOK(result.UserErrorMessage)
          End If
          _cfg.Refresh()
          If success Then MessageBoxHelper.ShowOK("The Production List has been confirmed")

          Return success


        End If
      End With
    End Function

    ''' <summary>
    ''' Ask the user to confirm, then delete the production list and close the screen.
    ''' </summary>
    ''' <returns>False if any validation or other error occurs or user selects No at the confirm message.</returns>
    ''' <remarks></remarks>
    Friend Function DiscardProductionList() As Boolean

      ' Same prompt pattern as ConfirmProductionList; answering No returns False before anything
      ' is deleted.
      With _cfg.Fields
        Dim confirmMessage As String
        confirmMessage = "This action will discard this Production List and all its items. Are you sure you want to continue?"
        If Not String.IsNullOrEmpty(confirmMessage) Then
          If MessageBoxHelper.ShowYesNo(confirmMessage) = DialogResult.No Then Return False
        End If

        Dim success As Boolean = True

        'execute proc
        Dim result As ProcResult = DataLayer.ProductionList.Delete( _
          .ProductionListID)
        ' A failed delete shows its message, logged too unless it is a validation failure, but the
        ' screen still closes below.
        If Not result.Success Then
          success = False
          If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
          MessageBoxHelper.ShowOK(result.UserErrorMessage)
        End If

        ' The screen closes whatever the delete result was, and the returned Boolean is the only
        ' sign of failure.
        MainForm.CloseScreen(_cfg)
        Return success


      End With
    End Function

#End Region

  End Class
End Namespace
