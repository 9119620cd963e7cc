' Drives the product kit list screen. Initialise builds the Fields, DataBinder, BusinessLogic,
' Controller and View objects, and each receives this instance. ShowScreen then clears the grid
' and calls Refresh, which reloads the filters, decides whether the content panel is shown and
' refreshes whichever tab is selected. IsInitialised stays False until that first Refresh returns,
' so it resets the filters to defaults while later refreshes keep them. Failures in Initialise and
' Refresh become an abort state that is reported to the main form as a critical screen error.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Settings
Imports ZALRONOR.Common.Helpers

Namespace ProductSelection.List
Public Class Configuration : Inherits RalnoRo.WinForms.Base.Configuration
  Private _view As View
  Private _dataBinder As DataBinder
  Private _businessLogic As BusinessLogic
  Private _controller As Controller

  Public Sub New()
    IsInitialised = False
    IsFilterButtonClicked = True
  End Sub
  Public Property IsInitialised As Boolean
  ''' <summary>
  ''' Starts True in the constructor, so content is shown on the first valid Refresh; Refresh copies
  ''' it into IsContentShowing whenever the filters are valid.
  ''' </summary>
  Public Property IsFilterButtonClicked As Boolean
  Public Property SpawnParameters As SpawnParameters
  Friend ReadOnly Property Screen As Object
    Get
      Return ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing)
    End Get
  End Property
  Friend ReadOnly Property BusinessLogic As BusinessLogic
    Get
      Return _businessLogic
    End Get
  End Property
  Friend ReadOnly Property DataBinder As DataBinder
    Get
      Return _dataBinder
    End Get
  End Property
  Friend ReadOnly Property Fields As Fields
    Get
      Return _fields
    End Get
  End Property
  Public Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
    Me.SpawnParameters = spawnParameters
    IsInitialised = False
    ClearAbortAndClose()
    ScreenTitle = "Product Kits"
    Try
      ' Each object is created only when missing, so a repeated Initialise reuses them and the
      ' Controller attaches its handlers once. Order matters: Controller reads Fields and
      ' BusinessLogic, so both must exist before it is built.
      If _fields Is Nothing Then _fields = New Fields(Me)
      If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
      If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
      If _controller Is Nothing Then _controller = New Controller(Me)
      If _view Is Nothing Then _view = New View(Me)
      Fields.Tabs.SelectDefaultTab(True)
      _view.Initialise()
    Catch ex As Common.Structures.ScreenDataException
      SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      SetAbortAndClose(RalnoRo.WinForms.Enums.CriticalErrorTypes.UNHANDLED_EXCEPTION, ex.Message, ex.StackTrace, Nothing)
    Finally
      ' Runs after either catch has set the abort state, handing the screen to the main form's
      ' critical error handling.
      If IsAbortAndClose Then MainForm.ScreenCriticalError(Me, Nothing)
    End Try
  End Sub
  Public Overrides Sub ApplyInitialPermissions()
    With Fields
      .AddProductSelectionButton.ControlPermissions.ApplyPermissionType()
      .GridTab.ControlPermissions.ApplyPermissionType()
      .ReportTab.ControlPermissions.ApplyPermissionType()
      .DBSearchTextFilterTextBox.ControlPermissions.ApplyPermissionType()
      .IsActiveFilterCheckBox.ControlPermissions.ApplyPermissionType()
    End With
  End Sub
  Public Overrides Sub ShowScreen()
    Fields.Tabs.SuspendDrawing()
    WFSV.IsSuppressEvents = True
    Grid_DATA.CacheItem = Nothing
    Fields.Grid.Clear()
    WFSV.IsSuppressEvents = False
    Refresh()
    ' Set only after Refresh, so the first Refresh still sees False and resets the filters through
    ' RefreshMainFilters.
    IsInitialised = True
  End Sub
  Public Overrides Sub Refresh()
    Try
      Fields.Tabs.SuspendDrawing()
      ' Filters are reloaded on the first refresh, when the binder is dirty, or when the filter
      ' panel data is invalid. For example, IsInitialised True with IsDirty False and valid panel
      ' data skips the reload and keeps the user's values.
      If Not (IsInitialised AndAlso Not _dataBinder.IsDirty) OrElse Not FILTER_PANEL_DATA.IsValid(Fields) Then _dataBinder.RefreshMainFilters()
      If Not _dataBinder.Filters_IsValid() Then
        IsContentShowing = False
        Fields.Tabs.SelectDefaultTab(False)
      Else
        IsContentShowing = IsFilterButtonClicked
      End If
      SetContentPanelVisibility(IsContentShowing)
      ' On the Report tab the single-line If makes both the binding and the display depend on
      ' IsContentShowing; other tab names do nothing here.
      Select Case Fields.Tabs.SelectedTab
        Case "Grid" : If IsContentShowing Then _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
        Case "Report" : If IsContentShowing Then _dataBinder.ReportTab_BindReport() : _view.DisplayReportReportPanel()
      End Select
      ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL, Nothing).ResetScrollbars()
      SelectInitialControl()
      If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()
      ' The filter panel collapses only when content is visible and the auto-collapse setting is
      ' on; otherwise it is expanded.
      If IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
        RalnoRo.WinForms.Base.App.MainForm.CollapseFilterPanel(IsContentShowing)
      Else
        RalnoRo.WinForms.Base.App.MainForm.ExpandFilterPanel(IsContentShowing)
      End If
      Fields.Tabs.ResumeDrawing()
    Catch ex As Common.Structures.ScreenDataException
      SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      SetAbortAndClose(RalnoRo.WinForms.Enums.CriticalErrorTypes.UNHANDLED_EXCEPTION, ex.Message, ex.StackTrace, Nothing)
    Finally
      If IsAbortAndClose Then MainForm.ScreenCriticalError(Me, Nothing)
    End Try
  End Sub
  Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
    Return _view.CreateScreen()
  End Function
  Public Overrides Sub KeyDown(key As KeyEventArgs)
    _businessLogic.KeyDown(key)
  End Sub
  Public Overrides Sub SelectNext()
    If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectNext()
  End Sub
  Public Overrides Sub SelectPrevious()
    If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectPrevious()
  End Sub
  Public Overrides Sub SelectInitialControl()
    ' With no initial control set, focus goes to the first tab stop after the collapse button in
    ' the expanded filter panel.
    If InitialControl IsNot Nothing Then
      InitialControl.Focus()
      InitialControl.Select()
    Else
      SelectFirstFilter()
    End If
  End Sub
  Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
    Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
  End Sub
  Friend Sub SelectFirstFilter()
    CType(ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing), Control).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
  End Sub
  Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)
    With Fields
      Dim contentPanel As RalnoRo.WinForms.Layout.Panels.LayoutPanel = RalnoRo.WinForms.Base.App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
      ' If the content panel is not docked, neither its visibility nor the collapse button
      ' permission changes.
      If contentPanel Is Nothing Then Return
      contentPanel.Visible = isVisible
      If isVisible Then
        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
      Else
        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
      End If
    End With
  End Sub
End Class
End Namespace
