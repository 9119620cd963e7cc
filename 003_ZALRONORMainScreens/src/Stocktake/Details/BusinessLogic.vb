Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings

Namespace Stocktake.Details
Public Class BusinessLogic

#Region "Class Level"
  Private ReadOnly _cfg As Configuration
#End Region

#Region " Constructors "
  ' ********************************************************************************
  ' Business Logic Constructor -- Do not edit, or add to this region!!
  ' ********************************************************************************
  Public Sub New(ByVal config As Configuration)
    _cfg = config
  End Sub
#End Region

#Region " Event Handlers "

#Region " Tab Events "
  Friend Sub TabChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    _cfg.Refresh()
  End Sub
#End Region

#Region " Main Tab "
#Region " MainTab Toolbar Region "
#Region " ViewStock_MovementButton "
  Public Sub VIEWSTOCK_MOVEMENTBUTTON_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Dim f As Fields = _cfg.Fields
    Dim para As New Stock_Movement.List.SpawnParameters
    With para
      .IsCurrent = True
      .StockTakeNo = _cfg.Fields.StocktakeNo
    End With
    App.MainForm.OpenScreen(GetType(Stock_Movement.List.Configuration), para, False)
    f = Nothing
  End Sub
#End Region

#Region " ConfirmStocktakeButton "
  Public Sub ConfirmStocktakeButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Dim f As Fields = _cfg.Fields

    Try
      _cfg.CustomMethodResult = _cfg.CustomMethods.ConfirmStockTakeButton_Click(sender, e)
      If _cfg.CustomMethodResult.HasUserErrorMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserErrorMessage, False)
    Catch ex As Exception
      MainForm.LogCustomMethodException(ex)
      Exit Sub
    End Try

    f = Nothing
  End Sub
#End Region

#Region " DiscardStocktakeButton "
  Public Sub DiscardStocktakeButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Dim f As Fields = _cfg.Fields

    _cfg.BusinessLogic.DiscardStockTake()

  End Sub
#End Region
#End Region

#Region " MainTab KeyDown "
  Public Sub KeyDown(ByVal e As KeyEventArgs)
    With _cfg
      If e.KeyCode = Keys.F12 Then 'Save ALT S
        If .Fields.Tabs.SelectedTab = "Main" Then
          _cfg.Fields.MainSaveButton.Select()
        End If
      ElseIf e.Alt And e.KeyCode = Keys.S Then
        If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Granted Then
          If .Fields.Tabs.SelectedTab = "Main" Then
            _cfg.Fields.MainSaveButton.Select()
            _cfg.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
          End If
        End If
        'cancel
      ElseIf e.KeyCode = Keys.F11 Then 'Cancel ALT C
        If .Fields.Tabs.SelectedTab = "Main" Then
          _cfg.Fields.MainCancelButton.Select()
        End If
      ElseIf e.Alt And e.KeyCode = Keys.C Then
        If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Granted Then
          If .Fields.Tabs.SelectedTab = "Main" Then
            _cfg.Fields.MainCancelButton.Select()
            _cfg.BusinessLogic.CancelButton_Click(Nothing, Nothing)
          End If
        End If
        'expand
      ElseIf e.KeyCode = Keys.F4 Then 'Show/Hide filters F4
        If App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
          _cfg.Fields.FilterPanelExpandButton.Highlight()
        Else
          _cfg.Fields.FilterPanelCollapseButton.Highlight()
        End If
        'filter
      ElseIf e.Alt And e.KeyCode = Keys.F Then
        If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Granted Then
          _cfg.Fields.FilterPanelFilterButton.Select()
          _cfg.BusinessLogic.FilterButton_Click(Nothing, Nothing)
        End If
        'clear
      ElseIf e.Alt And e.KeyCode = Keys.L Then
        If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Granted Then
          _cfg.Fields.FilterPanelClearButton.Select()
          _cfg.BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
        End If
      End If
    End With
  End Sub
#End Region


#End Region

#End Region

#Region " Refresh Grids "
  Public Sub RefreshGrids_MainTab(ByVal sender As System.Object, ByVal e As System.EventArgs)
    If Not _cfg.Fields.StocktakeItemGrid.IsInitialised Then _cfg.Fields.StocktakeItemGrid.Initialise()
    _cfg.BusinessLogic.RefreshState_StocktakeItemGrid()
    If Not (_cfg.IsInitialised AndAlso Not _cfg.Fields.StocktakeItemGrid.IsDirty) OrElse Not StocktakeItemGrid_DATA.IsValid Then _cfg.DataBinder.Refresh_StocktakeItemGrid()

  End Sub
  Public Sub RefreshGrids_StocktakeItem_TotalsTab(ByVal sender As System.Object, ByVal e As System.EventArgs)
    If Not _cfg.Fields.StocktakeItem_TotalsGrid.IsInitialised Then _cfg.Fields.StocktakeItem_TotalsGrid.Initialise()
    If Not (_cfg.IsInitialised AndAlso Not _cfg.Fields.StocktakeItem_TotalsGrid.IsDirty) OrElse Not StocktakeItem_TotalsGrid_DATA.IsValid Then _cfg.DataBinder.Refresh_StocktakeItem_TotalsGrid()

  End Sub
#End Region

#Region " Grid State "
  Public Sub RefreshState_StocktakeItemGrid()
    Try
      With _cfg.Fields
        Dim state As ZALRONOR.Main.Screens.Stocktake.Details.State = GetState()

        .StocktakeItemGrid.ControlPermissions.ResetState()

        Fields.StocktakeItemGrid_Columns.StockLocationID.ControlPermissions.ResetState()
        Fields.StocktakeItemGrid_Columns.ProductTypeID.ControlPermissions.ResetState()
        Fields.StocktakeItemGrid_Columns.ProductID.ControlPermissions.ResetState()
        Fields.StocktakeItemGrid_Columns.ProductOptionID.ControlPermissions.ResetState()
        Fields.StocktakeItemGrid_Columns.ActualItemQty.ControlPermissions.ResetState()

        If state.IsNotUnconfirmed Then .StocktakeItemGrid.ControlPermissions.StatePermissionType = PermissionType.NotEditable

        If state.IsNotUnconfirmed Then Fields.StocktakeItemGrid_Columns.StockLocationID.ControlPermissions.StatePermissionType = PermissionType.NotEditable
        If state.IsNotUnconfirmed Then Fields.StocktakeItemGrid_Columns.ProductTypeID.ControlPermissions.StatePermissionType = PermissionType.NotEditable
        If state.IsNotUnconfirmed Then Fields.StocktakeItemGrid_Columns.ProductID.ControlPermissions.StatePermissionType = PermissionType.NotEditable
        If state.IsNotUnconfirmed Then Fields.StocktakeItemGrid_Columns.ProductOptionID.ControlPermissions.StatePermissionType = PermissionType.NotEditable
        If state.IsNotUnconfirmed Then Fields.StocktakeItemGrid_Columns.ActualItemQty.ControlPermissions.StatePermissionType = PermissionType.NotEditable

        Fields.StocktakeItemGrid_Columns.StockLocationID.ControlPermissions.ApplyPermissionType()
        Fields.StocktakeItemGrid_Columns.ProductTypeID.ControlPermissions.ApplyPermissionType()
        Fields.StocktakeItemGrid_Columns.ProductID.ControlPermissions.ApplyPermissionType()
        Fields.StocktakeItemGrid_Columns.ProductOptionID.ControlPermissions.ApplyPermissionType()
        Fields.StocktakeItemGrid_Columns.ActualItemQty.ControlPermissions.ApplyPermissionType()
      End With

    Catch ex As ZALRONOR.Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub
#End Region

#Region " Grid Events "

#Region " StocktakeItemGrid "
#Region " GridChanged "
  Public Sub StocktakeItemGrid_GridChanged(ByVal sender As System.Object, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)

    If row IsNot Nothing Then
      row.Value(Fields.StocktakeItemGrid_Columns.COLUMN_ISVALID) = StocktakeItemGrid_RowIsValid(row)
    End If

    Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.CellEdit, _cfg.Fields.StocktakeItemGrid.Name)
  End Sub
#End Region

#Region " CellValueChanged "
  Public Sub StocktakeItemGrid_CellValueChanged(ByVal sender As System.Object, ByVal column As RalnoRo.WinForms.Controls.Grids.GridColumn, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)
    With _cfg.Fields
      StocktakeItemGrid_GridChanged(sender, row)

      Select Case column.ColumnName

        Case Fields.StocktakeItemGrid_Columns.ProductID.ColumnName
          row.Value(Fields.StocktakeItemGrid_Columns.ProductOptionID) = Nothing
          StocktakeItemGrid_CellValueChanged(sender, Fields.StocktakeItemGrid_Columns.ProductOptionID, row)
          StocktakeItemGrid_GridChanged(sender, row)

        Case Fields.StocktakeItemGrid_Columns.ProductTypeID.ColumnName
          row.Value(Fields.StocktakeItemGrid_Columns.ProductID) = Nothing
          StocktakeItemGrid_CellValueChanged(sender, Fields.StocktakeItemGrid_Columns.ProductID, row)
          StocktakeItemGrid_GridChanged(sender, row)
      End Select

      Try
        _cfg.CustomMethodResult = _cfg.CustomMethods.StocktakeItemGrid_CellValueChanged(sender, row, column)
        If _cfg.CustomMethodResult.HasUserErrorMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserErrorMessage)
      Catch ex As Exception
        MainForm.LogCustomMethodException(ex)
      End Try

    End With
  End Sub
#End Region

#Region " CellEditorInitialised "
  Public Sub StocktakeItemGrid_CellEditorInitialised(ByVal sender As Object, ByVal column As RalnoRo.WinForms.Controls.Grids.GridColumn, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)
    Dim f As Fields = _cfg.Fields

    If row.Value(Fields.StocktakeItemGrid_Columns.StocktakeItemID) Is Nothing Then
      If row.Value(Fields.StocktakeItemGrid_Columns.StocktakeID) Is Nothing Then
        row.Value(Fields.StocktakeItemGrid_Columns.StocktakeID) = f.StocktakeID
      End If
    End If


    If row.Value(Fields.StocktakeItemGrid_Columns.StocktakeItemID) Is Nothing Then
      If row.Value(Fields.StocktakeItemGrid_Columns.CountByUID) Is Nothing Then
        row.Value(Fields.StocktakeItemGrid_Columns.CountByUID) = f.CountByUIDFilterComboBox.SelectedValue
      End If
    End If

    If row.Value(Fields.StocktakeItemGrid_Columns.StocktakeItemID) Is Nothing Then
      If row.Value(Fields.StocktakeItemGrid_Columns.IsNotAsPlanned) Is Nothing Then
        row.Value(Fields.StocktakeItemGrid_Columns.IsNotAsPlanned) = f.IsNotAsPlannedFilterCheckBox.IsChecked
      End If
    End If

    If row.Value(Fields.StocktakeItemGrid_Columns.StocktakeItemID) Is Nothing Then
      If row.Value(Fields.StocktakeItemGrid_Columns.IsNotEmptyLocation) Is Nothing Then
        row.Value(Fields.StocktakeItemGrid_Columns.IsNotEmptyLocation) = f.IsNotEmptyLocationFilterCheckBox.IsChecked
      End If
    End If

    Select Case column.ColumnName
      Case Fields.StocktakeItemGrid_Columns.StockLocationID.ColumnName
        If row.Value(Fields.StocktakeItemGrid_Columns.StocktakeItemID) Is Nothing Then
          Dim cm As New ZALRONOR.Common.DAL.Framework.CacheItem
          cm = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StockLocation.Get(True, f.LocationID)
          If Not cm.Success Then Throw New ZALRONOR.Common.Structures.ScreenDataException(cm)
          f.StocktakeItemGrid.RebindCombo(cm.Data)
        End If

      Case Fields.StocktakeItemGrid_Columns.ProductTypeID.ColumnName
        If row.Value(Fields.StocktakeItemGrid_Columns.StocktakeItemID) Is Nothing Then
          Dim cm As New ZALRONOR.Common.DAL.Framework.CacheItem
          cm = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductType.Get(True, True)
          If Not cm.Success Then Throw New ZALRONOR.Common.Structures.ScreenDataException(cm)
          f.StocktakeItemGrid.RebindCombo(cm.Data)
        End If

      Case Fields.StocktakeItemGrid_Columns.ProductID.ColumnName
        If row.Value(Fields.StocktakeItemGrid_Columns.ProductTypeID) IsNot Nothing Then
          Dim cm As New ZALRONOR.Common.DAL.Framework.CacheItem
          cm = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Product_SimpleList.Get(True, row.Value(Fields.StocktakeItemGrid_Columns.ProductTypeID))
          If Not cm.Success Then Throw New ZALRONOR.Common.Structures.ScreenDataException(cm)
          f.StocktakeItemGrid.RebindCombo(cm.Data)
        Else
          f.StocktakeItemGrid.RebindCombo(Nothing)
        End If

      Case Fields.StocktakeItemGrid_Columns.ProductOptionID.ColumnName
        If row.Value(Fields.StocktakeItemGrid_Columns.ProductID) IsNot Nothing Then
          Dim cm As New ZALRONOR.Common.DAL.Framework.CacheItem
          cm = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductOption.Get(True, row.Value(Fields.StocktakeItemGrid_Columns.ProductID))
          If Not cm.Success Then Throw New ZALRONOR.Common.Structures.ScreenDataException(cm)
          f.StocktakeItemGrid.RebindCombo(cm.Data)
        Else
          f.StocktakeItemGrid.RebindCombo(Nothing)
        End If
    End Select
  End Sub
#End Region

#End Region

#Region " StocktakeItem_TotalsGrid "
#Region " ButtonClick "
  Public Sub StocktakeItem_TotalsGrid_ButtonClick(ByVal sender As System.Object, ByVal buttonName As String, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)
    With _cfg.Fields
      Select Case buttonName
        Case "STOCKTAKEITEM_TOTALSGRID_VIEWITEMSBUTTON"
          If row.Value(Fields.StocktakeItem_TotalsGrid_Columns.StocktakeID) Is Nothing Then
            Exit Sub
          End If
          App.MainForm.OpenScreen(GetType(Main.Screens.Stocktake.Details.Configuration), New Details.SpawnParameters() With {.IsMainTab = True, .ProductID = row.Value(Fields.StocktakeItem_TotalsGrid_Columns.ProductID), .ProductTypeID = row.Value(Fields.StocktakeItem_TotalsGrid_Columns.ProductTypeID), .StocktakeID = row.Value(Fields.StocktakeItem_TotalsGrid_Columns.StocktakeID)})
      End Select
    End With
  End Sub
#End Region

#Region " RowClick "
  Friend Sub StocktakeItemGrid_RowClick(ByVal sender As System.Object, ByVal column As RalnoRo.WinForms.Controls.Grids.GridColumn, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)
    With _cfg.Fields

      If column.Equals(Fields.StocktakeItemGrid_Columns.COLUMN_ERRORBUTTON) AndAlso CBool(row.Value(Fields.StocktakeItemGrid_Columns.COLUMN_ERRORFLAG)) Then
        If row.Value(Fields.StocktakeItemGrid_Columns.COLUMN_ERRORTEXT) <> "" Then
          MessageBoxHelper.ShowOK(row.Value(Fields.StocktakeItemGrid_Columns.COLUMN_ERRORTEXT))
        Else
          MessageBoxHelper.ShowOK("The error message could not be retrieved")
        End If
      End If
    End With
  End Sub
#End Region

#Region " RowDoubleClick "
  Friend Sub StocktakeItem_TotalsGrid_RowDoubleClick(ByVal sender As System.Object, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)
    Dim f As Fields = _cfg.Fields
    If (Fields.StocktakeItem_TotalsGrid_Columns.ViewItemsButton.ControlPermissions.CurrentPermissionType = PermissionType.Granted) OrElse (Fields.StocktakeItem_TotalsGrid_Columns.ViewItemsButton.ControlPermissions.CurrentPermissionType = PermissionType.NotEditable AndAlso Not Fields.StocktakeItem_TotalsGrid_Columns.ViewItemsButton.IsDataAction AndAlso Not Fields.StocktakeItem_TotalsGrid_Columns.ViewItemsButton.ControlPermissions.IsModal) Then
      StocktakeItem_TotalsGrid_ButtonClick(sender, "STOCKTAKEITEM_TOTALSGRID_VIEWITEMSBUTTON", row)
    End If
    f = Nothing
  End Sub
#End Region

#End Region

#End Region

#Region " Filter Panel "

#Region " FilterButton "
  Public Sub FilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Dim f As Fields = _cfg.Fields

    StocktakeItemGrid_DATA.CacheItem = Nothing
    StocktakeItem_TotalsGrid_DATA.CacheItem = Nothing

    _cfg.IsFilterButtonClicked = True
    _cfg.Refresh()
    f = Nothing
  End Sub
#End Region

#Region " ClearFilterButton "
  Public Sub ClearFilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Dim f As Fields = _cfg.Fields

    StocktakeItemGrid_DATA.CacheItem = Nothing
    StocktakeItem_TotalsGrid_DATA.CacheItem = Nothing

    _cfg.SpawnParameters = New SpawnParameters
    f.StockLocationIDFilterComboBox.SelectedValue = Nothing
    f.ProductTypeIDFilterComboBox.SelectedValue = Nothing
    f.ProductIDFilterComboBox.SelectedValue = Nothing
    f.CountByUIDFilterComboBox.SelectedValue = Nothing
    f.IsNotEmptyLocationFilterCheckBox.IsChecked = False
    f.IsNotAsPlannedFilterCheckBox.IsChecked = False

    _cfg.IsFilterButtonClicked = False
    _cfg.Refresh()
    f = Nothing
  End Sub
#End Region

#Region " CollapsePanelButton "
  Public Sub CollapseFilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
    _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing), Windows.Forms.TableLayoutPanel).Controls(0), True)
  End Sub
#End Region

#Region " ExpandPanelButton "
  Public Sub ExpandFilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
    _cfg.SelectFirstFilter()
  End Sub
#End Region

#Region " Datacontrol Events "

#Region " StockLocationIDFilterComboBox "
  Public Sub StockLocationIDFilterComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Granted
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.NotEditable
        End If

        StocktakeItemGrid_DATA.CacheItem = Nothing
        StocktakeItem_TotalsGrid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If

      End With
    Catch ex As ZALRONOR.Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub
#End Region

#Region " ProductTypeIDFilterComboBox "
  Public Sub ProductTypeIDFilterComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Granted
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.NotEditable
        End If

        .ProductIDFilterComboBox.SelectedValue = Nothing

        If .ProductTypeIDFilterComboBox.SelectedValue Then
          FILTER_PANEL_DATA.ProductID_CACHEITEM = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Product_SimpleList.Get(True, .ProductTypeIDFilterComboBox.SelectedValue)
          If Not FILTER_PANEL_DATA.ProductID_CACHEITEM.Success Then Throw New ZALRONOR.Common.Structures.ScreenDataException(FILTER_PANEL_DATA.ProductID_CACHEITEM)
          WFSV.IsSuppressEvents = True
          .ProductIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductID_CACHEITEM.Data, ZALRONOR.Common.DAL.Silos.Product_SimpleList.Fields.PRODUCTID, ZALRONOR.Common.DAL.Silos.Product_SimpleList.Fields.PRODUCTNAME)
          WFSV.IsSuppressEvents = False
          .ProductIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Granted
        Else
          .ProductIDFilterComboBox.Clear()
          .ProductIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.NotEditable
        End If

        StocktakeItemGrid_DATA.CacheItem = Nothing
        StocktakeItem_TotalsGrid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If

      End With
    Catch ex As ZALRONOR.Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub
#End Region

#Region " ProductIDFilterComboBox "
  Public Sub ProductIDFilterComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Granted
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.NotEditable
        End If

        StocktakeItemGrid_DATA.CacheItem = Nothing
        StocktakeItem_TotalsGrid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If

      End With
    Catch ex As ZALRONOR.Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub
#End Region

#Region " CountByUIDFilterComboBox "
  Public Sub CountByUIDFilterComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Granted
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.NotEditable
        End If

        StocktakeItemGrid_DATA.CacheItem = Nothing
        StocktakeItem_TotalsGrid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If

      End With
    Catch ex As ZALRONOR.Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub
#End Region

#Region " IsNotEmptyLocationFilterCheckBox "
  Public Sub IsNotEmptyLocationFilterCheckBox_ToggleStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Granted
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.NotEditable
        End If

        StocktakeItemGrid_DATA.CacheItem = Nothing
        StocktakeItem_TotalsGrid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If

      End With
    Catch ex As ZALRONOR.Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub
#End Region

#Region " IsNotAsPlannedFilterCheckBox "
  Public Sub IsNotAsPlannedFilterCheckBox_ToggleStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Granted
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.NotEditable
        End If

        StocktakeItemGrid_DATA.CacheItem = Nothing
        StocktakeItem_TotalsGrid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If

      End With
    Catch ex As ZALRONOR.Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub
#End Region

#End Region

#End Region

#Region " Refresh Controls "
  Private _isModal As Boolean
  Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType, Optional ByVal gridName As String = Nothing)
    Dim _isModalNormal As Boolean = True
    Dim modal As RalnoRo.WinForms.Security.PermissionType
    Dim unmodal As RalnoRo.WinForms.Security.PermissionType

    With _cfg.Fields
      Dim isDirty As Boolean = _cfg.DataBinder.IsDirty() Or _
                               _cfg.Fields.StocktakeItemGrid.IsDirty

      Dim isValidStocktakeItemGrid As Boolean = _isModalNormal And _
                                                StocktakeItemGrid_IsValid()


      If isDirty <> _isModal Then

        _isModal = isDirty

        App.MainForm.IsModal = isDirty

        If isDirty Then
          modal = PermissionType.NotEditable
          unmodal = PermissionType.NotAvailable
        Else
          modal = PermissionType.Granted
          unmodal = PermissionType.Granted
        End If

        App.MainForm.SetNonActiveWindows(modal, unmodal)

        '-- Top and Left Menu 
        App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = modal
        App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = modal

        '-- Main Tab
        SetScreenTabModalPermissionType("Main", modal)

        .StockLocationIDFilterComboBox.ControlPermissions.ModalPermissionType = modal
        .ProductTypeIDFilterComboBox.ControlPermissions.ModalPermissionType = modal
        .ProductIDFilterComboBox.ControlPermissions.ModalPermissionType = modal
        .CountByUIDFilterComboBox.ControlPermissions.ModalPermissionType = modal
        .IsNotEmptyLocationFilterCheckBox.ControlPermissions.ModalPermissionType = modal
        .IsNotAsPlannedFilterCheckBox.ControlPermissions.ModalPermissionType = modal

        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = unmodal
        .FilterPanelClearButton.ControlPermissions.ModalPermissionType = unmodal

        .ConfirmStocktakeButton.ControlPermissions.ModalPermissionType = unmodal
        .DiscardStocktakeButton.ControlPermissions.ModalPermissionType = unmodal
        .ViewStock_MovementButton.ControlPermissions.ModalPermissionType = unmodal

        Select Case userInteractionType
          Case RalnoRo.WinForms.Constants.UserInteractionType.CellEdit
          Case RalnoRo.WinForms.Constants.UserInteractionType.Grid
            .StocktakeItemGrid.ControlPermissions.ModalPermissionType = modal
          Case RalnoRo.WinForms.Constants.UserInteractionType.Cancel
            .StocktakeItemGrid.ControlPermissions.ModalPermissionType = modal
        End Select

      End If

      If isDirty AndAlso ((isValidStocktakeItemGrid)) Then
        .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Granted
      Else
        .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.NotAvailable
      End If


      If isDirty OrElse Not .StocktakeID.HasValue Then
        .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Granted
      Else
        .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.NotAvailable
      End If

      .StocktakeItemGrid.ApplyPermissionType()
    End With
  End Sub

  Friend Sub SetScreenTabModalPermissionType(ByVal excludeScreenTab As String, ByVal permissionType As RalnoRo.WinForms.Security.PermissionType)
    With _cfg.Fields
      If excludeScreenTab <> "Main" Then .MainTab.ControlPermissions.ModalPermissionType = permissionType
      If excludeScreenTab <> "StocktakeItem_Totals" Then .StocktakeItem_TotalsTab.ControlPermissions.ModalPermissionType = permissionType
      If excludeScreenTab <> "ItemReport" Then .ItemReportTab.ControlPermissions.ModalPermissionType = permissionType
      If excludeScreenTab <> "TotalsReport" Then .TotalsReportTab.ControlPermissions.ModalPermissionType = permissionType
    End With
  End Sub

#Region " IsGridValid "

#Region " StocktakeItemGrid_IsValid "
  Public Function StocktakeItemGrid_IsValid() As Boolean
    With _cfg.Fields
      If .StocktakeItemGrid.ControlPermissions.CurrentPermissionType = PermissionType.NotAvailable OrElse _
      .StocktakeItemGrid.Data Is Nothing Then Return True
      Return Not _
(From row In .StocktakeItemGrid.Data
Where Not CBool(row.Field(Of Boolean?)(Main.Screens.Stocktake.Details.Fields.StocktakeItemGrid_Columns.COLUMN_ISVALID.ColumnName))
Select row).Any AndAlso (.StocktakeItemGrid.IsDirty AndAlso .StocktakeItemGrid.IsCurrentRowNew AndAlso StocktakeItemGrid_RowIsValid(.StocktakeItemGrid.CurrentRow)) OrElse Not _
(From row In .StocktakeItemGrid.Data
Where Not CBool(row.Field(Of Boolean?)(Main.Screens.Stocktake.Details.Fields.StocktakeItemGrid_Columns.COLUMN_ISVALID.ColumnName))
Select row).Any
    End With
  End Function
#End Region

#Region " StocktakeItemGrid_RowIsValid "
  Public Function StocktakeItemGrid_RowIsValid(ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow) As Boolean
    With _cfg.Fields
      If row.ValidationValue(Fields.StocktakeItemGrid_Columns.ProductID) Is Nothing Then
        Return False
      ElseIf CDec(row.ValidationValue(Fields.StocktakeItemGrid_Columns.ActualItemQty)) < 0 Then
        Return False
      Else
        Return True
      End If
    End With
  End Function
#End Region

#End Region

#Region " GetState "

  Protected Function GetState() As State
    With _cfg.Fields
      Return New State(.StocktakeID Is Nothing, _
       .StocktakeID IsNot Nothing, _
       ZALRONOR.Common.Helpers.GeneralHelpers.ExactMatch(.IsUnconfirmed, False), ZALRONOR.Common.Helpers.GeneralHelpers.ExactMatch(.IsUnconfirmed, True))

    End With
  End Function
#End Region

#Region " RefreshState "
  Public Sub RefreshState()
    Try
      With _cfg.Fields
        Dim state As ZALRONOR.Main.Screens.Stocktake.Details.State = GetState()

        .MainTab.ControlPermissions.ResetState()
        .StocktakeItem_TotalsTab.ControlPermissions.ResetState()
        .ItemReportTab.ControlPermissions.ResetState()
        .TotalsReportTab.ControlPermissions.ResetState()

        If .Tabs.SelectedTab = .StocktakeItem_TotalsTab.Name Then .StocktakeItem_TotalsTab.ControlPermissions.ResetState()
        If .Tabs.SelectedTab = .ItemReportTab.Name Then .ItemReportTab.ControlPermissions.ResetState()
        If .Tabs.SelectedTab = .TotalsReportTab.Name Then .TotalsReportTab.ControlPermissions.ResetState()

        .ConfirmStocktakeButton.ControlPermissions.ResetState()
        .DiscardStocktakeButton.ControlPermissions.ResetState()
        .ViewStock_MovementButton.ControlPermissions.ResetState()

        If state.Add Then
          .StocktakeItem_TotalsTab.ControlPermissions.StatePermissionType = PermissionType.NotAvailable
          If .Tabs.SelectedTab = .StocktakeItem_TotalsTab.Name Then .Tabs.SelectDefaultTab(False)
        End If
        If state.Add Then
          .ItemReportTab.ControlPermissions.StatePermissionType = PermissionType.NotAvailable
          If .Tabs.SelectedTab = .ItemReportTab.Name Then .Tabs.SelectDefaultTab(False)
        End If
        If state.Add Then
          .TotalsReportTab.ControlPermissions.StatePermissionType = PermissionType.NotAvailable
          If .Tabs.SelectedTab = .TotalsReportTab.Name Then .Tabs.SelectDefaultTab(False)
        End If

        If state.Add Then .ConfirmStocktakeButton.ControlPermissions.StatePermissionType = PermissionType.NotAvailable
        If state.IsNotUnconfirmed Then .ConfirmStocktakeButton.ControlPermissions.StatePermissionType = PermissionType.NotAvailable

        If state.Add Then .DiscardStocktakeButton.ControlPermissions.StatePermissionType = PermissionType.NotAvailable
        If state.IsNotUnconfirmed Then .DiscardStocktakeButton.ControlPermissions.StatePermissionType = PermissionType.NotAvailable

        If state.Add Then .ViewStock_MovementButton.ControlPermissions.StatePermissionType = PermissionType.NotAvailable
        If state.IsUnconfirmed Then .ViewStock_MovementButton.ControlPermissions.StatePermissionType = PermissionType.NotAvailable

        .ConfirmStocktakeButton.ControlPermissions.ApplyPermissionType()
        .DiscardStocktakeButton.ControlPermissions.ApplyPermissionType()
        .ViewStock_MovementButton.ControlPermissions.ApplyPermissionType()

        .MainTab.ControlPermissions.ApplyPermissionType()
        .StocktakeItem_TotalsTab.ControlPermissions.ApplyPermissionType()
        .ItemReportTab.ControlPermissions.ApplyPermissionType()
        .TotalsReportTab.ControlPermissions.ApplyPermissionType()

        If .Tabs.SelectedTab = .StocktakeItem_TotalsTab.Name Then .StocktakeItem_TotalsTab.ControlPermissions.ApplyPermissionType()
        If .Tabs.SelectedTab = .ItemReportTab.Name Then .ItemReportTab.ControlPermissions.ApplyPermissionType()
        If .Tabs.SelectedTab = .TotalsReportTab.Name Then .TotalsReportTab.ControlPermissions.ApplyPermissionType()

      End With

    Catch ex As ZALRONOR.Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub
#End Region

#End Region

#Region " Save Controls Changes "
  Public Sub MainSaveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Dim exit_sub As Boolean = True
    Dim isSuccess As Boolean = True
    Dim partialSuccess As Boolean = False
    With _cfg.Fields

      If Not .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Granted Then Exit Sub

      If exit_sub Then

        If isSuccess Then
          isSuccess = _cfg.DataBinder.StocktakeItemGrid_Save()
        End If

        If .StocktakeItemGrid.IsPartialSuccess Then partialSuccess = True

        '-- Grid Error Check
        If .StocktakeItemGrid.HasError Then
          .StocktakeItemGrid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .StocktakeItemGrid.ErrorCount)
        Else
          .StocktakeItemGrid.SaveErrorMessage = Nothing
        End If
      End If

      '-- Refresh Screen Controls
      If exit_sub AndAlso isSuccess Then
        _cfg.Refresh()
      Else
        If exit_sub Then
          _cfg.DataBinder.Refresh_StocktakeItemGrid()
          If .StocktakeItemGrid.HasError Then _
                    MessageBoxHelper.ShowOK(.StocktakeItemGrid.SaveErrorMessage)
        End If
      End If

    End With
  End Sub

  Public Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    With _cfg.Fields
      If Not .StocktakeID.HasValue Then
        _cfg.DataBinder.IsDirty = False
        Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Cancel)
        App.MainForm.CloseScreen(_cfg)
      Else
        _cfg.Refresh()
      End If
    End With
  End Sub
#End Region

#Region " Grid Leave "

#Region " StocktakeItemGrid_Leave "
  Friend Sub StocktakeItemGrid_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs)
    With _cfg.Fields
      ' Delete new blank row on leave
      If .StocktakeItemGrid.CurrentRow(False) IsNot Nothing AndAlso .StocktakeItemGrid.CurrentRow.IsNewRow AndAlso Not StocktakeItemGrid_RowIsValid(.StocktakeItemGrid.CurrentRow(True)) Then
        .StocktakeItemGrid.DeleteCurrentRow()
      End If
    End With
  End Sub
#End Region

#End Region

#Region " Tab Counts "
  Friend Sub ApplyTabCount()
    With _cfg.Fields
      If .StocktakeID.HasValue Then
        .Tabs.SetCaption("Main", "Stocktake Items (" & (SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(ZALRONOR.Common.DAL.Silos.StockTake.Fields.STOCKTAKEITEMCOUNT, True)) & ")")
        .Tabs.SetCaption("StocktakeItem_Totals", "Stocktake Totals (" & (SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(ZALRONOR.Common.DAL.Silos.StockTake.Fields.STOCKTAKEITEMTOTALCOUNT, True)) & ")")
      Else
        .Tabs.SetCaption("Main", "Stocktake Items")
        .Tabs.SetCaption("StocktakeItem_Totals", "Stocktake Totals")
      End If
    End With
  End Sub
#End Region

  Friend Function DiscardStockTake() As Boolean
    With _cfg.Fields
      Dim msg As String

      msg = "This action will permanently remove this Stocktake and all its items. Are you sure you want to discard this stocktake?"

      If Not String.IsNullOrEmpty(msg) AndAlso MessageBoxHelper.ShowYesNo(msg, False) = DialogResult.No Then Return False

      Dim isSuccess As Boolean = True
      Dim pr As ZALRONOR.Common.DAL.Framework.ProcResult

      pr = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StockTake.Delete(.StockTakeID)
      If Not pr.Success Then
        isSuccess = False
        If pr.IsNotValidation Then MainForm.LogScreenProcResultError(pr)
        MessageBoxHelper.ShowOK(pr.UserErrorMessage, False)
      End If

      MainForm.CloseScreen(_cfg)

      If isSuccess Then
        MessageBoxHelper.ShowOK("The Stocktake has been discarded", False)
      End If

      Return isSuccess

    End With
  End Function
End Class
End Namespace
