' Handles user actions on a stock list screen: the add button, keyboard shortcuts, grid row
' buttons and the filter panel, all through the screen configuration held in _cfg. Each filter
' control change sets the Filter button's permission from DataBinder.Filters_IsValid, clears
' Grid_DATA.CacheItem and, once the screen is initialised, hides the content panel. The Filter
' button then sets IsFilterButtonClicked and calls _cfg.Refresh to reload the grid. Row buttons
' open move, scrap or correction dialogs for the row's CurrentStockID and refresh afterwards, or
' open a movement list screen. The filter change handlers turn any exception into SetAbortAndClose
' followed by a critical screen error.
Option Strict On

Imports ZALRONOR.Common.Structures

Namespace Stock_Manage.List

  ''' <summary>
  ''' The List screen business logic
  ''' </summary>
  Public Class BusinessLogic

    ''' <summary>
    ''' The configuration owns the fields, data binder, spawn parameters and screen flags. Every
    ''' handler here reads and writes through it, and the class holds no other instance state.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Instantiates the Business Logic
    ''' </summary>
    ''' <param name="config">The screen configuration</param>
    Public Sub New(config As Configuration)
      _cfg = config
    End Sub

#Region "** (INTERNAL) EVENT HANDLERS **"

    ''' <summary>Handler called after a tab has changed over</summary>
    Friend Overloads Sub TabChanged(sender As Object, e As EventArgs)
      ' A tab switch refreshes the whole screen rather than only the grid on the new tab.
      _cfg.Refresh()
    End Sub

#End Region

#Region "** MOUSE AND NAVIGATION EVENT HANDLERS **"

    Public Sub ADDSTOCK_ADDBUTTON_Click(sender As Object, e As EventArgs)
      With _cfg.Fields
        ' The dialog result is checked twice below: once to decide on a refresh, once to decide
        ' where focus goes.
        Dim result = RalnoRo.WinForms.Base.App.MainForm.OpenDialog(GetType(Stock_Add.Editor.Configuration), New Stock_Add.Editor.SpawnParameters)
        ' A cancelled dialog still refreshes when HasRowVersionValidation is set, so the list is
        ' reloaded in that case too.
        If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then _cfg.Refresh()
        If result.Result = DialogResult.Cancel Then
          ' Only on cancel does focus return to the first filter control.
          _cfg.SelectFirstFilter()
        End If
      End With
    End Sub
#End Region

#Region "** KEYDOWN HANDLER **"

    Public Sub KeyDown(e As KeyEventArgs)

      With _cfg

        ' F11 and Alt+C leave the handler at once, with no action.
        If e.KeyCode = Keys.F11 Then Return

        If e.Alt = True And e.KeyCode = Keys.C Then Return

        ' F4 highlights the toggle that applies. A zero-width expanded filter panel column means
        ' the panel is collapsed, so Expand is highlighted; any other width highlights Collapse.
        If e.KeyCode = Keys.F4 Then

          If RalnoRo.WinForms.Base.App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
            _cfg.Fields.FilterPanelExpandButton.Highlight()
          Else
            _cfg.Fields.FilterPanelCollapseButton.Highlight()
          End If

        ElseIf e.Alt = True And e.KeyCode = Keys.F Then
          ' Alt+F works only when the filter button's current permission is Allow. The button is
          ' selected first, then the click handler runs with Nothing for sender and args.
          If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Allow Then
            .Fields.FilterPanelFilterButton.Select()
            .BusinessLogic.FilterButton_Click(Nothing, Nothing)
          End If

        ElseIf e.Alt = True And e.KeyCode = Keys.L Then
          ' Alt+L selects the clear button and runs its click handler directly, with Nothing for
          ' sender and args.
          .Fields.FilterPanelClearButton.Select()
          .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
        End If

      End With

    End Sub

#End Region

#Region "** DATA EVENT HANDLERS **"

    ''' <summary>Handler called when data needs to be refreshed upon a tab change</summary>
    Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)

      'INITIALISE GRID IF REQUIRED
      If Not _cfg.Fields.Grid.IsInitialised Then
        ' The grid is built once, on the first visit to its tab. Data is then reloaded only if the
        ' screen is not initialised, the grid is dirty, or Grid_DATA.IsValid() returns False.
        _cfg.Fields.Grid.Initialise()
      End If

      'REFRESH DATA SOURCES FOR AFFECTED CONTROLS
      If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid() Then _cfg.DataBinder.Refresh_Grid()

    End Sub

#End Region

#Region "** GRID EVENT HANDLERS **"

    ''' <summary>Handles the ButtonClick event for GRID</summary>
    Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As RalnoRo.WinForms.Controls.Grids.GridRow)
      With _cfg.Fields

        ' buttonName picks the action. A name that matches no Case does nothing.
        Select Case buttonName

          Case "GRID_EDITSTOCK_MOVEBUTTON"

            ' A row without a ProductID is skipped. CurrentStockID is passed as Integer?, so a row
            ' holding Nothing there hands Nothing to the dialog.
            If row.Value(Fields.Grid_Columns.ProductID) Is Nothing Then Return

            Dim screenResult = RalnoRo.WinForms.Base.App.MainForm.OpenDialog(GetType(Stock_Move.Editor.Configuration), New Stock_Move.Editor.SpawnParameters With {.CurrentStockID = CType(row.Value(Fields.Grid_Columns.CurrentStockID), System.Nullable(Of Integer))})

            ' Same refresh rule as the add button: refresh unless the dialog was cancelled without
            ' row-version validation.
            If screenResult.Result <> DialogResult.Cancel OrElse screenResult.HasRowVersionValidation Then
              _cfg.Refresh()
            End If


          ' Same pattern as the move button, opening the scrap editor for the row's
          ' CurrentStockID.
          Case "GRID_EDITSTOCK_SCRAPBUTTON"

            If row.Value(Fields.Grid_Columns.ProductID) Is Nothing Then Return

            Dim screenResult = RalnoRo.WinForms.Base.App.MainForm.OpenDialog(GetType(Stock_Scrap.Editor.Configuration), New Stock_Scrap.Editor.SpawnParameters With {.CurrentStockID = CType(row.Value(Fields.Grid_Columns.CurrentStockID), System.Nullable(Of Integer))})

            If screenResult.Result <> DialogResult.Cancel OrElse screenResult.HasRowVersionValidation Then
              _cfg.Refresh()
            End If

          ' Same pattern again, opening the correction editor.
          Case "GRID_EDITSTOCK_CORRECTIONBUTTON"

            If row.Value(Fields.Grid_Columns.ProductID) Is Nothing Then Return

            Dim screenResult = RalnoRo.WinForms.Base.App.MainForm.OpenDialog(GetType(Stock_Correction.Editor.Configuration), New Stock_Correction.Editor.SpawnParameters With {.CurrentStockID = CType(row.Value(Fields.Grid_Columns.CurrentStockID), System.Nullable(Of Integer))})

            If screenResult.Result <> DialogResult.Cancel OrElse screenResult.HasRowVersionValidation Then
              _cfg.Refresh()
            End If

          Case "GRID_VIEWSTOCK_MOVEMENTBUTTON"

            If row.Value(Fields.Grid_Columns.ProductID) Is Nothing Then Return

            ' Opens the movement list as a screen, not a dialog. It is prefiltered to current
            ' movements (IsCurrent True) for the row's product, product type and stock location.
            ' No result is checked and no refresh follows.
            RalnoRo.WinForms.Base.App.MainForm.OpenScreen(GetType(Stock_Movement.List.Configuration), New Stock_Movement.List.SpawnParameters With {.IsCurrent = New Boolean?(True), .ProductID = CType(row.Value(Fields.Grid_Columns.ProductID), System.Nullable(Of Integer)), .ProductTypeID = CType(row.Value(Fields.Grid_Columns.ProductTypeID), System.Nullable(Of Integer)), .StockLocationID = CType(row.Value(Fields.Grid_Columns.StockLocationID), System.Nullable(Of Integer))}, False)

        End Select

      End With

    End Sub

#End Region

#Region "** FILTERPANEL EVENT HANDLERS **"

    ''' <summary>Handles the FilterButton click on GRID_FILTER</summary>
    Public Sub FilterButton_Click(sender As Object, e As EventArgs)
      With _cfg.Fields
        'ENABLE FILTERING THE DATAGRID
        Grid_DATA.CacheItem = Nothing
        ' The cache is cleared and the flag is set before Refresh runs, so the refresh starts from
        ' both.
        _cfg.IsFilterButtonClicked = True

        'REFRESH DATA SOURCES FOR AFFECTED CONTROLS
        _cfg.Refresh()
      End With
    End Sub

    ''' <summary>Handles the ClearFilterButton click on GRID_FILTER</summary>
    Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)
      With _cfg.Fields

        'ENABLE FILTERING THE DATAGRID
        Grid_DATA.CacheItem = Nothing
        ' Fresh spawn parameters drop any values the screen was opened with, together with the
        ' filter control values below.
        _cfg.SpawnParameters = New SpawnParameters

        'RESET FILTER CONTROLS
        .StockLocationIDFilterComboBox.SelectedValue = Nothing
        .ProductTypeIDFilterComboBox.SelectedValue = Nothing
        .ProductIDFilterComboBox.SelectedValue = Nothing
        .DBSearchTextFilterTextBox.Value = Nothing
        ' Resets the flag that FilterButton_Click sets, before the refresh.
        _cfg.IsFilterButtonClicked = False

        'REFRESH DATA SOURCES FOR AFFECTED CONTROLS
        _cfg.Refresh()

      End With
    End Sub


    '************************************************************************
    '*** COLLAPSE AND EXPAND BUTTON METHODS CAN BE CHANGED AS REQUIRED FOR
    '*** CUSTOM WORKFLOWS
    '************************************************************************

    ''' <summary>Handles the collapse FilterPanel toggle button click</summary>
    Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)

      'COLLAPSE FILTERPANEL
      RalnoRo.WinForms.Base.App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)

      'SELECT FIRST CONTROL ON CONTENTPANEL
      _cfg.SelectNextControl(DirectCast(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing), TableLayoutPanel).Controls.Item(0), True)

    End Sub

    ''' <summary>Handles the expand FilterPanel toggle button click</summary>
    Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)

      'EXPAND FILTERPANEL
      RalnoRo.WinForms.Base.App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)

      'SELECT FIRST FILTER
      _cfg.SelectFirstFilter()

    End Sub

    ''' <summary>Handles the SelectedValueChanged Event For StockLocationIDFilterComboBox</summary>
    Public Sub StockLocationIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

      ' The four filter change handlers share one pattern. Each sets the Filter button's modal
      ' permission to Allow or Disable from Filters_IsValid and clears the grid cache. After
      ' initialisation, each also resets IsFilterButtonClicked and hides the content panel, so
      ' results from earlier filters stay hidden until Filter is pressed again.
      Try

        With _cfg.Fields

          'ENABLE / DISABLE FILTER BUTTON
          If _cfg.DataBinder.Filters_IsValid() Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Allow
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disable
          End If

          'CLEAR THE REFERENCED DATAGRID ITEM
          Grid_DATA.CacheItem = Nothing

          'CLEAR CONTENTPANEL AND ENABLE / DISABLE VISIBILITY IF DATAGRID SHOWING
          If _cfg.IsInitialised Then
            ' Only after initialisation. Before that, the flag and the content panel are left as
            ' they are.
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If

        End With

      Catch ex As ScreenDataException
        ' A ScreenDataException supplies its own error type, parameter text and user message. Any
        ' other exception is recorded as an unhandled screen error, with its stack trace as the
        ' parameter text.
        _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
      Finally
        ' This check sits in Finally, so it runs after either catch. It also fires if
        ' IsAbortAndClose was already set before this handler ran.
        If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg, , ,)
      End Try

    End Sub

    ''' <summary>Handles the SelectedValueChanged Event For ProductTypeIDFilterComboBox</summary>
    Public Sub ProductTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

      Try

        With _cfg.Fields

          'ENABLE / DISABLE FILTER BUTTON
          If _cfg.DataBinder.Filters_IsValid() Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Allow
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disable
          End If

          'NULL OUT DEPENDANT VALUES
          .ProductIDFilterComboBox.SelectedValue = Nothing
          ' The product combo depends on product type. Its value has just been cleared. With a
          ' type chosen, it is reloaded with that type's products from Product_SimpleList and
          ' enabled; with none, it is emptied and made read-only.
          If .ProductTypeIDFilterComboBox.SelectedValue IsNot Nothing Then

            'GET CACHEITEM
            FILTER_PANEL_DATA.ProductID_CACHEITEM = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Product_SimpleList.Get(False, .ProductTypeIDFilterComboBox.SelectedValue)

            'ALERT IF CACHEITEM CONTAINS AN ERROR
            If Not FILTER_PANEL_DATA.ProductID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ProductID_CACHEITEM, False)

            'BIND CACHEITEM TO CONTROL
            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
            ' A failed cache item has already been thrown as a ScreenDataException above, so only
            ' successful data reaches Initialize. IsSuppressEvents is True only around this call.
            .ProductIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductID_CACHEITEM.Data, ZALRONOR.Common.DAL.Silos.Product_SimpleList.Fields.PRODUCTID, ZALRONOR.Common.DAL.Silos.Product_SimpleList.Fields.PRODUCTNAMEANDCODE)
            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False

            'ENABLE CONTROL
            .ProductIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Allow

          Else

            'NO DEPENDANCY SELECTED - REVERT BACK TO READ ONLY STATE
            .ProductIDFilterComboBox.Clear()
            ' With no product type there is nothing to choose from, so the product combo is
            ' emptied and its dependency permission is set to ReadOnly.
            .ProductIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly

          End If

          'CLEAR THE REFERENCED DATAGRID ITEM
          Grid_DATA.CacheItem = Nothing

          'CLEAR CONTENTPANEL AND ENABLE / DISABLE VISIBILITY IF DATAGRID SHOWING
          If _cfg.IsInitialised Then
            ' Same reset as the other filter handlers. A new product type invalidates any grid
            ' currently shown.
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If

        End With

      Catch ex As ScreenDataException
        ' This catch also receives the ScreenDataException built from a failed product cache item
        ' above.
        _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
      Finally
        If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg, , ,)
      End Try

    End Sub

    ''' <summary>Handles the SelectedValueChanged Event For ProductIDFilterComboBox</summary>
    Public Sub ProductIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

      Try

        ' Product is the last combo in the chain and has no dependants, so it only runs the shared
        ' validate, clear and hide steps.
        With _cfg.Fields

          'ENABLE / DISABLE FILTER BUTTON
          If _cfg.DataBinder.Filters_IsValid() Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Allow
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disable
          End If

          'CLEAR THE REFERENCED DATAGRID ITEM
          Grid_DATA.CacheItem = Nothing

          'CLEAR CONTENTPANEL AND ENABLE / DISABLE VISIBILITY IF DATAGRID SHOWING
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If

        End With

      Catch ex As ScreenDataException
        ' Same error handling as the other filter handlers.
        _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
      Finally
        If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg, , ,)
      End Try

    End Sub

    '************************************************************************
    '*** PHRASE SEARCH TEXT CHANGE METHODS CAN BE CHANGED AS REQUIRED FOR
    '*** CUSTOM WORKFLOWS
    '************************************************************************

    ''' <summary>Handles the TextChanged Event For DBSearchTextFilterTextBox</summary>
    Public Sub DBSearchTextFilterTextBox_TextChanged(sender As Object, e As EventArgs)

      ' TextChanged fires on every text edit, so each keystroke revalidates the filters, clears
      ' the grid cache and hides the content panel.
      Try

        With _cfg.Fields

          'ENABLE / DISABLE FILTER BUTTON
          If _cfg.DataBinder.Filters_IsValid() Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Allow
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disable
          End If

          'CLEAR THE REFERENCED DATAGRID ITEM
          Grid_DATA.CacheItem = Nothing

          'CLEAR CONTENTPANEL AND ENABLE / DISABLE VISIBILITY IF DATAGRID SHOWING
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If

        End With

      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
      Finally
        ' As in the other handlers, the critical error runs whenever the abort flag is set by the
        ' time Finally is reached.
        If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg, , ,)
      End Try

    End Sub

#End Region

  End Class

End Namespace
