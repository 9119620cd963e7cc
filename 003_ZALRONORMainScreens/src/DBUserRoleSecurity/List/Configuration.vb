' Runs the Role Permissions list screen and owns its parts. Initialise creates Fields, DataBinder,
' BusinessLogic, Controller and View, passing each this configuration, and then builds the view.
' Controller must come after Fields and BusinessLogic because its constructor wires their events.
' ShowScreen clears the cached filter and grid data and the grid, then calls Refresh. Refresh
' reloads the filter lists when needed, decides whether the content panel shows, and loads the
' grid only on the Grid tab. Failures in Initialise and Refresh become an abort-and-close state,
' which is reported to the main form in Finally.
Imports ZALRONOR.Main
Imports ZALRONOR.Common.Helpers
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Settings
Namespace DBUserRoleSecurity.List
#Region "Configuration Class"

Public Class Configuration
  Inherits RalnoRo.WinForms.Base.Configuration

#Region "Field Declarations"

  Private _view As View
  Private _dataBinder As DataBinder
  Private _businessLogic As BusinessLogic
  Private _controller As Controller

  ''' <summary>
  ''' Set True only at the end of ShowScreen. While it is False, Refresh always reloads the filters
  ''' and RefreshMainFilters clears the filter selections.
  ''' </summary>
  Public Property IsInitialised As Boolean = False
  ''' <summary>
  ''' Starts True, so the first Refresh shows the content panel without a click on the filter
  ''' button.
  ''' </summary>
  Public Property IsFilterButtonClicked As Boolean = True
  Public Property SpawnParameters As SpawnParameters

#End Region

#Region "Properties"

  ''' <summary>
  ''' Looks up the content panel from the screen window on every call. SelectNextControl moves focus
  ''' within it.
  ''' </summary>
  Friend ReadOnly Property Screen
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
      ' _fields belongs to the base configuration, so it is cast here to this screen's Fields
      ' type.
      Return CType(_fields, Fields)
    End Get
  End Property

#End Region

# Region "Inherited Methods"

  Public Overrides Sub Initialise(spawnParameters As Interfaces.ISpawnParameters)
    
    Me.SpawnParameters = CType(spawnParameters, SpawnParameters)

    ' Both flags are reset so that a repeated Initialise does not carry over an earlier abort or
    ' finished load.
    IsInitialised = False
    ClearAbortAndClose()
    ScreenTitle = "Role Permissions"

    Try
      ' Each part is created only once. On a repeated Initialise the existing instances are kept,
      ' so the Controller does not wire its handlers a second time.
      If _fields Is Nothing Then _fields = New Fields(Me)
      If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
      If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
      If _controller Is Nothing Then _controller = New Controller(Me)
      If _view Is Nothing Then _view = New View(Me)

      Fields.Tabs.SelectDefaultTab(True)
      
      _view.Initialise()
    Catch ex As ZALRONOR.Common.Structures.ScreenDataException
      SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
    Finally
      ' This runs in Finally, so a failure caught by either handler above is reported to the main
      ' form before the method returns.
      If IsAbortAndClose Then Main.MainForm.ScreenCriticalError(Me, Nothing)
    End Try
    
  End Sub

  Public Overrides Sub ApplyInitialPermissions()
    With Fields
      .GridTab.ControlPermissions.ApplyPermissionType()
      .UserRoleIDFilterComboBox.ControlPermissions.ApplyPermissionType()
      .SecurityGroupIDFilterComboBox.ControlPermissions.ApplyPermissionType()
    End With
  End Sub

  Public Overrides Sub ShowScreen()

    Fields.Tabs.SuspendDrawing()
    ' Events are suppressed while the caches and grid are cleared, so change handlers do not react
    ' to the reset.
    WFSV.IsSuppressEvents = True
    FILTER_PANEL_DATA.UserRoleID_CACHEITEM = Nothing
    FILTER_PANEL_DATA.SecurityGroupID_CACHEITEM = Nothing
    Grid_DATA.CacheItem = Nothing

    Fields.Grid.Clear()

    WFSV.IsSuppressEvents = False
    Refresh()
    ' This is set after Refresh, so that first Refresh still counts as uninitialised and reloads
    ' the filters from scratch.
    IsInitialised = True

  End Sub

  Public Overrides Sub Refresh()

    Try
      Fields.Tabs.SuspendDrawing()

      ' Filters reload on the first load, when the binder is marked dirty, or when
      ' FILTER_PANEL_DATA.IsValid rejects the current Fields.
      If (Not Me.IsInitialised) OrElse (Me._dataBinder.IsDirty) OrElse
        (Not FILTER_PANEL_DATA.IsValid(Fields)) Then _dataBinder.RefreshMainFilters()

      ' Filters_IsValid always returns True, so the Else branch is the one taken.
      If Not _dataBinder.Filters_IsValid() Then
        IsContentShowing = False
        Fields.Tabs.SelectDefaultTab(False)
      Else
        ' Content shows only while IsFilterButtonClicked is True.
        IsContentShowing = IsFilterButtonClicked
      End If

      SetContentPanelVisibility(IsContentShowing)
      
      ' Set the data bindings for the active tab  
      Select Case Fields.Tabs.SelectedTab

        ' Only the Grid tab loads data. Any other tab leaves the content as it is.
        Case "Grid"
          If IsContentShowing Then
            _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
          End If

        Case Else

      End Select
            
      ' Reset the filter panel scrollbars
      ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL, Nothing).ResetScrollbars()

      SelectInitialControl()
      
      If RENNONOR.IsRefreshMenuCount Then Main.MainForm.RefreshMenuItems()

      ' The filter panel collapses only when content shows and auto-collapse is on. In every other
      ' case it is expanded.
      If IsContentShowing And WFSV.IsAutoCollapseFilterPanel Then
        Base.App.MainForm.CollapseFilterPanel(IsContentShowing)
      Else
        Base.App.MainForm.ExpandFilterPanel(IsContentShowing)
      End If

      Fields.Tabs.ResumeDrawing()
    Catch ex As ZALRONOR.Common.Structures.ScreenDataException
      SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
    Finally
      If IsAbortAndClose Then Main.MainForm.ScreenCriticalError(Me, Nothing)
    End Try
    
  End Sub

  Public Overrides Function GetScreenView() As Layout.Panels.LayoutPanel
    Return _view.CreateScreen()
  End Function

  Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)
    _businessLogic.KeyDown(key)
  End Sub

  Public Overrides Sub SelectNext()
    If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then
      Fields.Tabs.SelectNext()
    End If
  End Sub

  Public Overrides Sub SelectPrevious()
    If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then
      Fields.Tabs.SelectPrevious()
    End If
  End Sub

  Public Overrides Sub SelectInitialControl()
    ' InitialControl comes from the base configuration. Without it, focus goes to the first
    ' filter.
    If InitialControl IsNot Nothing Then
      InitialControl.Focus()
      InitialControl.Select()
    Else
      SelectFirstFilter()
    End If
  End Sub

#End Region

#Region "Methods"

  Friend Sub SelectNextControl(currentControl As System.Windows.Forms.Control, isForward As Boolean)
    ' Moves focus forward or back through tab stops only, including nested controls, and wraps at
    ' the end.
    Screen.SelectNextControl(currentControl, isForward, True, True, True)
  End Sub

  Friend Sub SelectFirstFilter()
    Dim filterPanel As System.Windows.Forms.Control = ScreenWindow.ScreenPanel.
      FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing)
    ' Starting from the collapse button makes the next tab stop after it, the first filter, take
    ' focus.
    filterPanel.SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
  End Sub

  Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)

    With Fields
      Dim contentPanel As Layout.Panels.LayoutPanel = Base.App.MainForm.ScreenDock.
        GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)

      ' If the content panel is not docked, nothing changes, including the collapse button's
      ' permission.
      If contentPanel Is Nothing Then Exit Sub

      contentPanel.Visible = isVisible

      If isVisible Then
        ' The collapse button is usable only while content is showing.
        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
      Else
        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = Security.PermissionType.ViewEnsureDisabled
      End If
    End With
  End Sub

#End Region

End Class

#End Region
End Namespace
