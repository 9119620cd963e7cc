' Drives a screen that lists supplier products in an editable grid with a filter panel. Every
' handler works through one shared configuration object, which holds the controls, the data binder
' and the screen flags. Changing a filter control re-checks the filters, drops the cached grid
' data and, once the screen is initialised, hides the content panel until Filter is pressed again.
' Grid edits write a per-row validity flag and then rebuild modal state and button permissions
' through Grid_RefreshControlPermissions, which relies on Grid_IsValid and Grid_RowIsValid.
' Keyboard shortcuts call the same click handlers as the buttons, and Filter, Clear, Save and
' Cancel all finish with a configuration refresh.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security

Namespace SupplierProduct.List
  ''' <summary>
  ''' Holds no screen state of its own apart from the last modal flag. Fields, data binder, cached
  ''' data and flags are all reached through the configuration given to the constructor.
  ''' </summary>
  Public Class BusinessLogic

    ''' <summary>
    ''' Shared with the rest of the screen. Each handler here reads and writes controls and flags
    ''' through it, so a handler cannot run before the constructor has set it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' The dirty state last pushed to the main form. The modal block in
    ''' Grid_RefreshControlPermissions runs only when the current dirtiness differs from this value.
    ''' It starts False, which matches a clean screen.
    ''' </summary>
    Private _blnPreviousIsModal As Boolean

#Region "Ctor"
    Public Sub New(config As Configuration)
      _cfg = config
    End Sub
#End Region

#Region "Screen"

    ''' <summary>
    ''' Any tab switch triggers a full configuration refresh, with no dirty or validity check first.
    ''' </summary>
    Friend Sub TabChanged(sender As Object, e As EventArgs)
      _cfg.Refresh()
    End Sub

    ''' <summary>
    ''' Works as a single if/else chain, so only the first matching key branch runs. F12 and F11
    ''' only move focus to Save or Cancel. Alt+S and Alt+C also run the handler, and only when that
    ''' button's current permission is Yes.
    ''' </summary>
    Public Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)
      With _cfg.Fields
        If e.KeyCode = Windows.Forms.Keys.F12 Then
          If .Tabs.SelectedTab = "Grid" Then
            _cfg.Fields.GridSaveButton.Select()
          End If
        Else
          ' Comparison binds tighter than And, so this reads as Alt combined with KeyCode equal to
          ' S. Both sides are Boolean, so And works as a logical and that evaluates both sides.
          If e.Alt And e.KeyCode = Windows.Forms.Keys.S Then
            If .GridSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Yes AndAlso .Tabs.SelectedTab = "Grid" Then
              _cfg.Fields.GridSaveButton.Select()
              ' Passes Nothing for sender and arguments. GridSaveButton_Click does not read them
              ' and checks the button permission again on its own.
              _cfg.BusinessLogic.GridSaveButton_Click(Nothing, Nothing)
            End If
          Else
            If e.KeyCode = Windows.Forms.Keys.F11 Then
              If .Tabs.SelectedTab = "Grid" Then
                _cfg.Fields.GridCancelButton.Select()
              End If
            Else
              If e.Alt And e.KeyCode = Windows.Forms.Keys.C Then
                If .GridCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Yes AndAlso .Tabs.SelectedTab = "Grid" Then
                  _cfg.Fields.GridCancelButton.Select()
                  ' The cancel shortcut goes to CancelButton_Click, which only refreshes the
                  ' configuration.
                  _cfg.BusinessLogic.CancelButton_Click(Nothing, Nothing)
                End If

              Else
                If e.KeyCode = Windows.Forms.Keys.F4 Then
                  ' A zero-width expanded-filter column means the panel is collapsed, so the
                  ' expand button is highlighted. Any other width highlights the collapse button.
                  If (App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0) Then
                    _cfg.Fields.FilterPanelExpandButton.Highlight()
                  Else
                    _cfg.Fields.FilterPanelCollapseButton.Highlight()
                  End If

                Else
                  If e.Alt And e.KeyCode = Windows.Forms.Keys.F Then
                    ' Unlike the grid shortcuts, Alt+F and Alt+L depend only on the button's
                    ' permission, not on which tab is selected.
                    If .FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Yes Then
                      _cfg.Fields.FilterPanelFilterButton.Select()
                      _cfg.BusinessLogic.FilterButton_Click(Nothing, Nothing)
                    End If
                  Else
                    If e.Alt And e.KeyCode = Windows.Forms.Keys.L Then
                      If .FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Yes Then
                        _cfg.Fields.FilterPanelClearButton.Select()
                        _cfg.BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                      End If
                    End If
                  End If
                End If
              End If
            End If
          End If
        End If
      End With
    End Sub

#End Region

#Region "Tabs"

    ''' <summary>
    ''' Initialises the grid on first use. It skips the rebind only when all three hold: the
    ''' configuration is initialised, the grid has no unsaved edits, and the cached grid data
    ''' reports valid. Otherwise the data binder reloads the grid.
    ''' </summary>
    Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)
      If _cfg.Fields.Grid.IsInitialised = False Then
        _cfg.Fields.Grid.Initialise()
      End If

      If (_cfg.IsInitialised = True AndAlso _cfg.Fields.Grid.IsDirty = False) AndAlso Grid_DATA.IsValid Then
        Return
      End If

      _cfg.DataBinder.Refresh_Grid()
    End Sub

#End Region

#Region "Grids"

#Region "Grid"

    ''' <summary>
    ''' Stores the row's validity in the hidden validity column, which Grid_IsValid scans later. A
    ''' Nothing row skips the flag but still refreshes permissions, so Save and Cancel stay current.
    ''' </summary>
    Public Sub Grid_GridChanged(sender As Object, row As RalnoRo.WinForms.Controls.Grids.GridRow)
      If row IsNot Nothing Then
        row.Value(Fields.Grid_Columns.COLUMN_ISVALID) = Grid_RowIsValid(row)
      End If

      Grid_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.DirectUserInteraction, _cfg.Fields.Grid.Name)

    End Sub

    ''' <summary>
    ''' Validity is recomputed before the column-specific handling, so the permissions reflect the
    ''' new value even when the custom hook fails.
    ''' </summary>
    Public Sub Grid_CellValueChanged(sender As Object, column As RalnoRo.WinForms.Controls.Grids.GridColumn, row As RalnoRo.WinForms.Controls.Grids.GridRow)
      With _cfg.Fields

        Grid_GridChanged(sender, row)

        Select Case column.ColumnName
          ' The product list depends on the product type, so a type change clears the chosen
          ' product. The recursive call handles the ProductID change. ProductID has no case here,
          ' so recursion stops after one level. The custom hook therefore runs for ProductID first
          ' and then for ProductTypeID.
          Case Fields.Grid_Columns.ProductTypeID.ColumnName
            row.Value(Fields.Grid_Columns.ProductID) = Nothing
            Grid_CellValueChanged(sender, Fields.Grid_Columns.ProductID, row)
            ' With ProductID now Nothing, Grid_RowIsValid returns False unless the row is marked
            ' deleted. The row is flagged invalid and Save is disabled.
            Grid_GridChanged(sender, row)
        End Select

#Region "Grid Screen Changes"

        ' Errors thrown by the custom hook are logged and swallowed, so the edit itself stands. A
        ' user error message returned by the hook is shown in an OK box.
        Try
          _cfg.CustomMethodResult = _cfg.CustomMethods.Grid_CellValueChanged(sender, row, column)

          If _cfg.CustomMethodResult.HasUserErrorMessage Then
            RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserErrorMessage)
          End If
        Catch ex As Exception
          MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\SupplierProduct\SupplierProduct.List\BusinessLogic.vb", "Grid_CellValueChanged")
        End Try
#End Region

      End With

    End Sub

    ''' <summary>
    ''' Runs when a cell editor opens. A row without SupplierProductID is treated as unsaved. Such a
    ''' row gets its product-active value from the IsProductActiveFilter default, but only if the
    ''' value is still empty.
    ''' </summary>
    Public Sub Grid_CellEditorInitialised(sender As Object, column As RalnoRo.WinForms.Controls.Grids.GridColumn, row As RalnoRo.WinForms.Controls.Grids.GridRow)
      With _cfg.Fields
#Region "Set Defaults"

        If row.Value(Fields.Grid_Columns.SupplierProductID) Is Nothing AndAlso row.Value(Fields.Grid_Columns.IsProductActive) Is Nothing Then
          row.Value(Fields.Grid_Columns.IsProductActive) = .IsProductActiveFilter
        End If

#End Region

        Dim dataCacheItem As ZALRONOR.Common.DAL.Framework.CacheItem

        Select Case column.ColumnName

          ' Supplier and product type lists are rebound only for unsaved rows. On stored rows
          ' these combos keep whatever binding they already have.
          Case Fields.Grid_Columns.SupplierID.ColumnName

            If row.Value(Fields.Grid_Columns.SupplierProductID) Is Nothing Then
              dataCacheItem = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Supplier_SimpleList.Get(True)
              If dataCacheItem.Success = False Then
                ' A failed load raises ScreenDataException. This handler has no catch, so the
                ' exception goes to whatever raised the event.
                Throw New ZALRONOR.Common.Structures.ScreenDataException(dataCacheItem)
              End If
              .Grid.RebindCombo(dataCacheItem.Data)
            End If

          Case Fields.Grid_Columns.ProductTypeID.ColumnName

            If row.Value(Fields.Grid_Columns.SupplierProductID) Is Nothing Then
              dataCacheItem = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductType.Get(True, True)
              If dataCacheItem.Success = False Then
                Throw New ZALRONOR.Common.Structures.ScreenDataException(dataCacheItem)
              End If
              .Grid.RebindCombo(dataCacheItem.Data)
            End If

          ' The product list is filtered by the row's product type. For example, type 3 loads only
          ' products of type 3.
          Case Fields.Grid_Columns.ProductID.ColumnName

            If (row.Value(Fields.Grid_Columns.ProductTypeID) IsNot Nothing) Then
              dataCacheItem = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Product_SimpleList.Get(True, row.Value(Fields.Grid_Columns.ProductTypeID))
              If dataCacheItem.Success = False Then
                Throw New ZALRONOR.Common.Structures.ScreenDataException(dataCacheItem)
              End If
              .Grid.RebindCombo(dataCacheItem.Data)
            Else
              ' With no product type chosen, the product combo is bound to nothing, so the user
              ' must pick a type before a product.
              .Grid.RebindCombo(Nothing)
            End If

        End Select

      End With
    End Sub


    ''' <summary>
    ''' Dispatches grid button columns by their name string.
    ''' </summary>
    Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As RalnoRo.WinForms.Controls.Grids.GridRow)
      With _cfg.Fields
        Select Case buttonName
          Case "GRID_EDITPRODUCTBUTTON"
            ' Only saved rows open the product details screen, which is given the row's ProductID.
            If row.Value(Fields.Grid_Columns.SupplierProductID) Is Nothing Then
              Exit Sub
            End If

            Dim spawnParameters As New Product.Details.SpawnParameters
            spawnParameters.ProductID = row.Value(Fields.Grid_Columns.ProductID)

            App.MainForm.OpenScreen(GetType(Product.Details.Configuration), spawnParameters)
          Case "GRID_DELETEBUTTON"

            ' Works on the grid's current row, not the row argument. A row that is neither added
            ' nor stored is refused.
            If _cfg.Fields.Grid.CurrentRow.IsAdded = False AndAlso _cfg.Fields.Grid.CurrentRow.Value(Fields.Grid_Columns.SupplierProductID) Is Nothing Then
              MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database")
            Else
              ' A row with no stored ID (Nothing or DBNull) is removed outright. A stored row only
              ' has its deleted flag flipped, so a second click restores it.
              If _cfg.Fields.Grid.CurrentRow.Value(Fields.Grid_Columns.SupplierProductID) Is Nothing OrElse _cfg.Fields.Grid.CurrentRow.Value(Fields.Grid_Columns.SupplierProductID) Is DBNull.Value Then
                _cfg.Fields.Grid.DeleteCurrentRow()
              Else

                _cfg.Fields.Grid.CurrentRow.Value(Fields.Grid_Columns.COLUMN_ISDELETED) = Not _cfg.Fields.Grid.CurrentRow.Value(Fields.Grid_Columns.COLUMN_ISDELETED)
              End If

              _cfg.Fields.Grid.RepaintCurrentRow()
              ' Marking the grid dirty together with Grid_GridChanged puts the screen into modal
              ' mode and enables Cancel. Save is enabled too if the grid is valid. A deleted row
              ' always counts as valid.
              _cfg.Fields.Grid.IsDirty = True

              Grid_GridChanged(_cfg.Fields.Grid, _cfg.Fields.Grid.CurrentRow)
            End If
        End Select
      End With
    End Sub

    ''' <summary>
    ''' Reacts only to clicks on the error-button column of a row whose error flag is set. It shows
    ''' the stored save error, or a fallback text when that is empty.
    ''' </summary>
    Friend Sub Grid_RowClick(sender As Object, column As RalnoRo.WinForms.Controls.Grids.GridColumn, row As RalnoRo.WinForms.Controls.Grids.GridRow)
      With _cfg.Fields

        If column.Equals(Fields.Grid_Columns.COLUMN_ERRORBUTTON) AndAlso row.Value(Fields.Grid_Columns.COLUMN_ERRORFLAG) Then
          If row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT) <> "" Then
            MessageBoxHelper.ShowOK(row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT))
          Else
            MessageBoxHelper.ShowOK("The error message could not be retrieved")
          End If
        End If
      End With
    End Sub

    ''' <summary>
    ''' Double-click opens the product the same way as the edit button. It is allowed when the
    ''' button permission is Yes, or when it is No but the button is neither a data action nor
    ''' modal-restricted.
    ''' </summary>
    Friend Sub Grid_RowDoubleClick(sender As Object, row As RalnoRo.WinForms.Controls.Grids.GridRow)
      With _cfg.Fields

        If Fields.Grid_Columns.EditProductButton.ControlPermissions.CurrentPermissionType = PermissionType.Yes OrElse
         (Fields.Grid_Columns.EditProductButton.ControlPermissions.CurrentPermissionType = PermissionType.No AndAlso
          Fields.Grid_Columns.EditProductButton.IsDataAction = False AndAlso Fields.Grid_Columns.EditProductButton.ControlPermissions.IsModal = False) Then
          Grid_ButtonClick(sender, "GRID_EDITPRODUCTBUTTON", row)
        End If
      End With
    End Sub

#End Region

#Region "FilterButton"

    ''' <summary>
    ''' Drops the cached grid data and sets the clicked flag before refreshing, so the refresh runs
    ''' with the current filter values.
    ''' </summary>
    Public Sub FilterButton_Click(sender As Object, e As System.EventArgs)
      With _cfg.Fields
        Grid_DATA.CacheItem = Nothing

        _cfg.IsFilterButtonClicked = True
        _cfg.Refresh()


      End With
    End Sub

#End Region

#Region "ClearFilterButton"

    ''' <summary>
    ''' Puts every filter back to its start state. Both the active checkbox and the
    ''' IsProductActiveFilter default for new rows return to True. The spawn parameters are replaced
    ''' with a fresh instance, and the clicked flag is cleared before the refresh.
    ''' </summary>
    Public Sub ClearFilterButton_Click(sender As Object, e As System.EventArgs)
      With _cfg.Fields
        Grid_DATA.CacheItem = Nothing

        _cfg.SpawnParameters = New SpawnParameters

        .SupplierIDFilterComboBox.SelectedValue = Nothing
        .ProductTypeIDFilterComboBox.SelectedValue = Nothing
        .ProductIDFilterComboBox.SelectedValue = Nothing
        .DBSearchTextFilterTextBox.Value = Nothing
        .IsActiveFilterCheckBox.IsChecked = True
        .IsProductActiveFilter = True
        _cfg.IsFilterButtonClicked = False
        _cfg.Refresh()


      End With
    End Sub

#End Region

#End Region

#Region "Filters"

#Region "CollapseFilterButton"

    ''' <summary>
    ''' Collapses the panel, then moves focus to the first child of the content panel. This requires
    ''' that panel to be a TableLayoutPanel with at least one control.
    ''' </summary>
    Public Sub CollapseFilterButton_Click(sender As Object, e As System.EventArgs)
      App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
      _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing), System.Windows.Forms.TableLayoutPanel).Controls(0), True)
    End Sub

#End Region

#Region "ExpandFilterButton"

    ''' <summary>
    ''' Expands the panel and puts focus on the first filter control.
    ''' </summary>
    Public Sub ExpandFilterButton_Click(sender As Object, e As System.EventArgs)
      App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
      _cfg.SelectFirstFilter()

    End Sub

#End Region

#Region "SupplierIDFilterComboBox"

    Public Sub SupplierIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          ' The Filter button is fully permitted only when the filters are valid. Otherwise it
          ' drops to disabled, the level Save gets when it may not run.
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Yes
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.DisabledNoWhitewash
          End If


          'Reset Data
          Grid_DATA.CacheItem = Nothing

          ' During initial setup only the cache is reset. Afterwards, any filter change clears the
          ' clicked flag and hides the content panel, so the grid is not shown against filters
          ' that were not applied.
          If _cfg.IsInitialised = True Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If

        End With
      Catch ex As Common.Structures.ScreenDataException
        ' Data errors and unexpected errors are both turned into an abort-and-close request on the
        ' configuration instead of being rethrown.
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
      Finally
        ' Tests the configuration's abort flag rather than whether this call failed. An abort set
        ' earlier elsewhere is therefore reported here as well.
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg, , "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\SupplierProduct\SupplierProduct.List\BusinessLogic.vb", "SupplierIDFilterComboBox_SelectedValueChanged")
        End If
      End Try
    End Sub

#End Region

#Region "ProductTypeIDFilterComboBox"

    ''' <summary>
    ''' Keeps the product filter in step with the product type filter, then applies the same
    ''' validity, cache and visibility handling as the other filters.
    ''' </summary>
    Public Sub ProductTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Yes
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.DisabledNoWhitewash
          End If


          ' The chosen product is always cleared first, because a product from the old type may
          ' not exist in the new type's list.
          .ProductIDFilterComboBox.SelectedValue = Nothing
          If .ProductTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
            FILTER_PANEL_DATA.ProductID_CACHEITEM = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Product_SimpleList.Get(True, .ProductTypeIDFilterComboBox.SelectedValue)
            If FILTER_PANEL_DATA.ProductID_CACHEITEM.Success = False Then
              Throw New ZALRONOR.Common.Structures.ScreenDataException(FILTER_PANEL_DATA.ProductID_CACHEITEM)
            End If

            ' The global suppress-events flag is raised only around Initialize and lowered right
            ' after. A failed list load throws before the flag is raised.
            Settings.WFSV.IsSuppressEvents = True
            .ProductIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductID_CACHEITEM.Data, ZALRONOR.Common.DAL.Silos.Product_SimpleList.Fields.PRODUCTID, ZALRONOR.Common.DAL.Silos.Product_SimpleList.Fields.PRODUCTNAME)
            Settings.WFSV.IsSuppressEvents = False
            ' The product filter's dependency permission is Yes only while a product type is
            ' chosen. Clearing the type empties the combo and sets it to No.
            .ProductIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Yes
          Else
            .ProductIDFilterComboBox.Clear()
            .ProductIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.No
          End If


          'Reset Data
          Grid_DATA.CacheItem = Nothing

          If _cfg.IsInitialised = True Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If

        End With
      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg, , "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\SupplierProduct\SupplierProduct.List\BusinessLogic.vb", "ProductTypeIDFilterComboBox_SelectedValueChanged")
        End If
      End Try
    End Sub

#End Region

#Region "ProductIDFilterComboBox"

    ''' <summary>
    ''' Same handling as the other filters: re-check the Filter button, reset cached data, and hide
    ''' the content after initialisation.
    ''' </summary>
    Public Sub ProductIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Yes
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.DisabledNoWhitewash
          End If


          'Reset Data
          Grid_DATA.CacheItem = Nothing

          If _cfg.IsInitialised = True Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If

        End With
      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg, , "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\SupplierProduct\SupplierProduct.List\BusinessLogic.vb", "ProductIDFilterComboBox_SelectedValueChanged")
        End If
      End Try
    End Sub

#End Region

#Region "DBSearchTextFilterTextBox"

    ''' <summary>
    ''' Runs on every text change, so each keystroke resets the cached data and, after
    ''' initialisation, hides the content panel.
    ''' </summary>
    Public Sub DBSearchTextFilterTextBox_TextChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Yes
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.DisabledNoWhitewash
          End If


          'Reset Data
          Grid_DATA.CacheItem = Nothing

          If _cfg.IsInitialised = True Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If

        End With
      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg, , "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\SupplierProduct\SupplierProduct.List\BusinessLogic.vb", "DBSearchTextFilterTextBox_TextChanged")
        End If
      End Try
    End Sub

#End Region

    ''' <summary>
    ''' Toggling the active filter follows the same pattern as the other filter handlers.
    ''' </summary>
    Public Sub IsActiveFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Yes
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.DisabledNoWhitewash
          End If


          'Reset Data
          Grid_DATA.CacheItem = Nothing

          If _cfg.IsInitialised = True Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If

        End With
      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg, , "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\SupplierProduct\SupplierProduct.List\BusinessLogic.vb", "IsActiveFilterCheckBox_ToggleStateChanged")
        End If
      End Try
    End Sub

#End Region


#Region "Methods"

    ''' <summary>
    ''' Rebuilds permissions after every grid change. The screen counts as dirty when either the
    ''' data binder or the grid is dirty. basePermissions is always True here, so gridIsValid equals
    ''' Grid_IsValid.
    ''' </summary>
    Public Sub Grid_RefreshControlPermissions(userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType, Optional gridName As String = Nothing)
      Dim basePermissions As Boolean = True
      Dim gridIsValid As Boolean
      Dim screenIsDirty As Boolean
      Dim screenTabPermission As PermissionType
      Dim standardPermission As PermissionType

      With _cfg.Fields

        'Dirty & Valid checks
        screenIsDirty = (_cfg.DataBinder.IsDirty = True Or _cfg.Fields.Grid.IsDirty)
        gridIsValid = (basePermissions And Grid_IsValid())

        'Modal
        If screenIsDirty <> _blnPreviousIsModal Then
          _blnPreviousIsModal = screenIsDirty
          App.MainForm.IsModal = screenIsDirty

          If screenIsDirty Then
            screenTabPermission = PermissionType.No
            standardPermission = PermissionType.DisabledNoWhitewash
          Else
            screenTabPermission = PermissionType.Yes
            standardPermission = PermissionType.Yes
          End If

          App.MainForm.SetNonActiveWindows(screenTabPermission, standardPermission)
          App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = screenTabPermission
          App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = screenTabPermission

          ' Every screen tab except Grid is locked, so the user stays able to use the grid while
          ' edits are pending.
          SetScreenTabModalPermissionType("Grid", screenTabPermission)
          .SupplierIDFilterComboBox.ControlPermissions.ModalPermissionType = screenTabPermission
          .ProductTypeIDFilterComboBox.ControlPermissions.ModalPermissionType = screenTabPermission
          .ProductIDFilterComboBox.ControlPermissions.ModalPermissionType = screenTabPermission
          .DBSearchTextFilterTextBox.ControlPermissions.ModalPermissionType = screenTabPermission
          .IsActiveFilterCheckBox.ControlPermissions.ModalPermissionType = screenTabPermission
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = standardPermission
          .FilterPanelClearButton.ControlPermissions.ModalPermissionType = standardPermission


          Fields.Grid_Columns.EditProductButton.ControlPermissions.ModalPermissionType = screenTabPermission
        End If


        'Save button
        If screenIsDirty = False OrElse Not gridIsValid Then
          .GridSaveButton.ControlPermissions.ModalPermissionType = PermissionType.DisabledNoWhitewash
        Else
          .GridSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Yes
        End If

        'Cancel button
        If screenIsDirty Then
          .GridCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Yes
        Else
          .GridCancelButton.ControlPermissions.ModalPermissionType = PermissionType.DisabledNoWhitewash
        End If
        ' The grid re-reads its permission state only after all changes above have been made.
        .Grid.ApplyPermissionType()

      End With
    End Sub

    ''' <summary>
    ''' Applies the permission to every screen tab except the one named. Names are matched exactly
    ''' against the literals Grid and Report.
    ''' </summary>
    Friend Sub SetScreenTabModalPermissionType(ByVal excludeScreenTab As String, ByVal permissionType As PermissionType)


      With _cfg.Fields
        If excludeScreenTab <> "Grid" Then
          .GridTab.ControlPermissions.ModalPermissionType = permissionType
        End If

        If excludeScreenTab <> "Report" Then
          .ReportTab.ControlPermissions.ModalPermissionType = permissionType
        End If

      End With
    End Sub

    ''' <summary>
    ''' Treats the grid as valid when its permission is Enabled or it has no data. Otherwise only
    ''' rows whose validity column is False count as incomplete.
    ''' </summary>
    Public Function Grid_IsValid() As Boolean
      Dim incompleteRows As IEnumerable(Of DataRow)
      Dim allRows As IEnumerable(Of DataRow)

      With _cfg.Fields
        If .Grid.ControlPermissions.CurrentPermissionType = PermissionType.Enabled OrElse .Grid.Data Is Nothing Then
          Return True
        End If


        allRows = .Grid.Data.AsEnumerable()
        incompleteRows = allRows.Where(Function(row) row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName) = False).Select(Function(row) row)

        ' When no row is flagged but the grid is dirty and the current row is new, the result
        ' comes from validating that current row directly.
        If incompleteRows.Any = False AndAlso .Grid.IsDirty AndAlso .Grid.IsCurrentRowNew Then
          Return Grid_RowIsValid(.Grid.CurrentRow(True))
        End If

        Return (incompleteRows.Any = False)

      End With

    End Function

    ''' <summary>
    ''' A row marked deleted is always valid, so it never blocks Save. Otherwise supplier, type,
    ''' product, code, batch size and batch price are all required, and size and price must not be
    ''' negative. Zero is accepted, so size 0 with price 12.5 is valid, while size -1 is not.
    ''' </summary>
    Public Function Grid_RowIsValid(ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow) As Boolean
      With _cfg.Fields

        If row.ValidationValue(Fields.Grid_Columns.COLUMN_ISDELETED) Then
          Return True
        ElseIf row.ValidationValue(Fields.Grid_Columns.SupplierID) Is Nothing Then
          Return False
        ElseIf row.ValidationValue(Fields.Grid_Columns.ProductTypeID) Is Nothing Then
          Return False
        ElseIf row.ValidationValue(Fields.Grid_Columns.ProductID) Is Nothing Then
          Return False
        ElseIf row.ValidationValue(Fields.Grid_Columns.ProductCode) Is Nothing Then
          Return False
        ElseIf row.ValidationValue(Fields.Grid_Columns.BatchSize) Is Nothing Then
          Return False
        ElseIf row.ValidationValue(Fields.Grid_Columns.BatchPrice) Is Nothing Then
          Return False
        ElseIf row.ValidationValue(Fields.Grid_Columns.BatchSize) < 0 Then
          Return False
        ElseIf row.ValidationValue(Fields.Grid_Columns.BatchPrice) < 0 Then
          Return False
        End If

        Return True

      End With


    End Function

#End Region

#Region "ToolStrip"

#Region "Grid"

#Region "SaveChangesButton"

    ''' <summary>
    ''' The permission check also guards the Alt+S path, which calls this handler directly.
    ''' </summary>
    Public Sub GridSaveButton_Click(sender As Object, e As EventArgs)
      Dim blnBeforeSave As Boolean = True
      Dim blnSaveSuccess As Boolean = True
      Dim blnPartiallySaved As Boolean = False

      With _cfg.Fields
        If .GridSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.Yes Then
          Exit Sub
        End If

        'Do Insert/Update/Delete
        If blnBeforeSave Then
          If blnSaveSuccess Then
            ' Grid_Save reports overall success. Partial success and per-row errors are read from
            ' the grid afterwards.
            blnSaveSuccess = _cfg.DataBinder.Grid_Save
          End If
          If .Grid.IsPartialSuccess Then
            blnPartiallySaved = True
          End If

          If .Grid.HasError Then
            ' The message includes the failed-row count. For example, two failed rows give "2
            ' record(s) could not be saved...", which is shown after the rebind.
            .Grid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .Grid.ErrorCount)
          Else
            .Grid.SaveErrorMessage = Nothing
          End If

        End If

        ' A full success refreshes the whole configuration. On failure only the grid is rebound,
        ' so the errored rows can be corrected or cancelled.
        If blnBeforeSave And blnSaveSuccess Then
          _cfg.Refresh()
        Else
          'Rebind data
          If blnBeforeSave Then
            _cfg.DataBinder.Refresh_Grid()
            If .Grid.HasError Then
              MessageBoxHelper.ShowOK(.Grid.SaveErrorMessage)
            End If
          End If
        End If

      End With
    End Sub

#End Region

#Region "CancelButton"

    ''' <summary>
    ''' Cancel only refreshes the configuration, with no confirmation.
    ''' </summary>
    Public Sub CancelButton_Click(sender As Object, e As EventArgs)
      With _cfg.Fields
        _cfg.Refresh()
      End With
    End Sub

#End Region

#End Region

#End Region

#Region "Windows Form Control"

#Region "Grid"

    ''' <summary>
    ''' Runs when focus leaves the grid.
    ''' </summary>
    Friend Sub Grid_Leave(sender As Object, e As EventArgs)
      With _cfg.Fields
        ' Leaving the grid with an invalid current row discards it only if it is new. Invalid
        ' stored rows stay for correction.
        If .Grid.CurrentRow IsNot Nothing Then
          If .Grid.CurrentRow.IsNewRow Then
            ' Validates through CurrentRow(True), the same row form that Grid_IsValid uses for new
            ' rows.
            If Grid_RowIsValid(.Grid.CurrentRow(True)) = False Then
              .Grid.DeleteCurrentRow()
            End If
          End If

        End If
      End With
    End Sub

#End Region

#End Region

  End Class
End Namespace
