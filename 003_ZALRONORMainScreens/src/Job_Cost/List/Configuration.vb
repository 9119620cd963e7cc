' Holds the job cost list screen's state and builds its parts. Initialise creates Fields,
' DataBinder, BusinessLogic, Controller and View once each, reusing them on later calls.
' ShowScreen clears the filter and grid caches, runs Refresh, and only afterwards sets
' IsInitialised, so the first Refresh always reloads the filters and the grid. Refresh decides
' whether content shows from filter validity and IsFilterButtonClicked, loads only the selected
' tab, and sets the filter panel's collapsed or expanded state. Errors in Initialise or Refresh
' set abort-and-close and report a critical error.
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Settings
Imports ZALRONOR.Common.Helpers

Namespace Job_Cost.List

	Public Class Configuration
		Inherits RalnoRo.WinForms.Base.Configuration

		Private _view As View
		Private _dataBinder As DataBinder
		Private _businessLogic As BusinessLogic
		Private _controller As Controller

		Public Property IsInitialised As Boolean

		Public Property IsFilterButtonClicked As Boolean

		Public Sub New()
			IsInitialised = False
			' Starts true, and Initialise does not reset it, so the first valid filter set shows
			' content without a filter click.
			IsFilterButtonClicked = True
		End Sub

		Public Property SpawnParameters As SpawnParameters

		''' <summary>
		''' Returns the content panel as Object, so SelectNextControl below is called on it
		''' late-bound.
		''' </summary>
		Friend ReadOnly Property Screen() As Object
			Get
				Return Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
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

		Friend Shadows ReadOnly Property Fields() As Fields
			Get
				' _fields comes from the base class and is filled with a Fields instance in
				' Initialise.
				Return CType(_fields, Fields)
			End Get
		End Property

		Public Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
			Me.SpawnParameters = CType(spawnParameters, SpawnParameters)
			IsInitialised = False
			' Clears any earlier abort state so that a previous failure does not end this run.
			ClearAbortAndClose()
			ScreenTitle = "Job Costs"

			Try
				' Controller's constructor attaches handlers through Fields and BusinessLogic, so
				' both must exist before it is created.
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
				If IsAbortAndClose Then MainForm.ScreenCriticalError(Me, , , "Initialise")
			End Try
		End Sub

		Public Overrides Sub ApplyInitialPermissions()
			With Fields
				.GridTab.ControlPermissions.ApplyPermissiontype()
				.ReportTab.ControlPermissions.ApplyPermissiontype()

				.ClientIDFilterComboBox.ControlPermissions.ApplyPermissiontype()
				.JobIDFilterComboBox.ControlPermissions.ApplyPermissiontype()
				.CostTypeIDFilterComboBox.ControlPermissions.ApplyPermissiontype()
			End With
		End Sub

		Public Overrides Sub ShowScreen()
			Fields.Tabs.SuspendDrawing()

			' Events are suppressed while the filter caches, the grid cache and the grid are
			' cleared.
			WFSV.IsSuppressEvents = True
			FILTER_PANEL_DATA.ClientID_CACHEITEM = Nothing
			FILTER_PANEL_DATA.JobID_CACHEITEM = Nothing
			FILTER_PANEL_DATA.CostTypeID_CACHEITEM = Nothing
			Grid_DATA.CacheItem = Nothing
			Fields.Grid.Clear()
			WFSV.IsSuppressEvents = False
			Refresh()
			' This is set after Refresh, so that first Refresh reloads the filters and the grid,
			' and combo handlers that run during it leave the content state alone.
			IsInitialised = True
		End Sub

		Public Overrides Sub Refresh()
			Try
				Fields.Tabs.SuspendDrawing()

				' Filters reload when the screen is not initialised, the DataBinder is dirty, or
				' FILTER_PANEL_DATA is not valid for Fields. For example, the first Refresh after
				' ShowScreen has IsInitialised false, so it always reloads.
				If Not (IsInitialised AndAlso Not _dataBinder.IsDirty) OrElse Not FILTER_PANEL_DATA.IsValid(Fields) Then _dataBinder.RefreshMainFilters()

				' Invalid filters force the content hidden and the default tab. Valid filters show
				' content only when IsFilterButtonClicked is set.
				If Not _dataBinder.Filters_IsValid() Then
					IsContentShowing = False
					Fields.Tabs.SelectDefaultTab(False)
				Else
					IsContentShowing = IsFilterButtonClicked
				End If

				SetContentPanelVisibility(IsContentShowing)

				' Only the selected tab's data is loaded, and only while content is showing.
				Select Case Fields.Tabs.SelectedTab
					Case "Grid"
						If IsContentShowing Then _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
					Case "Report"
						If IsContentShowing Then
							_dataBinder.ReportTab_BindReport()
							_view.DisplayReportReportPanel()
						End If

				End Select

				ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL).ResetScrollbars()

				SelectInitialControl()

				If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()
				' Auto-collapse applies only while content is showing; otherwise the filter panel
				' is expanded.
				If IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
					RalnoRo.WinForms.Base.App.MainForm.CollapseFilterPanel(IsContentShowing)
				Else
					RalnoRo.WinForms.Base.App.MainForm.ExpandFilterPanel(IsContentShowing)
				End If

				Fields.Tabs.ResumeDrawing()

			Catch ex As ZALRONOR.Common.Structures.ScreenDataException
				SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
			Finally
				If IsAbortAndClose Then MainForm.ScreenCriticalError(Me, , , "Refresh")
			End Try
		End Sub

		Public Overrides Function GetScreenView() As LayoutPanel
			Return _view.CreateScreen()
		End Function

		Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)
			_businessLogic.KeyDown(key)
		End Sub

		Public Overrides Sub SelectNext()
			If Fields Is Nothing OrElse Fields.Tabs Is Nothing Then Exit Sub
			Fields.Tabs.SelectNext()
		End Sub

		Public Overrides Sub SelectPrevious()
			If Fields Is Nothing OrElse Fields.Tabs Is Nothing Then Exit Sub
			Fields.Tabs.SelectPrevious()
		End Sub

		Public Overrides Sub SelectInitialControl()
			' Focus goes to the InitialControl if one is set, and falls back to the first filter
			' control.
			If (InitialControl IsNot Nothing) Then
				InitialControl.Focus()
				InitialControl.Select()
			Else
				SelectFirstFilter()
			End If
		End Sub

		Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
			' The search stays inside the content panel, stops only on tab-stop controls, looks
			' into nested containers and wraps around at the end.
			Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
		End Sub

		Friend Sub SelectFirstFilter()
			' The search starts after the collapse button inside the expanded filter panel, so the
			' first filter control after it receives focus.
			Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
		End Sub

		Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)
			With Fields
				Dim contentPanel As LayoutPanel
				contentPanel = RalnoRo.WinForms.Base.App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
				' With no content panel in the dock, nothing changes, and that includes the
				' collapse button's permission.
				If contentPanel Is Nothing Then Exit Sub
				contentPanel.Visible = isVisible
				' The collapse button is enabled only while the content panel is visible.
				If isVisible Then
					.FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
				Else
					.FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
				End If
			End With
		End Sub

	End Class

End Namespace
