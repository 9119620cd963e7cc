' Sets up and drives the actions list screen. Configuration creates the Fields, DataBinder,
' BusinessLogic, Controller and View helpers, each holding the same Configuration, and then
' refreshes the filters and content. The Controller constructor only attaches control events to
' BusinessLogic handlers, so Fields and BusinessLogic must exist before it runs. ShowScreen clears
' the cached filter and grid data and calls Refresh, which reloads the filters when needed,
' decides content visibility and loads the grid tab. Failures in Initialise and Refresh set an
' abort state that the Finally blocks report to the main form.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Settings

Imports ZALRONOR.Common
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Structures

Namespace Action.List
Public Class Configuration
  Inherits RalnoRo.WinForms.Base.Configuration
#Region " Member Variables "
  ''' <summary>
  ''' Each helper is created only while still Nothing, so a repeated Initialise reuses the existing
  ''' instances and keeps their event wiring.
  ''' </summary>
  Private _view As View
  Private _dataBinder As DataBinder
  Private _businessLogic As BusinessLogic
  Private _controller As Controller
#End Region
#Region " Properties "
  ''' <summary>
  ''' False from the start of Initialise until ShowScreen finishes; Refresh and
  ''' DataBinder.RefreshMainFilters use it to tell the first load from later refreshes.
  ''' </summary>
  Public Property IsInitialised As Boolean = False

  ''' <summary>
  ''' Starts True so the first Refresh with a valid action filter shows content; Refresh copies it
  ''' into IsContentShowing only when the filters are valid.
  ''' </summary>
  Public Property IsFilterButtonClicked As Boolean = True

  Public Property SpawnParameters() As SpawnParameters

  ''' <summary>
  ''' Looks up the content panel on every access; SelectNextControl moves focus within it.
  ''' </summary>
  Friend ReadOnly Property Screen As Object
    Get
      Return _
        ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing)
    End Get
  End Property

  Friend ReadOnly Property BusinessLogic() As BusinessLogic
    Get
      Return _businessLogic
    End Get
  End Property

  Friend ReadOnly Property DataBinder() As DataBinder
    Get
      Return _dataBinder
    End Get
  End Property

  ''' <summary>
  ''' Typed view of the base _fields, which Initialise fills with a Fields instance before anything
  ''' reads it.
  ''' </summary>
  Friend ReadOnly Property Fields As Fields
    Get
      Return DirectCast(_fields, Fields)
    End Get
  End Property
#End Region
#Region " Methods "
  Public Overrides Sub Initialise(ByVal parameters As ISpawnParameters)
    ' The cast happens before the Try, so wrong parameter types raise an exception to the caller
    ' instead of setting the abort state.
    Me.SpawnParameters = DirectCast(parameters, SpawnParameters)

    ' Resetting this makes the following ShowScreen and Refresh behave as a first load, clearing
    ' the filters and reloading them.
    IsInitialised = False

    ' Clear any critical error status so the error message is only shown once
    ClearAbortAndClose()
    ScreenTitle = "Actions"

    Try
      'Controls
      If _fields Is Nothing Then _fields = New Fields(Me)
      ' Created after Fields because the helpers read it; Controller must follow BusinessLogic
      ' because its constructor attaches BusinessLogic handlers to Fields controls.
      If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
      If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
      If _controller Is Nothing Then _controller = New Controller(Me)
      If _view Is Nothing Then _view = New View(Me)

      'Tabs
      Fields.Tabs.SelectDefaultTab(True)

      'Bind the view
      _view.Initialise()
    Catch DataEx As ScreenDataException
      ' A ScreenDataException keeps its own error type and user message; any other exception is
      ' recorded as an unhandled screen error with its stack trace.
      SetAbortAndClose(DataEx.ErrorType, DataEx.Message, DataEx.ParameterText, DataEx.UserErrorMessage)
    Catch ex As Exception
      SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
    Finally
      'Terminate if necessary
      ' ReSharper disable once AssignNullToNotNullAttribute
      If IsAbortAndClose Then _
        My.Forms.MainForm.ScreenCriticalError(Me, Nothing,
                                              "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Action\Action.List\Configuration.vb",
                                              "Initialise")
    End Try
  End Sub

  Public Overrides Sub ApplyInitialPermissions()
    With Fields
      .AddContactLog_ClientButton.ControlPermissions.ApplyPermissionType()
      .AddContactLog_SupplierButton.ControlPermissions.ApplyPermissionType()

      'Grids.
      .GridTab.ControlPermissions.ApplyPermissionType()

      'Filter panel.
      .ActionFilterIDFilterComboBox.ControlPermissions.ApplyPermissionType()
      .ActionByUIDFilterComboBox.ControlPermissions.ApplyPermissionType()
      .ClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
      .SupplierIDFilterComboBox.ControlPermissions.ApplyPermissionType()
      .SubjectFilterTextBox.ControlPermissions.ApplyPermissionType()
    End With
  End Sub

  ''' <summary>
  ''' Events are suppressed while the caches are cleared and the grid is emptied, so no filter or
  ''' grid handler reacts to these resets before Refresh reloads everything.
  ''' </summary>
  Public Overrides Sub ShowScreen()
    Fields.Tabs.SuspendDrawing()

    ' Load the filters
    WFSV.IsSuppressEvents = True
    FILTER_PANEL_DATA.ActionFilterID_CACHEITEM = Nothing
    FILTER_PANEL_DATA.ActionByUID_CACHEITEM = Nothing
    FILTER_PANEL_DATA.ClientID_CACHEITEM = Nothing
    FILTER_PANEL_DATA.SupplierID_CACHEITEM = Nothing
    Grid_DATA.CacheItem = Nothing
    Fields.Grid.Clear()
    WFSV.IsSuppressEvents = False
    Refresh()

    ' The screen has been initialised
    IsInitialised = True
  End Sub

  Public Overrides Sub Refresh()
    Try
      ' ResumeDrawing runs only at the end of a successful pass; an exception skips it.
      Fields.Tabs.SuspendDrawing()

      ' Check to see if the filters need refreshing -  ignore if dirty data
      If Not (IsInitialised AndAlso Not _dataBinder.IsDirty) OrElse Not FILTER_PANEL_DATA.IsValid(Fields) Then
        _dataBinder.RefreshMainFilters()
      End If

      ' Without a selected action filter the content stays hidden and the default tab is selected
      ' again, whatever IsFilterButtonClicked holds.
      If Not _dataBinder.Filters_IsValid() Then
        IsContentShowing = False
        Fields.Tabs.SelectDefaultTab(False)
      Else
        ' Load the content based on the value of the filter button click
        IsContentShowing = IsFilterButtonClicked
      End If

      ' Contents panel visibility
      SetContentPanelVisibility(IsContentShowing)

      ' Only the Grid tab loads data, and only while content is showing.
      Select Case Fields.Tabs.SelectedTab
        Case "Grid"
          If IsContentShowing Then _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
      End Select

      'Updates the panel scroll bars.
      ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL, Nothing).ResetScrollbars()

      ' Runs after the grid refresh, so any state it sets reflects the freshly loaded grid.
      _businessLogic.RefreshState()

      ' Set the focus
      SelectInitialControl()

      ' Refresh the menu counts if necessary
      If RENNONOR.IsRefreshMenuCount Then My.Forms.MainForm.RefreshMenuItems()

      ' Expand / collapse filter panel
      If IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
        RalnoRo.WinForms.Base.App.MainForm.CollapseFilterPanel(IsContentShowing)
      Else
        RalnoRo.WinForms.Base.App.MainForm.ExpandFilterPanel(IsContentShowing)
      End If

      Fields.Tabs.ResumeDrawing()
    Catch DataEx As ScreenDataException
      SetAbortAndClose(DataEx.ErrorType, DataEx.Message, DataEx.ParameterText, DataEx.UserErrorMessage)
    Catch ex As Exception
      SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
    Finally
      'Terminate if necessary
      ' ReSharper disable once AssignNullToNotNullAttribute
      If IsAbortAndClose Then _
        My.Forms.MainForm.ScreenCriticalError(Me, Nothing,
                                              "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Action\Action.List\Configuration.vb",
                                              "Refresh")
    End Try
  End Sub

  Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
    Return _view.CreateScreen()
  End Function

  Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)
    _businessLogic.KeyDown(key)
  End Sub

  Public Overrides Sub SelectNext()
    ' Guarded because navigation can be requested before Initialise has created Fields and its
    ' tabs.
    If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectNext()
  End Sub

  Public Overrides Sub SelectPrevious()
    If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectPrevious()
  End Sub

  Public Overrides Sub SelectInitialControl()
    ' Falls back to the first filter control when no initial control has been set.
    If InitialControl IsNot Nothing Then
      InitialControl.Focus()
      InitialControl.[Select]()
    Else
      SelectFirstFilter()
    End If
  End Sub

  Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
    With Screen
      ' Moves among tab stops inside the content panel, including nested controls, and wraps from
      ' the last control to the first.
      .SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End With
  End Sub

  Friend Sub SelectFirstFilter()
    ' Starts from the collapse button and moves forward, so the first tab stop after that button
    ' in the expanded filter panel gets focus.
    With ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing)
      .SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
    End With
  End Sub

  Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)
    With Fields
      Dim layoutPanel As LayoutPanel = RalnoRo.WinForms.Base.App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
      ' Nothing changes when the content panel is not in the dock, including the collapse button's
      ' permission.
      If layoutPanel Is Nothing Then Return
      layoutPanel.Visible = isVisible

      ' The collapse button is shown only while content is visible, so the filter panel cannot be
      ' collapsed over an empty screen.
      If (isVisible) Then
        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite
      Else
        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
      End If
    End With
  End Sub

  Public Sub New()
  End Sub
#End Region
End Class

''' <summary>
''' Immutable pair of flags recording whether the client and supplier filters are absent, set only
''' through the constructor.
''' </summary>
Public Structure State
#Region " Properties "
  Public ReadOnly Property HasNoClientIDFilter As Boolean

  Public ReadOnly Property HasNoSupplierIDFilter As Boolean
#End Region
#Region " Constructors "
  Public Sub New(ByVal HasNoClientIDFilter As Boolean, ByVal HasNoSupplierIDFilter As Boolean)
    Me.HasNoClientIDFilter = HasNoClientIDFilter
    Me.HasNoSupplierIDFilter = HasNoSupplierIDFilter
  End Sub
#End Region
End Structure

''' <summary>
''' Connects the screen's controls to BusinessLogic handlers; it keeps no state of its own.
''' </summary>
Public Class Controller
#Region " Constructor "
  Public Sub New(ByVal config As Configuration)
    With config
#Region " Controller - Header Panel "
      AddHandler .Fields.AddContactLog_ClientButton.Click, AddressOf .BusinessLogic.ADDCONTACTLOG_CLIENTBUTTON_Click
      AddHandler .Fields.AddContactLog_SupplierButton.Click, AddressOf .BusinessLogic.ADDCONTACTLOG_SUPPLIERBUTTON_Click
#End Region
#Region " Controller - Grids "
      AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick

      'DoubleClick on a row.
      AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick
#End Region

      'Controller - Filter Panel
      AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
      AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click

      'Used to collapse or expand the filter panel.
      AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
      AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

      'ComboBox event Handlers.
      AddHandler .Fields.ActionFilterIDFilterComboBox.SelectedValueChanged, _
        AddressOf .BusinessLogic.ActionFilterIDFilterComboBox_SelectedValueChanged
      ' Enter in any of the filter combo boxes or the subject text box runs the same handler as
      ' the Filter button.
      AddHandler .Fields.ActionFilterIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

      AddHandler .Fields.ActionByUIDFilterComboBox.SelectedValueChanged, _
        AddressOf .BusinessLogic.ActionByUIDFilterComboBox_SelectedValueChanged
      AddHandler .Fields.ActionByUIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

      AddHandler .Fields.ClientIDFilterComboBox.SelectedValueChanged, _
        AddressOf .BusinessLogic.ClientIDFilterComboBox_SelectedValueChanged
      AddHandler .Fields.ClientIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

      AddHandler .Fields.SupplierIDFilterComboBox.SelectedValueChanged, _
        AddressOf .BusinessLogic.SupplierIDFilterComboBox_SelectedValueChanged
      AddHandler .Fields.SupplierIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

      'TextBoxes event Handlers.
      AddHandler .Fields.SubjectFilterTextBox.TextChanged, AddressOf .BusinessLogic.SubjectFilterTextBox_TextChanged
      AddHandler .Fields.SubjectFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
    End With
  End Sub
#End Region
End Class
End Namespace
