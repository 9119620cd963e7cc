Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Settings

Namespace Quote.List
''' <summary>
''' Event logic for the quote list screen. All screen state is reached through the Configuration
''' given to the constructor.
''' </summary>
Public Class BusinessLogic

#Region " Implementation "
  Private ReadOnly _cfg As Configuration

  Public Sub New(ByVal config As Configuration)
    ' _cfg is ReadOnly and set only here, so every handler works on this one screen configuration.
    _cfg = config
  End Sub

#End Region

#Region " Tab Changed "

  ''' <summary>
  ''' Used to catch conditions where the screen must be refreshed on a tab change.
  ''' - Permissions or labels may change based on a Screen.Refresh()
  ''' - Use the IsContentShowing property to determine the state of the Filter or Content Panel
  ''' - Use the BindScreen() sub to handle screen control data binding
  ''' </summary>
  ''' <param name="sender">The object which raised the event. Typically not used.</param>
  ''' <param name="e">Contains any event data. Typically not used.</param>
  ''' <remarks>User-coded</remarks>
  Friend Sub TabChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    ' Refresh runs on every tab change, so permissions and labels recomputed by Refresh follow the
    ' newly shown tab.
    _cfg.Refresh()
  End Sub

#End Region

#Region " Common Routines ... "

#Region " Menu "

#Region " Screen Toolbar "

  ''' <summary>
  ''' Opens the details screen with fresh SpawnParameters and no QuoteID, unlike the edit path,
  ''' which always sets one.
  ''' </summary>
  Public Sub ADDQUOTEBUTTON_Click(ByVal sender As Object, ByVal e As System.EventArgs)
    With _cfg.Fields
      App.MainForm.OpenScreen(GetType(Details.Configuration), New Details.SpawnParameters, False)
    End With
  End Sub

#End Region

#End Region

#Region " Screen Specific Routines ... "

#Region " Form KeyDown "

  ''' <summary>
  ''' Handles specific operation when a key is pressed and released.
  ''' </summary>
  ''' <param name="e">The current event arguments</param>
  ''' <remarks>User-coded</remarks>
  ''' <history>
  ''' 	22/05/2007	Created on template version 2
  ''' </history>
  Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
    ' F11 and Alt+C leave this handler before any shortcut below is considered.
    With _cfg
      ' Do nothing on single key presses
      If e.KeyCode = Keys.F11 Then Exit Sub
      ' Here `=` binds tighter than `And`, so this reads as e.Alt And (e.KeyCode = Keys.C), a
      ' Boolean test. The same holds for the Alt+F and Alt+L tests below.
      If e.Alt And e.KeyCode = Keys.C Then Exit Sub

      ' Perform default key processing
      If e.KeyCode = Keys.F4 Then
        ' A zero-width expanded filter column means the filter panel is collapsed. F4 therefore
        ' highlights the expand button when collapsed and the collapse button otherwise.
        If App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
          _cfg.Fields.FilterPanelExpandButton.Highlight()
        Else
          _cfg.Fields.FilterPanelCollapseButton.Highlight()
        End If
      Else
        If e.Alt And e.KeyCode = Keys.F Then
          ' Alt+F does nothing unless the Filter button's current permission is Enable, so the
          ' shortcut follows the button's state.
          If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enable Then
            ' Focus moves to the button before its handler runs, as a click would do. The click
            ' handlers never read sender or e, so Nothing is passed for both.
            .Fields.FilterPanelFilterButton.Select()
            .BusinessLogic.FilterButton_Click(Nothing, Nothing)
          End If
        Else
          If e.Alt And e.KeyCode = Keys.L Then
            .Fields.FilterPanelClearButton.Select()
            .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
          End If
        End If
      End If
    End With
  End Sub

#End Region

#Region " Grid "

#Region " Refresh "

  ''' <summary>
  ''' Called when the grids in the grid panel are refreshed.
  ''' </summary>
  ''' <param name="sender">The object which raised the event. Typically not used.</param>
  ''' <param name="e">Contains any event data. Typically not used.</param>
  ''' <history>
  ''' 	18/06/2006	Created
  ''' </history>
  Public Sub RefreshGrids_GridTab(ByVal sender As Object, ByVal e As EventArgs)

    ' Initialisation comes before the early-return test, so the grid is set up even on calls that
    ' then skip the reload.
    If Not _cfg.Fields.Grid.IsInitialised Then
      _cfg.Fields.Grid.Initialise()
    End If

    If _cfg.IsInitialised AndAlso Not _cfg.Fields.Grid.IsDirty AndAlso Grid_DATA.IsValid Then Return 'This should prevent the grids from being reloaded if they already have data.

    ' Any one of these is enough to reload: the screen is not yet initialised, the grid is dirty,
    ' or Grid_DATA is not valid.
    _cfg.DataBinder.Refresh_Grid()

  End Sub

#End Region

#Region " Double Click "

  ''' <summary>
  '''   Called when a grid row is clicked.
  ''' </summary>
  ''' <param name="sender">The object which raised the event. Typically not used.</param>
  ''' <param name="buttonName">The embedded button clicked or the image/row clicked for double-click</param>
  ''' <param name="row">The row clicked in the grid.</param>
  ''' <remarks>User-coded</remarks>
  ''' <history>
  ''' 	22/05/2007	Created on template version 2
  ''' </history>
  Public Sub Grid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)
    With _cfg.Fields
      ' Button names are matched as exact strings. Grid_RowDoubleClick passes the same literal, so
      ' renaming the edit button means updating both places.
      Select Case buttonName
        Case "GRID_EDITQUOTEBUTTON"
          ' Rows with no QuoteID are ignored rather than opening the details screen with an empty
          ' QuoteID.
          If row.Value(Fields.Grid_Columns.QuoteID) Is Nothing Then Exit Sub
          ' DirectCast to Integer? accepts only a boxed Integer or Nothing. A cell holding another
          ' numeric type, such as a Long, raises InvalidCastException here.
          App.MainForm.OpenScreen(GetType(Details.Configuration), New Details.SpawnParameters With {.QuoteID = DirectCast(row.Value(Fields.Grid_Columns.QuoteID), Integer?)}, False)
      End Select

    End With
  End Sub

#Region " Double-Click "
  ''' <summary>
  '''   Called when a grid row is clicked.
  ''' </summary>
  ''' <param name="sender">The object which raised the event. Typically not used.</param>
  ''' <param name="row">The current row being clicked.</param>
  ''' <remarks>User-coded</remarks>
  ''' <history>
  ''' 	22/05/2007	Created on template version 2
  ''' </history>
  Friend Sub Grid_RowDoubleClick(ByVal sender As System.Object, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)
    With _cfg.Fields
      ' Double-click follows the edit button's permission. It is allowed when the button is fully
      ' enabled, or when it is enabled on row selection and is neither a data action nor modal.
      If Fields.Grid_Columns.EditQuoteButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enable OrElse
              ((Fields.Grid_Columns.EditQuoteButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.EnableOnRowSelection AndAlso
                  Not Fields.Grid_Columns.EditQuoteButton.IsDataAction AndAlso Not Fields.Grid_Columns.EditQuoteButton.ControlPermissions.IsModal)) Then

        ' Routing through Grid_ButtonClick gives double-click the same QuoteID check and the same
        ' target screen as the edit button.
        Grid_ButtonClick(sender, "GRID_EDITQUOTEBUTTON", row)
      End If
    End With
  End Sub
#End Region

#End Region

#End Region

#Region " Filter Panel "

#Region " Buttons Panel "

  ''' <summary>
  '''   Called when the filter button is clicked.  Only clicked if panel validation succeeds.
  ''' </summary>
  ''' <param name="sender">The object which raised the event. Typically not used.</param>
  ''' <param name="e">Contains any event data. Typically not used.</param>
  ''' <remarks>User-coded</remarks>
  ''' <history>
  ''' 	23/05/2007	Created on template version 2
  ''' </history>
  Public Sub FilterButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
    ' The cache is cleared and the clicked flag set before Refresh, so the refresh sees a
    ' requested filter run and no cached grid data. KeyDown calls this with Nothing for both
    ' arguments.
    With _cfg.Fields
      'Flush the cache for a new filter run on all screens
      Grid_DATA.CacheItem = Nothing

      _cfg.IsFilterButtonClicked = True

      _cfg.Refresh()
    End With
  End Sub

  ''' <summary>
  '''   Called when the clear button is clicked.
  ''' </summary>
  ''' <param name="sender">The object which raised the event. Typically not used.</param>
  ''' <param name="e">Contains any event data. Typically not used.</param>
  ''' <remarks>User-coded</remarks>
  ''' <history>
  ''' 	23/05/2007	Created on template version 2
  ''' </history>
  Public Sub ClearFilterButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
    ' Spawn parameters are replaced before any control is reset. The clicked flag is cleared only
    ' after every filter is reset, just before Refresh.
    With _cfg.Fields
      'Flush the cache for a new filter run on all screens
      Grid_DATA.CacheItem = Nothing

      'Reset all spawn parameters. This overrides all screen specific ones.
      _cfg.SpawnParameters = New SpawnParameters

      'Clear all filter parameters and set to a default value as required...
      .ClientIDFilterComboBox.SelectedValue = Nothing
      .QuoteNoFilterTextBox.Value = Nothing
      .QuoteByUIDFilterComboBox.SelectedValue = Nothing
      ' Status is the only filter reset to -1 rather than Nothing.
      .QuoteStatusIDFilterComboBox.SelectedValue = -1
      .ManufacturerIDFilterComboBox.SelectedValue = Nothing
      ' Manufacturer and model are reset together, so no model stays selected without its
      ' manufacturer.
      .VehicleModelIDFilterComboBox.SelectedValue = Nothing
      .ProductionYearFilterTextBox.Value = Nothing
      .CabTypeIDFilterComboBox.SelectedValue = Nothing
      .BuildTypeIDFilterComboBox.SelectedValue = Nothing
      .EndClientIDFilterComboBox.SelectedValue = Nothing
      .QuoteDateFromFilterDatePicker.Value = Nothing
      .QuoteDateToFilterDatePicker.Value = Nothing
      ' This mirrors FilterButton_Click, which sets the flag to True before its own Refresh. Here
      ' it is False when Refresh runs.
      _cfg.IsFilterButtonClicked = False

      _cfg.Refresh()
    End With
  End Sub

#End Region

#Region " Collapse Expand "

  ''' <summary>
  '''   Called when the CollapseFilterButton (configured aToolbar button at runtime) is clicked.
  ''' </summary>
  ''' <param name="sender">The object which raised the event. Typically not used.</param>
  ''' <param name="e">Contains any event data. Typically not used.</param>
  ''' <remarks>System-initiated</remarks>
  ''' <history>
  ''' 	22/05/2007	Created on template version 2
  ''' </history>
  Public Sub CollapseFilterButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
    'Call the CollapseFilterPanel message in the main form, passing the status of IsContentShowing
    'to ensure the correct panel is collapsed.
    App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)

    'Default or reset focus on the list of controls to that of the Command Panel
    'In Screen design mode, the first control in execution order of the Command Panel has focus
    'In other modes, the first control in execution order of the ContentPanel/Workspace Panel should
    'have focus.
    _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing), TableLayoutPanel).Controls.Item(0), True)
  End Sub

  ''' <summary>
  '''   Called when the ExpandFilterButton (Configured aToolbar button at runtime) is clicked.
  ''' </summary>
  ''' <param name="sender">The object which raised the event. Typically not used.</param>
  ''' <param name="e">Contains any event data. Typically not used.</param>
  ''' <remarks>System-initiated</remarks>
  ''' <history>
  ''' 	22/05/2007	Created on template version 2
  ''' </history>
  Public Sub ExpandFilterButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
    'Call the ExpansionPanel message in the main form, passing the status of IsContentShowing
    'to ensure the correct panel is collapsed.
    App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)

    'Default or reset focus on the list of controls to that of the Filter Panel
    'Select first filter control rather than the first control, as the expand button can also be 
    'considered to be a filter control.
    _cfg.SelectFirstFilter()
  End Sub

#End Region

#Region " Filter Controls "

  ''' <summary>
  ''' Handles the change event for filtering. Filters are called in execution
  '''     order, and must only consider filters with less execution than itself.
  ''' </summary>
  ''' <param name="sender">The object which raised the event. Typically not used.</param>
  ''' <param name="e">Contains any event data. Typically not used.</param>
  ''' <remarks>System-initiated</remarks>
  ''' <history>
  ''' 	22/05/2007	Created on template version 2
  ''' </history>
  Public Sub ClientIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    ' Every filter handler keeps the same order. First the Filter button's permission is refreshed
    ' from Filters_IsValid, then the cached grid data is dropped, then, once initialised, the
    ' content is hidden until Filter is clicked again. Keep all these handlers in step when the
    ' pattern changes.
    Try
      With _cfg.Fields
        ' Filters_IsValid is evaluated over all filters on every change, so the Filter button
        ' state follows the whole filter set and not just this control.
        If _cfg.DataBinder.Filters_IsValid Then
          ' Enable the permissions of the modal controls that are dependent on filter selection
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enable
        Else
          ' If not all Mandatory Filters are supplied then disable the Filter Button
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.ReadOnly
        End If


        'Flush the cache for a new filter run on all screens
        Grid_DATA.CacheItem = Nothing

        'If the filter is changed disable the screen until the Filter Button is clicked
        If _cfg.IsInitialised Then
          ' Guarded by IsInitialised, so a change made before the screen finishes initialising
          ' leaves the clicked flag and the content visibility as they are.
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If
      End With
    Catch ex As Common.Structures.ScreenDataException
      ' A ScreenDataException carries its own error type, parameter text and user message, and
      ' these are passed through unchanged. Any other exception is reported with the fixed code
      ' 19, its message and its stack trace, and no user message.
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      ' Catch all unexpected exceptions, display a descriptive message and cancel
      _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
    Finally
      ' Handle terminating errors for all data retrieval and binding
      If _cfg.IsAbortAndClose Then
        ' The check sits in Finally and reads the flag on _cfg, so the critical error is raised
        ' whenever the screen is flagged to abort. That includes a flag that was already set
        ' before this handler ran. The last two arguments identify this file and handler in the
        ' report.
        My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Quote\Quote.List\BusinessLogic.vb", "ClientIDFilterComboBox_SelectedValueChanged")
      End If
    End Try
  End Sub
  ''' <summary>
  ''' Handles the text box change event for filtering. Filters are called in execution
  '''     order, and must only consider filters with less execution than itself.
  ''' </summary>
  ''' <param name="sender">The object which raised the event. Typically not used.</param>
  ''' <param name="e">Contains any event data. Typically not used.</param>
  ''' <remarks>System-initiated</remarks>
  ''' <history>
  ''' 	22/05/2007	Created on template version 2
  ''' </history>
  Public Sub QuoteNoFilterTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid Then
          ' Enable the permissions of the modal controls that are dependent on filter selection
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enable
        Else
          ' If not all Mandatory Filters are supplied then disable the Filter Button
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.ReadOnly
        End If


        'Flush the cache for a new filter run on all screens
        Grid_DATA.CacheItem = Nothing

        'If the filter is changed disable the screen until the Filter Button is clicked
        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If
      End With
    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      ' Catch all unexpected exceptions, display a descriptive message and cancel
      _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
    Finally
      ' Handle terminating errors for all data retrieval and binding
      If _cfg.IsAbortAndClose Then
        My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Quote\Quote.List\BusinessLogic.vb", "QuoteNoFilterTextBox_TextChanged")
      End If
    End Try
  End Sub
  ''' <summary>
  ''' Handles the change event for filtering. Filters are called in execution
  '''     order, and must only consider filters with less execution than itself.
  ''' </summary>
  ''' <param name="sender">The object which raised the event. Typically not used.</param>
  ''' <param name="e">Contains any event data. Typically not used.</param>
  ''' <remarks>System-initiated</remarks>
  ''' <history>
  ''' 	22/05/2007	Created on template version 2
  ''' </history>
  Public Sub QuoteByUIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid Then
          ' Enable the permissions of the modal controls that are dependent on filter selection
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enable
        Else
          ' If not all Mandatory Filters are supplied then disable the Filter Button
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.ReadOnly
        End If


        'Flush the cache for a new filter run on all screens
        Grid_DATA.CacheItem = Nothing

        'If the filter is changed disable the screen until the Filter Button is clicked
        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If
      End With
    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      ' Catch all unexpected exceptions, display a descriptive message and cancel
      _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
    Finally
      ' Handle terminating errors for all data retrieval and binding
      If _cfg.IsAbortAndClose Then
        My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Quote\Quote.List\BusinessLogic.vb", "QuoteByUIDFilterComboBox_SelectedValueChanged")
      End If
    End Try
  End Sub
  ''' <summary>
  ''' Handles the change event for filtering. Filters are called in execution
  '''     order, and must only consider filters with less execution than itself.
  ''' </summary>
  ''' <param name="sender">The object which raised the event. Typically not used.</param>
  ''' <param name="e">Contains any event data. Typically not used.</param>
  ''' <remarks>System-initiated</remarks>
  ''' <history>
  ''' 	22/05/2007	Created on template version 2
  ''' </history>
  Public Sub QuoteStatusIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid Then
          ' Enable the permissions of the modal controls that are dependent on filter selection
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enable
        Else
          ' If not all Mandatory Filters are supplied then disable the Filter Button
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.ReadOnly
        End If


        'Flush the cache for a new filter run on all screens
        Grid_DATA.CacheItem = Nothing

        'If the filter is changed disable the screen until the Filter Button is clicked
        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If
      End With
    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      ' Catch all unexpected exceptions, display a descriptive message and cancel
      _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
    Finally
      ' Handle terminating errors for all data retrieval and binding
      If _cfg.IsAbortAndClose Then
        My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Quote\Quote.List\BusinessLogic.vb", "QuoteStatusIDFilterComboBox_SelectedValueChanged")
      End If
    End Try
  End Sub
  ''' <summary>
  ''' Handles the change event for filtering. Filters are called in execution
  '''     order, and must only consider filters with less execution than itself.
  ''' </summary>
  ''' <param name="sender">The object which raised the event. Typically not used.</param>
  ''' <param name="e">Contains any event data. Typically not used.</param>
  ''' <remarks>System-initiated</remarks>
  ''' <history>
  ''' 	22/05/2007	Created on template version 2
  ''' </history>
  Public Sub ManufacturerIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid Then
          ' Enable the permissions of the modal controls that are dependent on filter selection
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enable
        Else
          ' If not all Mandatory Filters are supplied then disable the Filter Button
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.ReadOnly
        End If

        'Reset value
        .VehicleModelIDFilterComboBox.SelectedValue = Nothing
        ' The model value has just been reset, so a model from the previous manufacturer never
        ' survives either branch. Model choices are only meaningful under the selected
        ' manufacturer.
        If .ManufacturerIDFilterComboBox.SelectedValue Is Nothing Then
          'Perform behaviour on clear
          .VehicleModelIDFilterComboBox.Clear()
          ' With no manufacturer the model combo gets EnableOnRowSelection rather than Enable.
          ' Enable is granted only after a successful bind in the other branch.
          .VehicleModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.EnableOnRowSelection
        Else
          'Perform behaviour on select
          'Call to the parent controls CacheItem to bind this control
          FILTER_PANEL_DATA.VehicleModelID_CACHEITEM = Common.Helpers.RENNONOR.DataLayer.VehicleModel.Get(False, .ManufacturerIDFilterComboBox.SelectedValue)
          ' A failed model lookup is raised as a ScreenDataException, so the catch below records
          ' its error details and the Finally block aborts the screen. The model combo is then
          ' left with no newly bound list and its dependency permission unchanged.
          If Not FILTER_PANEL_DATA.VehicleModelID_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.VehicleModelID_CACHEITEM, False)

          'Bind the child combo box to the child dataset.  Suppress events to this control to avoid an endless loop.
          WFSV.IsSuppressEvents = True
          ' The suppression window covers only this bind. The flag is switched back on the next
          ' line, so other handlers see it set only while the list is being loaded.
          .VehicleModelIDFilterComboBox.Initialize(FILTER_PANEL_DATA.VehicleModelID_CACHEITEM.Data, Common.DAL.Silos.VehicleModel.Fields.VEHICLEMODELID, Common.DAL.Silos.VehicleModel.Fields.VEHICLEMODELNAME)
          WFSV.IsSuppressEvents = False
          ' Enable is set only after the new list is bound, so the model combo is never opened up
          ' while still holding the previous manufacturer's models.
          .VehicleModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Enable
        End If

        'Flush the cache for a new filter run on all screens
        Grid_DATA.CacheItem = Nothing

        'If the filter is changed disable the screen until the Filter Button is clicked
        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If
      End With
    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      ' Catch all unexpected exceptions, display a descriptive message and cancel
      _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
    Finally
      ' Handle terminating errors for all data retrieval and binding
      If _cfg.IsAbortAndClose Then
        My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Quote\Quote.List\BusinessLogic.vb", "ManufacturerIDFilterComboBox_SelectedValueChanged")
      End If
    End Try
  End Sub
  ''' <summary>
  ''' Handles the change event for filtering. Filters are called in execution
  '''     order, and must only consider filters with less execution than itself.
  ''' </summary>
  ''' <param name="sender">The object which raised the event. Typically not used.</param>
  ''' <param name="e">Contains any event data. Typically not used.</param>
  ''' <remarks>System-initiated</remarks>
  ''' <history>
  ''' 	22/05/2007	Created on template version 2
  ''' </history>
  Public Sub VehicleModelIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid Then
          ' Enable the permissions of the modal controls that are dependent on filter selection
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enable
        Else
          ' If not all Mandatory Filters are supplied then disable the Filter Button
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.ReadOnly
        End If


        'Flush the cache for a new filter run on all screens
        Grid_DATA.CacheItem = Nothing

        'If the filter is changed disable the screen until the Filter Button is clicked
        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If
      End With
    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      ' Catch all unexpected exceptions, display a descriptive message and cancel
      _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
    Finally
      ' Handle terminating errors for all data retrieval and binding
      If _cfg.IsAbortAndClose Then
        My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Quote\Quote.List\BusinessLogic.vb", "VehicleModelIDFilterComboBox_SelectedValueChanged")
      End If
    End Try
  End Sub
  ''' <summary>
  ''' Handles the text box change event for filtering. Filters are called in execution
  '''     order, and must only consider filters with less execution than itself.
  ''' </summary>
  ''' <param name="sender">The object which raised the event. Typically not used.</param>
  ''' <param name="e">Contains any event data. Typically not used.</param>
  ''' <remarks>System-initiated</remarks>
  ''' <history>
  ''' 	22/05/2007	Created on template version 2
  ''' </history>
  Public Sub ProductionYearFilterTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid Then
          ' Enable the permissions of the modal controls that are dependent on filter selection
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enable
        Else
          ' If not all Mandatory Filters are supplied then disable the Filter Button
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.ReadOnly
        End If


        'Flush the cache for a new filter run on all screens
        Grid_DATA.CacheItem = Nothing

        'If the filter is changed disable the screen until the Filter Button is clicked
        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If
      End With
    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      ' Catch all unexpected exceptions, display a descriptive message and cancel
      _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
    Finally
      ' Handle terminating errors for all data retrieval and binding
      If _cfg.IsAbortAndClose Then
        My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Quote\Quote.List\BusinessLogic.vb", "ProductionYearFilterTextBox_TextChanged")
      End If
    End Try
  End Sub
  ''' <summary>
  ''' Handles the change event for filtering. Filters are called in execution
  '''     order, and must only consider filters with less execution than itself.
  ''' </summary>
  ''' <param name="sender">The object which raised the event. Typically not used.</param>
  ''' <param name="e">Contains any event data. Typically not used.</param>
  ''' <remarks>System-initiated</remarks>
  ''' <history>
  ''' 	22/05/2007	Created on template version 2
  ''' </history>
  Public Sub CabTypeIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid Then
          ' Enable the permissions of the modal controls that are dependent on filter selection
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enable
        Else
          ' If not all Mandatory Filters are supplied then disable the Filter Button
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.ReadOnly
        End If


        'Flush the cache for a new filter run on all screens
        Grid_DATA.CacheItem = Nothing

        'If the filter is changed disable the screen until the Filter Button is clicked
        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If
      End With
    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      ' Catch all unexpected exceptions, display a descriptive message and cancel
      _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
    Finally
      ' Handle terminating errors for all data retrieval and binding
      If _cfg.IsAbortAndClose Then
        My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Quote\Quote.List\BusinessLogic.vb", "CabTypeIDFilterComboBox_SelectedValueChanged")
      End If
    End Try
  End Sub
  ''' <summary>
  ''' Handles the change event for filtering. Filters are called in execution
  '''     order, and must only consider filters with less execution than itself.
  ''' </summary>
  ''' <param name="sender">The object which raised the event. Typically not used.</param>
  ''' <param name="e">Contains any event data. Typically not used.</param>
  ''' <remarks>System-initiated</remarks>
  ''' <history>
  ''' 	22/05/2007	Created on template version 2
  ''' </history>
  Public Sub BuildTypeIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid Then
          ' Enable the permissions of the modal controls that are dependent on filter selection
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enable
        Else
          ' If not all Mandatory Filters are supplied then disable the Filter Button
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.ReadOnly
        End If


        'Flush the cache for a new filter run on all screens
        Grid_DATA.CacheItem = Nothing

        'If the filter is changed disable the screen until the Filter Button is clicked
        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If
      End With
    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      ' Catch all unexpected exceptions, display a descriptive message and cancel
      _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
    Finally
      ' Handle terminating errors for all data retrieval and binding
      If _cfg.IsAbortAndClose Then
        My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Quote\Quote.List\BusinessLogic.vb", "BuildTypeIDFilterComboBox_SelectedValueChanged")
      End If
    End Try
  End Sub
  ''' <summary>
  ''' Handles the change event for filtering. Filters are called in execution
  '''     order, and must only consider filters with less execution than itself.
  ''' </summary>
  ''' <param name="sender">The object which raised the event. Typically not used.</param>
  ''' <param name="e">Contains any event data. Typically not used.</param>
  ''' <remarks>System-initiated</remarks>
  ''' <history>
  ''' 	22/05/2007	Created on template version 2
  ''' </history>
  Public Sub EndClientIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid Then
          ' Enable the permissions of the modal controls that are dependent on filter selection
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enable
        Else
          ' If not all Mandatory Filters are supplied then disable the Filter Button
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.ReadOnly
        End If


        'Flush the cache for a new filter run on all screens
        Grid_DATA.CacheItem = Nothing

        'If the filter is changed disable the screen until the Filter Button is clicked
        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If
      End With
    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      ' Catch all unexpected exceptions, display a descriptive message and cancel
      _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
    Finally
      ' Handle terminating errors for all data retrieval and binding
      If _cfg.IsAbortAndClose Then
        My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Quote\Quote.List\BusinessLogic.vb", "EndClientIDFilterComboBox_SelectedValueChanged")
      End If
    End Try
  End Sub
  ''' <summary>
  ''' Handles the change event for filtering. Filters are called in execution
  '''     order, and must only consider filters with less execution than itself.
  ''' </summary>
  ''' <param name="sender">The object which raised the event. Typically not used.</param>
  ''' <param name="e">Contains any event data. Typically not used.</param>
  ''' <remarks>System-initiated</remarks>
  ''' <history>
  ''' 	22/05/2007	Created on template version 2
  ''' </history>
  Public Sub QuoteDateFromFilterDatePicker_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid Then
          ' Enable the permissions of the modal controls that are dependent on filter selection
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enable
        Else
          ' If not all Mandatory Filters are supplied then disable the Filter Button
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.ReadOnly
        End If


        'Flush the cache for a new filter run on all screens
        Grid_DATA.CacheItem = Nothing

        'If the filter is changed disable the screen until the Filter Button is clicked
        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If
      End With
    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      ' Catch all unexpected exceptions, display a descriptive message and cancel
      _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
    Finally
      ' Handle terminating errors for all data retrieval and binding
      If _cfg.IsAbortAndClose Then
        My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Quote\Quote.List\BusinessLogic.vb", "QuoteDateFromFilterDatePicker_ValueChanged")
      End If
    End Try
  End Sub
  ''' <summary>
  ''' Handles the change event for filtering. Filters are called in execution
  '''     order, and must only consider filters with less execution than itself.
  ''' </summary>
  ''' <param name="sender">The object which raised the event. Typically not used.</param>
  ''' <param name="e">Contains any event data. Typically not used.</param>
  ''' <remarks>System-initiated</remarks>
  ''' <history>
  ''' 	22/05/2007	Created on template version 2
  ''' </history>
  Public Sub QuoteDateToFilterDatePicker_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid Then
          ' Enable the permissions of the modal controls that are dependent on filter selection
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enable
        Else
          ' If not all Mandatory Filters are supplied then disable the Filter Button
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.ReadOnly
        End If


        'Flush the cache for a new filter run on all screens
        Grid_DATA.CacheItem = Nothing

        'If the filter is changed disable the screen until the Filter Button is clicked
        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If
      End With
    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      ' Catch all unexpected exceptions, display a descriptive message and cancel
      _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
    Finally
      ' Handle terminating errors for all data retrieval and binding
      If _cfg.IsAbortAndClose Then
        My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Quote\Quote.List\BusinessLogic.vb", "QuoteDateToFilterDatePicker_ValueChanged")
      End If
    End Try
  End Sub
#End Region

#End Region

#Region " Numeric Text Box Range Check "
  ''' <summary>
  ''' Handles the QuoteNoFilterTextBox leave event, to validate the entered
  ''' value lies within the specified value range.
  ''' </summary>
  ''' <param name="sender">The object which raised the event. Typically not used.</param>
  ''' <param name="e">Contains any event data. Typically not used.</param>
  ''' <remarks>System-initiated</remarks>
  ''' <history>
  ''' 	16/05/2007	Created
  ''' </history>
  Public Sub QuoteNoFilterTextBox_Leave(ByVal sender As Object, ByVal e As System.EventArgs)
    ' A blank box is allowed. Only a value outside MinValue..MaxValue is rejected, with a message
    ' shown and the box emptied. Once the lower check empties the box, the upper check is skipped
    ' for that same entry. Example: with MinValue 1 and MaxValue 9999, entering 0 shows the
    ' minimum message and leaves the box empty, and 10000 shows the maximum message.
    With _cfg.Fields
      If .QuoteNoFilterTextBox.Value IsNot Nothing AndAlso .QuoteNoFilterTextBox.Value < .QuoteNoFilterTextBox.MinValue Then
        Helpers.MessageBoxHelper.ShowOK(String.Format("* Quote No is less than the minimum value ({0})", .QuoteNoFilterTextBox.MinValue), False)
        .QuoteNoFilterTextBox.Value = Nothing
      End If
      If .QuoteNoFilterTextBox.Value IsNot Nothing AndAlso .QuoteNoFilterTextBox.Value > .QuoteNoFilterTextBox.MaxValue Then
        Helpers.MessageBoxHelper.ShowOK(String.Format("* Quote No is greater than the maximum value ({0})", .QuoteNoFilterTextBox.MaxValue), False)
        .QuoteNoFilterTextBox.Value = Nothing
      End If
    End With
  End Sub
  ''' <summary>
  ''' Handles the ProductionYearFilterTextBox leave event, to validate the entered
  ''' value lies within the specified value range.
  ''' </summary>
  ''' <param name="sender">The object which raised the event. Typically not used.</param>
  ''' <param name="e">Contains any event data. Typically not used.</param>
  ''' <remarks>System-initiated</remarks>
  ''' <history>
  ''' 	16/05/2007	Created
  ''' </history>
  Public Sub ProductionYearFilterTextBox_Leave(ByVal sender As Object, ByVal e As System.EventArgs)
    ' The allowed range comes from the text box's own MinValue and MaxValue, so changing the
    ' accepted years means changing those properties, not this code. A blank year is accepted.
    With _cfg.Fields
      If .ProductionYearFilterTextBox.Value IsNot Nothing AndAlso .ProductionYearFilterTextBox.Value < .ProductionYearFilterTextBox.MinValue Then
        Helpers.MessageBoxHelper.ShowOK(String.Format("* Production Year is less than the minimum value ({0})", .ProductionYearFilterTextBox.MinValue), False)
        .ProductionYearFilterTextBox.Value = Nothing
      End If
      If .ProductionYearFilterTextBox.Value IsNot Nothing AndAlso .ProductionYearFilterTextBox.Value > .ProductionYearFilterTextBox.MaxValue Then
        Helpers.MessageBoxHelper.ShowOK(String.Format("* Production Year is greater than the maximum value ({0})", .ProductionYearFilterTextBox.MaxValue), False)
        .ProductionYearFilterTextBox.Value = Nothing
      End If
    End With
  End Sub
#End Region

#Region " Date Time Range Check "
  ''' <summary>
  ''' Handles the QuoteDateFromFilterDatePicker leave event, to validate the entered
  ''' value lies within the specified value range.
  ''' </summary>
  ''' <param name="sender">The object which raised the event. Typically not used.</param>
  ''' <param name="e">Contains any event data. Typically not used.</param>
  ''' <remarks>System-initiated</remarks>
  ''' <history>
  ''' 	16/05/2007	Created
  ''' </history>
  Public Sub QuoteDateFromFilterDatePicker_Leave(ByVal sender As Object, ByVal e As System.EventArgs)
    ' A blank date is accepted. The message shows the limit as day/month/year, e.g. 1 March 2020
    ' appears as 01/03/2020. Only this picker's own limits are checked here.
    With _cfg.Fields
      If .QuoteDateFromFilterDatePicker.Value IsNot Nothing AndAlso .QuoteDateFromFilterDatePicker.Value < .QuoteDateFromFilterDatePicker.MinValue Then
        Helpers.MessageBoxHelper.ShowOK(String.Format("* Quote Date From is before the minimum date ({0:dd/MM/yyyy})", .QuoteDateFromFilterDatePicker.MinValue), False)
        .QuoteDateFromFilterDatePicker.Value = Nothing
      End If

      If .QuoteDateFromFilterDatePicker.Value IsNot Nothing AndAlso .QuoteDateFromFilterDatePicker.Value > .QuoteDateFromFilterDatePicker.MaxValue Then
        Helpers.MessageBoxHelper.ShowOK(String.Format("* Quote Date From is after the maximum date ({0:dd/MM/yyyy})", .QuoteDateFromFilterDatePicker.MaxValue), False)
        .QuoteDateFromFilterDatePicker.Value = Nothing
      End If
    End With
  End Sub
  ''' <summary>
  ''' Handles the QuoteDateToFilterDatePicker leave event, to validate the entered
  ''' value lies within the specified value range.
  ''' </summary>
  ''' <param name="sender">The object which raised the event. Typically not used.</param>
  ''' <param name="e">Contains any event data. Typically not used.</param>
  ''' <remarks>System-initiated</remarks>
  ''' <history>
  ''' 	16/05/2007	Created
  ''' </history>
  Public Sub QuoteDateToFilterDatePicker_Leave(ByVal sender As Object, ByVal e As System.EventArgs)
    ' Same rule as the From picker, against this picker's own MinValue and MaxValue. A blank date
    ' is accepted.
    With _cfg.Fields
      If .QuoteDateToFilterDatePicker.Value IsNot Nothing AndAlso .QuoteDateToFilterDatePicker.Value < .QuoteDateToFilterDatePicker.MinValue Then
        Helpers.MessageBoxHelper.ShowOK(String.Format("* Quote Date To is before the minimum date ({0:dd/MM/yyyy})", .QuoteDateToFilterDatePicker.MinValue), False)
        .QuoteDateToFilterDatePicker.Value = Nothing
      End If

      If .QuoteDateToFilterDatePicker.Value IsNot Nothing AndAlso .QuoteDateToFilterDatePicker.Value > .QuoteDateToFilterDatePicker.MaxValue Then
        Helpers.MessageBoxHelper.ShowOK(String.Format("* Quote Date To is after the maximum date ({0:dd/MM/yyyy})", .QuoteDateToFilterDatePicker.MaxValue), False)
        .QuoteDateToFilterDatePicker.Value = Nothing
      End If
    End With
  End Sub
#End Region

#End Region

#End Region

End Class
End Namespace
