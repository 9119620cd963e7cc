' Runs a stock allocation list screen: keyboard shortcuts, grid refresh, opening a transfer editor
' dialog from a grid row, the filter panel buttons and the filter-change handlers. Every method
' works through the Configuration given to the constructor, plus the shared caches Grid_DATA and
' FILTER_PANEL_DATA. Each filter-change handler re-checks filter validity to enable or disable the
' Filter button and clears the grid cache. Once the screen is initialised, it also hides the
' content panel and resets IsFilterButtonClicked, so results show again only after Filter is
' pressed. Two filters cascade: product type fills the product list, and client fills the job
' list.
Imports ZALRONOR.Common.DAL.Silos
Imports ZALRONOR.Main.Screens.StockAllocation_Available.List
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings

Namespace StockAllocation_Available.List
   Public Class BusinessLogic
      ''' <summary>
      ''' Screen configuration shared by all handlers; it holds the fields, data binder, spawn
      ''' parameters and the initialised, filter-clicked and abort flags.
      ''' </summary>
      Private ReadOnly _cfg As Configuration

      Sub New(ByVal config As Configuration)
         _cfg = config
      End Sub

      ' Handles key down events on the screen
      Public Sub KeyDown(ByVal e As KeyEventArgs)
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
         With _cfg

            ' F11 and Alt+C return here before the Select Case, so no other shortcut handling runs
            ' for them.
            If e.KeyCode = Keys.F11 Then
               '''''''''''''''''''''''''''''''''''''''All Keypreviews''''''''''''''

               Exit Sub
            ElseIf e.Alt And e.KeyCode = Keys.C Then
               '''''''''''''''''''''''Control Keypreviews'

               Exit Sub

            End If

            ' Select Case True runs only the first Case whose condition holds, so one key press
            ' triggers at most one shortcut.
            Select Case True
               Case e.KeyCode = Keys.F4
                  ' A filter column width of 0 means the filter panel is collapsed, so F4
                  ' highlights the expand button; any other width highlights the collapse button.
                  If App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                     _cfg.Fields.FilterPanelExpandButton.Highlight()
                  Else
                     _cfg.Fields.FilterPanelCollapseButton.Highlight()
                  End If
               Case e.Alt And e.KeyCode = Keys.F ' ctrl + F = Filter
                  ' Alt+F filters only while the Filter button's current permission is
                  ' EnableUpdate; the filter-change handlers below set its modal permission from
                  ' Filters_IsValid.
                  If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.EnableUpdate Then
                     .Fields.FilterPanelFilterButton.Select()
                     .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                  End If
               Case e.Alt And e.KeyCode = Keys.L ' ctrl + L = Clear
                  ' Alt+L clears the filters without any permission check, unlike Alt+F.
                  .Fields.FilterPanelClearButton.Select()
                  .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
            End Select

         End With
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
      End Sub

      ' Refreshes the grid
      Public Sub RefreshGrids_GridTab(ByVal sender As Object, ByVal e As EventArgs)
         ' init the grid if not initialised
         If Not _cfg.Fields.Grid.IsInitialised Then
            ' Initialisation runs once, before the IsDirty check reads the grid. Until
            ' _cfg.IsInitialised is true, the condition below is false and the Else branch
            ' refreshes whatever the dirty flag says, so calls made before initialisation always
            ' query.
            _cfg.Fields.Grid.Initialise()
         End If

         ' Only refresh if dirty to avoid querying database unneccessarily
         If _cfg.IsInitialised AndAlso Not _cfg.Fields.Grid.IsDirty Then
            ' Grid not dirty but is the Cache data invalid
            If Not Grid_DATA.IsValid() Then
               _cfg.DataBinder.Refresh_Grid()
            End If
         Else
            ' Grid dirty - GO&REFRESH
            _cfg.DataBinder.Refresh_Grid()
         End If
      End Sub

      ' ""Edit Details"" button click on grid
      Public Sub Grid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As GridRow)
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
         With _cfg.Fields
            ' Only the transfer button name is handled; clicks from any other grid button do
            ' nothing.
            Select Case buttonName
               Case "GRID_EDITSTOCKALLOCATION_TRANSFERBUTTON"
                  ' Rows with no RowID value open nothing.
                  If row(.Grid_Columns.RowID) IsNot Nothing Then
                     Dim sp As New Screens.StockAllocation_Transfer.Editor.SpawnParameters
                     sp.RowID = row(.Grid_Columns.RowID)
                     Dim ScreenReturnValue = App.MainForm.OpenDialog(GetType(Screens.StockAllocation_Transfer.Editor.Configuration), sp)
                     ' The list refreshes unless the dialog was cancelled without a row version
                     ' flag. For example, Cancel with HasRowVersionValidation true still
                     ' refreshes, while Cancel with it false leaves the grid unchanged.
                     If ScreenReturnValue.Result <> DialogResult.Cancel OrElse ScreenReturnValue.HasRowVersionValidation Then
                        _cfg.Refresh()
                     End If
                  End If
            End Select

         End With
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
      End Sub

      ' <summary>
      ' Open the editor when allowed in the list on a row double clicked
      ' </summary>
      Friend Sub Grid_RowDoubleClick(ByVal sender As Object, ByVal row As GridRow)
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
         With _cfg.Fields
            ' A double click opens the editor when the button permission is EnableUpdate. It also
            ' opens when the permission is DisableUpdate and the button is neither a data action
            ' nor modal. With DisableUpdate on a modal button, or any other permission, nothing
            ' happens.
            If .Grid_Columns.EditStockAllocation_TransferButton.ControlPermissions.CurrentPermissionType = PermissionType.EnableUpdate _
                  OrElse (.Grid_Columns.EditStockAllocation_TransferButton.ControlPermissions.CurrentPermissionType = PermissionType.DisableUpdate _
                  AndAlso Not .Grid_Columns.EditStockAllocation_TransferButton.IsDataAction _
                  AndAlso Not .Grid_Columns.EditStockAllocation_TransferButton.ControlPermissions.IsModal) Then
               ' Goes through the button path, so the RowID check and the refresh rule apply here
               ' too.
               Grid_ButtonClick(sender, "GRID_EDITSTOCKALLOCATION_TRANSFERBUTTON", row)
            End If
         End With
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
      End Sub

      ' <summary>
      ' Performs the filter button click action
      ' </summary>
      Public Sub FilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
         With _cfg.Fields
            ' Dropping the cache before Refresh discards the cached grid data. Setting
            ' IsFilterButtonClicked to true marks that results were asked for; any later filter
            ' change sets it back to false.
            Grid_DATA.CacheItem = Nothing
            _cfg.IsFilterButtonClicked = True
            _cfg.Refresh()
         End With
      End Sub

      ' <summary>
      ' Clears the filter
      ' </summary>
      Public Sub ClearFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
         With _cfg.Fields
            Grid_DATA.CacheItem = Nothing
            ' Fresh spawn parameters replace any values the screen was opened with, so a reset
            ' does not restore the opening filters.
            _cfg.SpawnParameters = New SpawnParameters
            .ProductTypeIDFilterComboBox.SelectedValue = Nothing
            .ProductIDFilterComboBox.SelectedValue = Nothing
            .ClientIDFilterComboBox.SelectedValue = Nothing
            .JobIDFilterComboBox.SelectedValue = Nothing
            .DBSearchTextFilterTextBox.Value = Nothing
            ' The flag is reset to false, as the filter-change handlers do, so a cleared screen
            ' does not count as filtered.
            _cfg.IsFilterButtonClicked = False
            _cfg.Refresh()
         End With

      End Sub

      ' <summary>
      ' collapses the filter
      ' </summary>
      Public Sub CollapseFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
         ' After collapsing, focus moves on from the first control of the content panel. CType
         ' throws if that panel is not a TableLayoutPanel, and Controls(0) needs at least one
         ' child control.
         App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
         ' trigger events
         _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL), TableLayoutPanel).Controls(0), True)

      End Sub

      ' <summary>
      ' Expands the filter
      ' </summary>
      Public Sub ExpandFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
         ' After expanding, focus goes to the first filter control.
         App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
         ' trigger events
         _cfg.SelectFirstFilter()
      End Sub

   ' <summary>
   ' FILTER EVENT: Refresh grid
   ' </summary>
      Public Sub ProductTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
         ' ScreenDataException carries its own error type and user message into SetAbortAndClose.
         ' Any other exception is reported as an unhandled screen error with its stack trace. The
         ' Finally raises the critical error only when an abort was set.
         Try
            With _cfg.Fields
               If _cfg.DataBinder.Filters_IsValid() Then
                  ' The Filter button is enabled only while the data binder reports the current
                  ' filter values as valid.
                  .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.EnableUpdate
               Else
                  .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
               End If

               ' ProductTypeIDFilterComboBox: check & update combobox values
               .ProductIDFilterComboBox.SelectedValue = Nothing
               ' The product selection has already been cleared because it depends on product
               ' type. A chosen type reloads the product list for that type.
               If .ProductTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
                  FILTER_PANEL_DATA.ProductID_CACHEITEM = Common.Helpers.RENNONOR.DataLayer.Product_SimpleList.Get(False, .ProductTypeIDFilterComboBox.SelectedValue)
                  If Not FILTER_PANEL_DATA.ProductID_CACHEITEM.Success Then
                     ' A failed load throws into the ScreenDataException catch below, which aborts
                     ' and closes the screen.
                     Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.ProductID_CACHEITEM)
                  End If
                  ' The suppress flag is set only around the Initialize call that refills the
                  ' product combo and is cleared straight after.
                  WFSV.IsSuppressEvents = True
                  .ProductIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductID_CACHEITEM.Data, _
                                                         Common.DAL.Silos.Product_SimpleList.Fields.PRODUCTID, _
                                                         Common.DAL.Silos.Product_SimpleList.Fields.PRODUCTNAMEANDCODE)
                  WFSV.IsSuppressEvents = False
                  ' Product filtering is enabled only while a product type is chosen; with no type
                  ' chosen, the product list is emptied and set to DisableUpdate.
                  .ProductIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.EnableUpdate
               Else
                  .ProductIDFilterComboBox.Clear()
                  .ProductIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.DisableUpdate
               End If

               ' Any filter change drops the cached grid data. After initialisation, it also hides
               ' the results and resets the filter-clicked flag until Filter is pressed again;
               ' during initial load, content visibility is left alone.
               Grid_DATA.CacheItem = Nothing
               If _cfg.IsInitialised Then
                  _cfg.IsFilterButtonClicked = False
                  _cfg.SetContentPanelVisibility(False)
               End If
            End With
         Catch dx As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(dx.ErrorType, dx.Message, dx.ParameterText, dx.UserErrorMessage)
         Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
         Finally
            ' The handler name is passed so the main form's critical error handling can report
            ' where the failure came from.
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, , , "ProductTypeIDFilterComboBox_SelectedValueChanged")      ' default logic in the mainform
         End Try
      End Sub

   ' <summary>
   ' FILTER EVENT: Refresh grid
   ' </summary>
      Public Sub ProductIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
         ' Same validity, cache and visibility steps as the product type handler, with no
         ' dependent combo to reload.
         Try
            With _cfg.Fields
               If _cfg.DataBinder.Filters_IsValid() Then
                  .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.EnableUpdate
               Else
                  .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
               End If

               Grid_DATA.CacheItem = Nothing
               If _cfg.IsInitialised Then
                  _cfg.IsFilterButtonClicked = False
                  _cfg.SetContentPanelVisibility(False)
               End If
            End With
         Catch dx As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(dx.ErrorType, dx.Message, dx.ParameterText, dx.UserErrorMessage)
         Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
         Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, , , "ProductIDFilterComboBox_SelectedValueChanged")      ' default logic in the mainform
         End Try
      End Sub

   ' <summary>
   ' FILTER EVENT: Refresh grid
   ' </summary>
      Public Sub ClientIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
         Try
            With _cfg.Fields
               If _cfg.DataBinder.Filters_IsValid() Then
                  .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.EnableUpdate
               Else
                  .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
               End If

               ' ClientIDFilterComboBox: check & update combobox values
               .JobIDFilterComboBox.SelectedValue = Nothing
               ' The job selection has already been cleared. A chosen client reloads the job list
               ' for that client; the client ID goes first in this call, unlike the product list
               ' call above.
               If .ClientIDFilterComboBox.SelectedValue IsNot Nothing Then
                  FILTER_PANEL_DATA.JobID_CACHEITEM = Common.Helpers.RENNONOR.DataLayer.Job_SimpleList.Get(.ClientIDFilterComboBox.SelectedValue, True)
                  If Not FILTER_PANEL_DATA.JobID_CACHEITEM.Success Then
                     Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.JobID_CACHEITEM)
                  End If
                  ' The suppress flag is set only around the Initialize call that refills the job
                  ' combo and is cleared straight after.
                  WFSV.IsSuppressEvents = True
                  .JobIDFilterComboBox.Initialize(FILTER_PANEL_DATA.JobID_CACHEITEM.Data, _
                                                         Common.DAL.Silos.Job_SimpleList.Fields.JOBID, _
                                                         Common.DAL.Silos.Job_SimpleList.Fields.JOBFULLNAME)
                  WFSV.IsSuppressEvents = False
                  ' Job filtering is enabled only while a client is chosen; with no client chosen,
                  ' the job list is emptied and set to DisableUpdate.
                  .JobIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.EnableUpdate
               Else
                  .JobIDFilterComboBox.Clear()
                  .JobIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.DisableUpdate
               End If

               Grid_DATA.CacheItem = Nothing
               If _cfg.IsInitialised Then
                  _cfg.IsFilterButtonClicked = False
                  _cfg.SetContentPanelVisibility(False)
               End If
            End With
         Catch dx As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(dx.ErrorType, dx.Message, dx.ParameterText, dx.UserErrorMessage)
         Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
         Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, , , "ClientIDFilterComboBox_SelectedValueChanged")      ' default logic in the mainform
         End Try
      End Sub

   ' <summary>
   ' FILTER EVENT: Refresh grid
   ' </summary>
      Public Sub JobIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
         ' Same validity, cache and visibility steps as the client handler, with no dependent
         ' combo to reload.
         Try
            With _cfg.Fields
               If _cfg.DataBinder.Filters_IsValid() Then
                  .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.EnableUpdate
               Else
                  .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
               End If

               Grid_DATA.CacheItem = Nothing
               If _cfg.IsInitialised Then
                  _cfg.IsFilterButtonClicked = False
                  _cfg.SetContentPanelVisibility(False)
               End If
            End With
         Catch dx As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(dx.ErrorType, dx.Message, dx.ParameterText, dx.UserErrorMessage)
         Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
         Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, , , "JobIDFilterComboBox_SelectedValueChanged")      ' default logic in the mainform
         End Try
      End Sub

   ' <summary>
   ' FILTER EVENT: Refresh grid
   ' </summary>
      Public Sub DBSearchTextFilterTextBox_TextChanged(sender As Object, e As EventArgs)
         ' Runs on every text change, so each keystroke re-checks validity, drops the cache and,
         ' after initialisation, hides the results.
         Try
            With _cfg.Fields
               If _cfg.DataBinder.Filters_IsValid() Then
                  .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.EnableUpdate
               Else
                  .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
               End If

               Grid_DATA.CacheItem = Nothing
               If _cfg.IsInitialised Then
                  _cfg.IsFilterButtonClicked = False
                  _cfg.SetContentPanelVisibility(False)
               End If
            End With
         Catch dx As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(dx.ErrorType, dx.Message, dx.ParameterText, dx.UserErrorMessage)
         Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
         Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, , , "DBSearchTextFilterTextBox_TextChanged")      ' default logic in the mainform
         End Try
      End Sub

   End Class
End Namespace
