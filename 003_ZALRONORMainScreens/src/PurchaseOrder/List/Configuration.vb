' Runs the purchase order list screen: Initialise creates the Fields, DataBinder, BusinessLogic,
' Controller and View objects once, each given this configuration, and the base-screen calls are
' routed to them. ShowScreen clears the cached filter selections and grid cache with events
' suppressed, then calls Refresh. Refresh pushes cached values into the filters when needed and
' decides from filter validity and IsFilterButtonClicked whether content shows. It then fills the
' grid or the report for the selected tab. Errors in Initialise and Refresh set abort-and-close
' state, and the Finally blocks report it to the main form.
Option Explicit On 


Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Settings
Imports ZALRONOR.Common
Imports ZALRONOR.Common.BCEnums
Imports RalnoRo.WinForms.BaseControls


Namespace PurchaseOrder.List


Public Class Configuration
  Inherits RalnoRo.WinForms.Base.Configuration


  ''' <summary>
  ''' Set once in Initialise and kept across later Initialise calls.
  ''' </summary>
  Private _view                         As View
  Private _dataBinder                   As DataBinder
  Private _businessLogic                As BusinessLogic
  Private _controller                   As Controller


    ''' <summary>
    ''' Stays False until ShowScreen's first Refresh has finished, so that first Refresh always
    ''' re-pushes the filters from the cache.
    ''' </summary>
    Public Property IsInitialised As Boolean = False
    ''' <summary>
    ''' Defaults to True, so valid filters show content without a button click.
    ''' </summary>
    Public Property IsFilterButtonClicked As Boolean = True
  Public Property SpawnParameters As SpawnParameters


#Region " Expose Selective Fields to Enclosing Namespace "

  ''' <summary>
  ''' Looks up the content panel on every call, and SelectNextControl moves focus within it.
  ''' </summary>
  Friend ReadOnly Property Screen As Object
    Get
      Return ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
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
      ' Casts the base class's field holder to this screen's Fields type.
      Return CType(_fields, Fields)
    End Get
  End Property

#End Region


#Region " Base Implementations "

  Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
    ' This sits outside the Try, so a parameter object of another ISpawnParameters type throws
    ' here and is not turned into abort state.
    Me.SpawnParameters = CType(spawnParameters, SpawnParameters)
        IsInitialised = False

    ' Clears any earlier abort so that the Finally block reacts only to failures in this call.
    ClearAbortAndClose()
    ScreenTitle = "Purchase Orders" 

    Try

      ' A collaborator is created only when it is missing, so repeated Initialise calls keep the
      ' existing instances and their state.
      If _fields Is Nothing Then _fields = New Fields(Me)
      If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
      If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
      If _controller Is Nothing Then _controller = New Controller(Me)
      If _view Is Nothing Then _view = New View(Me)

      'Set the default Tab
      Fields.Tabs.SelectDefaultTab(True)

      _view.Initialise()

    Catch ex As Structures.ScreenDataException
      ' Screen data errors keep their own error type, parameter text and user message; any other
      ' exception becomes ScreenUnhandledError with its stack trace.
      SetAbortAndClose(CInt(ex.ErrorType), ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
            SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
    Finally
      If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
    End Try

  End Sub


  Public Overrides Sub ApplyInitialPermissions()

    With Fields

      .AddPurchaseOrderButton.ControlPermissions.ApplyPermissionType()
      .GridTab.ControlPermissions.ApplyPermissionType()
      .ReportTab.ControlPermissions.ApplyPermissionType()
      .PurchaseorderNoFilterTextBox.ControlPermissions.ApplyPermissionType()
      .SupplierIDFilterComboBox.ControlPermissions.ApplyPermissionType()
      .PurchaseByUIDFilterComboBox.ControlPermissions.ApplyPermissionType()
      .OrderStatusIDFilterComboBox.ControlPermissions.ApplyPermissionType()
      .OrderFromDateFilterDatePicker.ControlPermissions.ApplyPermissionType()
      .OrderToDateFilterDatePicker.ControlPermissions.ApplyPermissionType()
      .DeliveryFromDateFilterDatePicker.ControlPermissions.ApplyPermissionType()
      .DeliveryToDateFilterDatePicker.ControlPermissions.ApplyPermissionType()
    End With

  End Sub


  Public Overrides Sub ShowScreen()

    Fields.Tabs.SuspendDrawing()

    ' Suppressing events stops the cleared filter caches and grid from firing handlers before
    ' Refresh rebinds them.
    WFSV.IsSuppressEvents = True
        'Clear filters
        FILTER_PANEL_DATA.SupplierID_CACHEITEM = nothing
        FILTER_PANEL_DATA.PurchaseByUID_CACHEITEM = nothing
        FILTER_PANEL_DATA.OrderStatusID_CACHEITEM = nothing
        Grid_DATA.CacheITEM = Nothing 
    Fields.Grid.Clear()
    WFSV.IsSuppressEvents = False

    ' IsInitialised is set only after this Refresh, so that call sees False and always refreshes
    ' the filters.
    Refresh()
        IsInitialised = True
  End Sub


  Public Overrides Sub Refresh()

    Try

      ' Filters are refreshed from the cache when the screen is not initialised, when the binder
      ' is dirty, or when the cached filter data is not valid for the fields. For example, on the
      ' first call Not (False And …) is True.
      Fields.Tabs.SuspendDrawing()

      'Push data from cache to filters
      If Not (IsInitialised And Not _dataBinder.IsDirty) OrElse Not FILTER_PANEL_DATA.IsValid(Fields) Then _dataBinder.RefreshMainFilters()

      ' Invalid filters hide the content and go back to the default tab. Valid filters show
      ' content only if IsFilterButtonClicked.
      If Not _dataBinder.Filters_IsValid() Then
        IsContentShowing = False
        Fields.Tabs.SelectDefaultTab(False)
      Else
        IsContentShowing = IsFilterButtonClicked
      End If

      SetContentPanelVisibility(IsContentShowing)

      ' The grid tab reloads its grids, and the report tab binds and then displays its report.
      ' Both do this only while content is showing, and any other tab loads nothing.
      Select Case Fields.Tabs.SelectedTab

        Case Fields.GridTab.Key
            If IsContentShowing = True Then
                _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
            End If

        Case Fields.ReportTab.Key
          If IsContentShowing Then
            _dataBinder.ReportTab_BindReport()
            _view.DisplayReportReportPanel()
          End If

      End Select

      'Restore scrollbars in FilterPanel
      ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL).ResetScrollbars()

      SelectInitialControl()
      If ZALRONOR.Common.Helpers.RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

      ' The filter panel collapses only when content is showing and auto-collapse is enabled.
      ' Otherwise expand is called with the content flag.
      If IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
        App.MainForm.CollapseFilterPanel(IsContentShowing)
        ' Else MainForm.ExpandFilterPanel() will (if called) not change the state of the FilterPanel
      Else : App.MainForm.ExpandFilterPanel(IsContentShowing)
        ' This must be called after the Tab Control
      End If

      Fields.Tabs.ResumeDrawing()

    Catch ex As Structures.ScreenDataException
      SetAbortAndClose(CInt(ex.ErrorType), ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
            SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
    Finally
      If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
    End Try

  End Sub


  Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
    Return _view.CreateScreen()
  End Function


  Public Overrides Sub KeyDown(key As KeyEventArgs)
    _businessLogic.KeyDown(key)
  End Sub


  Public Overrides Sub SelectNext()
    ' The null checks let tab navigation run before Initialise has created Fields.
    If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectNext()
  End Sub


  Public Overrides Sub SelectPrevious()
    If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectPrevious()
  End Sub


  Public Overrides Sub SelectInitialControl()

    ' With no initial control set, focus goes to the first filter.
    If InitialControl IsNot Nothing Then
        InitialControl.Focus()
        InitialControl.Select()
    Else
            SelectFirstFilter()
        End If

  End Sub

#End Region


  Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
    ' Moves among tab stops only, including nested controls, and wraps past the last one.
    Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
  End Sub

  Friend Sub SelectFirstFilter()
    ' Starting from the collapse button, focus moves to the next tab stop after it in the expanded
    ' filter panel.
    CType(ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL), Control).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
  End Sub

  Friend Sub SetContentPanelVisibility(isVisible As Boolean)
    With fields
            ' If the dock has no content panel, neither visibility nor the collapse button
            ' permission changes.
            Dim layoutPanel As RalnoRo.WinForms.Layout.Panels.LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)

            If layoutPanel IsNot Nothing Then
      CType(layoutPanel, Control).Visible = isVisible

      ' The collapse button is writable while content is visible, and Write_View otherwise.
      If isVisible Then
        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Write
      Else
        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Write_View
      End If
            End If
    End With
  End Sub


End Class
End Namespace
