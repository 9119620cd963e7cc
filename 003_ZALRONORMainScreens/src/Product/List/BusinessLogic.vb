' Handles user actions on the product list screen: toolbar buttons, keyboard shortcuts, grid row
' buttons, row double-clicks and filter panel changes. Every handler works through the
' Configuration given to the constructor, using its Fields controls, its DataBinder and its
' IsInitialised, IsFilterButtonClicked and IsAbortAndClose flags, and many handlers end by calling
' Refresh. Other screens are opened through the main form's OpenScreen, with a target
' Configuration type and a SpawnParameters object. The five filter-change handlers share one
' shape: they enable or disable the filter button from Filters_IsValid, drop Grid_DATA's cache
' item, and hide the content panel once the screen is initialised, turning any exception into an
' abort-and-close report.
Imports ZALRONOR.Common.Structures

Namespace Product.List
Public Class BusinessLogic
  ''' <summary>
  ''' Set once in the constructor and never replaced, so every handler reads and changes the same
  ''' screen state.
  ''' </summary>
  Private ReadOnly _cfg As Configuration

#Region "      BUSINESSLOGIC SHIM METHODS     "
  Public Sub New(config As Configuration)
    Me._cfg = config
  End Sub

  ''' <summary>
  ''' Any tab change refreshes the whole screen, and the sender and event arguments are ignored.
  ''' </summary>
  Friend Sub TabChanged(sender As Object, e As EventArgs)
    Me._cfg.Refresh()
  End Sub
#End Region

#Region "      CONTROL EVENTS     "

#Region "      BUTTON EVENTS     "

  ''' <summary>
  ''' Opens product details with a default SpawnParameters and no ProductID set, unlike the grid
  ''' edit button, which passes the row's ProductID.
  ''' </summary>
  Public Sub ADDPRODUCTBUTTON_Click(sender As Object, e As EventArgs)
    With Me._cfg.Fields
      RalnoRo.WinForms.Base.App.MainForm.OpenScreen(GetType(Screens.Product.Details.Configuration), New Screens.Product.Details.SpawnParameters(), False)
    End With
  End Sub

  ''' <summary>
  ''' Opens product selection details the same way, with no ProductID, where the grid's
  ''' edit-selection button passes one.
  ''' </summary>
  Public Sub ADDPRODUCTSELECTIONBUTTON_Click(sender As Object, e As EventArgs)
    With Me._cfg.Fields
      RalnoRo.WinForms.Base.App.MainForm.OpenScreen(GetType(Screens.ProductSelection.Details.Configuration), New Screens.ProductSelection.Details.SpawnParameters(), False)
    End With
  End Sub
#End Region

#Region "      KeyDown EVENT     "

  ''' <summary>
  ''' F11 and Alt+C return before any other key is checked. VB compares before applying And, so each
  ''' test reads as e.Alt And (KeyCode = X). The filter and clear handlers are called with Nothing
  ''' arguments, which they do not read.
  ''' </summary>
  Public Sub KeyDown(e As KeyEventArgs)
    With _cfg
      If e.KeyCode = Keys.F11 Then Exit Sub
      If e.Alt And e.KeyCode = Keys.C Then Exit Sub
      If e.KeyCode = Keys.F4 Then
        ' A zero-width expanded filter column means the panel is collapsed, so F4 highlights the
        ' expand button; any other width highlights the collapse button.
        If RalnoRo.WinForms.Base.App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
          Me._cfg.Fields.FilterPanelExpandButton.Highlight()
        Else
          Me._cfg.Fields.FilterPanelCollapseButton.Highlight()
        End If
      ElseIf e.Alt And e.KeyCode = Keys.F Then
        ' Alt+F runs filtering only when the filter button currently has Edit permission. Alt+L
        ' below clears the filters with no permission check.
        If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Edit Then
          .Fields.FilterPanelFilterButton.Select()
          .BusinessLogic.FilterButton_Click(Nothing, Nothing)
        End If
      ElseIf e.Alt And e.KeyCode = Keys.L Then
        .Fields.FilterPanelClearButton.Select()
        .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
      End If
    End With
  End Sub
#End Region

#Region "      SCREEN TAB's EVENTS     "

  ''' <summary>
  ''' The grid is initialised the first time its tab is shown. Data is reloaded unless the screen is
  ''' initialised, the grid is not dirty and Grid_DATA is valid. For example, a dirty grid on an
  ''' initialised screen is always reloaded.
  ''' </summary>
  Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)
    If Not Me._cfg.Fields.Grid.IsInitialised Then Me._cfg.Fields.Grid.Initialise()
    If Not (Me._cfg.IsInitialised AndAlso Not Me._cfg.Fields.Grid.IsDirty AndAlso Grid_DATA.IsValid) Then Me._cfg.DataBinder.Refresh_Grid()
  End Sub
#End Region

#Region "      GRID EVENTS     "
  ''' <summary>
  ''' Dispatches on the button name in the clicked row. Each case returns early when the row's
  ''' ProductID cell is Nothing, so no screen opens for a row without an ID. Unknown names do
  ''' nothing.
  ''' </summary>
  Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As RalnoRo.WinForms.Controls.Grids.GridRow)
    With Me._cfg.Fields
      Select Case buttonName
        Case "GRID_EDITPRODUCTSELECTIONBUTTON"
          If row.Value(Screens.Product.List.Fields.Grid_Columns.ProductID) Is Nothing Then Exit Sub
          RalnoRo.WinForms.Base.App.MainForm.OpenScreen(GetType(Screens.ProductSelection.Details.Configuration), New Screens.ProductSelection.Details.SpawnParameters() With {.ProductID = CType(row.Value(Screens.Product.List.Fields.Grid_Columns.ProductID), Integer?)}, False)
        Case "GRID_VIEWSUPPLIERPRODUCTBUTTON"
          If row.Value(Screens.Product.List.Fields.Grid_Columns.ProductID) Is Nothing Then Exit Sub
          ' ProductTypeID is cast to Integer? without a check, so a row with no type passes
          ' Nothing for it while still requiring a ProductID.
          RalnoRo.WinForms.Base.App.MainForm.OpenScreen(GetType(Screens.SupplierProduct.List.Configuration), New Screens.SupplierProduct.List.SpawnParameters() With {.ProductID = CType(row.Value(Screens.Product.List.Fields.Grid_Columns.ProductID), Integer?), .ProductTypeID = CType(row.Value(Screens.Product.List.Fields.Grid_Columns.ProductTypeID), Integer?)}, False)
        Case "GRID_EDITPRODUCTBUTTON"
          If row.Value(Screens.Product.List.Fields.Grid_Columns.ProductID) Is Nothing Then Exit Sub
          RalnoRo.WinForms.Base.App.MainForm.OpenScreen(GetType(Screens.Product.Details.Configuration), New Screens.Product.Details.SpawnParameters() With {.ProductID = CType(row.Value(Screens.Product.List.Fields.Grid_Columns.ProductID), Integer?)}, False)
        Case Else 'Do Nothing
      End Select
    End With
  End Sub

  Friend Sub Grid_RowDoubleClick(sender As Object, row As RalnoRo.WinForms.Controls.Grids.GridRow)
    With Me._cfg.Fields
      ' AndAlso binds tighter than OrElse. The test is therefore Edit, or View on an item that is
      ' neither a data action nor modal, checked on the dropdown's third menu item. Even then, the
      ' double-click acts as the edit button only when the row's IsNotProductSelection value is
      ' true.
      If (.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(2).ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Edit OrElse .Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(2).ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.View AndAlso Not .Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(2).IsDataAction AndAlso Not .Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(2).ControlPermissions.IsModal) AndAlso row.Value(Screens.Product.List.Fields.Grid_Columns.IsNotProductSelection) Then
        Grid_ButtonClick(sender, "GRID_EDITPRODUCTBUTTON", row)
      End If
    End With
  End Sub

#End Region

#Region "      FILTER PANEL EVENTS     "
  Public Sub FilterButton_Click(sender As Object, e As EventArgs)
    With Me._cfg.Fields
      ' Clears the cached grid item and records that filtering was explicitly requested before
      ' refreshing, so the refresh sees both changes.
      Grid_DATA.CacheItem = Nothing
      Me._cfg.IsFilterButtonClicked = True
      Me._cfg.Refresh()
    End With
  End Sub

  Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)
    With Me._cfg.Fields
      Grid_DATA.CacheItem = Nothing
      ' A fresh SpawnParameters discards the values the screen was opened with. The controls then
      ' return to their defaults: no type or supplier, consumable off, empty search, active on,
      ' and IsNotProductSelectionFilter True.
      Me._cfg.SpawnParameters = New Screens.Product.List.SpawnParameters()
      .ProductTypeIDFilterComboBox.SelectedValue = Nothing
      .SupplierIDFilterComboBox.SelectedValue = Nothing
      .IsConsumableFilterCheckBox.IsChecked = False
      .DBSearchTextFilterTextBox.Value = Nothing
      .IsActiveFilterCheckBox.IsChecked = True
      .IsNotProductSelectionFilter = True
      Me._cfg.IsFilterButtonClicked = False
      Me._cfg.Refresh()
    End With
  End Sub

  Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)
    ' After collapsing, focus moves to the next selectable control after the content panel's first
    ' child. This expects CONTENT_PANEL to be a TableLayoutPanel holding at least one control;
    ' otherwise the DirectCast or Controls(0) throws.
    RalnoRo.WinForms.Base.App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
    With _cfg
      Me._cfg.SelectNextControl(DirectCast(.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing), System.Windows.Forms.TableLayoutPanel).Controls(0), True)
    End With
  End Sub

  Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)
    ' After expanding, focus goes to the first filter so the user can type at once.
    RalnoRo.WinForms.Base.App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
    Me._cfg.SelectFirstFilter()
  End Sub

  Public Sub ProductTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
    ' The filter button is switched between Edit and Disabled on every change, so it is usable
    ' only while DataBinder reports the filters valid.
    Try
      With _cfg.Fields
        If Me._cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Edit
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
        End If
        Grid_DATA.CacheItem = Nothing
        ' Changes made before initialisation leave IsFilterButtonClicked and the content panel
        ' alone. Later changes hide the results until the filter is applied again.
        If Me._cfg.IsInitialised Then
          Me._cfg.IsFilterButtonClicked = False
          Me._cfg.SetContentPanelVisibility(False)
        End If
      End With
    Catch ex As ScreenDataException
      ' ScreenDataException supplies its own error type, parameter text and user message. Any
      ' other exception is recorded as ScreenUnhandledError with its stack trace.
      Me._cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      Me._cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
    Finally
      ' Runs whether or not an exception occurred, so a critical error is reported whenever the
      ' abort flag is set at this point.
      If Me._cfg.IsAbortAndClose Then
        My.Forms.MainForm.ScreenCriticalError(Me._cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Product\Product.List\BusinessLogic.vb", "ProductTypeIDFilterComboBox_SelectedValueChanged")
      End If
    End Try
  End Sub

  ''' <summary>
  ''' Follows the same validate, clear cache and hide pattern for the supplier filter.
  ''' </summary>
  Public Sub SupplierIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        If Me._cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Edit
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
        End If
        Grid_DATA.CacheItem = Nothing
        If Me._cfg.IsInitialised Then
          Me._cfg.IsFilterButtonClicked = False
          Me._cfg.SetContentPanelVisibility(False)
        End If
      End With
    Catch ex As ScreenDataException
      Me._cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      Me._cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
    Finally
      If Me._cfg.IsAbortAndClose Then
        My.Forms.MainForm.ScreenCriticalError(Me._cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Product\Product.List\BusinessLogic.vb", "SupplierIDFilterComboBox_SelectedValueChanged")
      End If
    End Try
  End Sub

  ''' <summary>
  ''' Follows the same pattern for the consumable check box, run on each toggle.
  ''' </summary>
  Public Sub IsConsumableFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        If Me._cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Edit
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
        End If
        Grid_DATA.CacheItem = Nothing
        If Me._cfg.IsInitialised Then
          Me._cfg.IsFilterButtonClicked = False
          Me._cfg.SetContentPanelVisibility(False)
        End If
      End With
    Catch ex As ScreenDataException
      Me._cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      Me._cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
    Finally
      If Me._cfg.IsAbortAndClose Then
        My.Forms.MainForm.ScreenCriticalError(Me._cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Product\Product.List\BusinessLogic.vb", "IsConsumableFilterCheckBox_ToggleStateChanged")
      End If
    End Try
  End Sub

  ''' <summary>
  ''' TextChanged fires on every edit, so the filters are revalidated and the results hidden after
  ''' each keystroke.
  ''' </summary>
  Public Sub DBSearchTextFilterTextBox_TextChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        If Me._cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Edit
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
        End If
        Grid_DATA.CacheItem = Nothing
        If Me._cfg.IsInitialised Then
          Me._cfg.IsFilterButtonClicked = False
          Me._cfg.SetContentPanelVisibility(False)
        End If
      End With
    Catch ex As ScreenDataException
      Me._cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      Me._cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
    Finally
      If Me._cfg.IsAbortAndClose Then
        My.Forms.MainForm.ScreenCriticalError(Me._cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Product\Product.List\BusinessLogic.vb", "DBSearchTextFilterTextBox_TextChanged")
      End If
    End Try
  End Sub

  ''' <summary>
  ''' Follows the same pattern for the active check box. Its default after clearing is checked,
  ''' unlike the consumable box.
  ''' </summary>
  Public Sub IsActiveFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        If Me._cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Edit
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
        End If
        Grid_DATA.CacheItem = Nothing
        If Me._cfg.IsInitialised Then
          Me._cfg.IsFilterButtonClicked = False
          Me._cfg.SetContentPanelVisibility(False)
        End If
      End With
    Catch ex As ScreenDataException
      Me._cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      Me._cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
    Finally
      If Me._cfg.IsAbortAndClose Then
        My.Forms.MainForm.ScreenCriticalError(Me._cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Product\Product.List\BusinessLogic.vb", "IsActiveFilterCheckBox_ToggleStateChanged")
      End If
    End Try
  End Sub
#End Region

#End Region

#Region "      MENU BUTTON EVENTS     "
#End Region

End Class
End Namespace
