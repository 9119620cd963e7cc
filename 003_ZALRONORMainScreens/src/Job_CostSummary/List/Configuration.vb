' Sets up and drives the job cost summary list screen. Initialise creates the fields, data binder,
' business logic, controller and view, each given this configuration, then selects the default tab
' and initialises the view. ShowScreen clears the cached filter selections and the grid, then
' calls Refresh, and only after that marks the screen as initialised. Refresh decides whether the
' main filters must be rebound, whether content is shown, and which tab's content to load.
' Failures in Initialise and Refresh go to SetAbortAndClose, and the Finally block reports a
' critical error to the main form when abort is set.
Imports ZALRONOR.Common
Imports RalnoRo.WinForms.Constants
Imports ZALRONOR.Main.UIView

Imports ZALRONOR.Common.Enumerations
Imports System.ComponentModel
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Layout.Containers
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Settings
Imports ZALRONOR.Common.Structures
Imports ZALRONOR.Main.Screens.Job_CostSummary
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels

Namespace Job_CostSummary.List

	Public Class Configuration
		Inherits RalnoRo.WinForms.Base.Configuration

#Region " Properties "

		Dim _view As View
		Dim _dataBinder As DataBinder
		Dim _businessLogic As BusinessLogic
		Dim _controller As Controller

		''' <summary>
		''' Stays False until ShowScreen's Refresh has finished, and while it is False every Refresh
		''' rebinds the main filters.
		''' </summary>
		Public Property IsInitialised As Boolean = False

		''' <summary>
		''' Defaults to True, so once the filters are valid, content shows on the first Refresh
		''' unless something sets this to False.
		''' </summary>
		Public Property IsFilterButtonClicked() As Boolean = True

		Public Property SpawnParameters As SpawnParameters

#End Region

#Region " Get Screen Content "

		''' <summary>
		''' Typed as Object, so the SelectNextControl call made through it is late-bound.
		''' </summary>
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

		''' <summary>
		''' Hides the base Fields and casts the base _fields to this screen's Fields type, so it is
		''' Nothing until Initialise has run.
		''' </summary>
		Friend Shadows ReadOnly Property Fields As Fields
			Get
				Return CType(_fields, Fields)
			End Get
		End Property
#End Region

#Region " IConfiguration Implementations "

		Public Overrides Sub Initialise(ByVal spawnParams As ISpawnParameters)

			' This cast sits outside the Try, so a spawn parameter of another type is not routed
			' to SetAbortAndClose.
			Me.SpawnParameters = CType(spawnParams, SpawnParameters)
			IsInitialised = False
			' First make sure we are required to proceed
			ClearAbortAndClose()
			' Set screen display name
			ScreenTitle = "Job Costs Summary"

			Try

				' Initialise the Screen
				If _fields Is Nothing Then _fields = New Fields(Me)
				' Each part is built only when it is still Nothing, so a repeat Initialise reuses
				' the existing instances, and the view is created last, after the others exist.
				If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
				If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
				If _controller Is Nothing Then _controller = New Controller(Me)
				If _view Is Nothing Then _view = New View(Me)

				' always start off at the first tab
				Fields.Tabs.SelectDefaultTab(True)

				' Set the initial values 
				_view.Initialise()

			Catch ex As ScreenDataException

				SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

			Catch ex As Exception

				SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)

			Finally
				' Runs on success too, but only calls ScreenCriticalError when one of the handlers
				' above set the abort flag.
				If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
			End Try

		End Sub

		Public Overrides Sub ApplyInitialPermissions()
			With Fields
				.GridTab.ControlPermissions.ApplyPermissionType()
				.ReportTab.ControlPermissions.ApplyPermissionType()

				.ClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
				.JobStatusIDFilterComboBox.ControlPermissions.ApplyPermissionType()
				.JobStartDateFromFilterDatePicker.ControlPermissions.ApplyPermissionType()
				.JobStartDateToFilterDatePicker.ControlPermissions.ApplyPermissionType()
				.JobCompletionDateFromFilterDatePicker.ControlPermissions.ApplyPermissionType()
				.JobCompletionDateToFilterDatePicker.ControlPermissions.ApplyPermissionType()
			End With
		End Sub

		Public Overrides Sub ShowScreen()

			' clear all content areas
			Fields.Tabs.SuspendDrawing()
			' Events are suppressed while the cached items and grid are reset, and turned back on
			' before Refresh so that its rebinding runs with events enabled.
			WFSV.IsSuppressEvents = True
			' reset all the filters
			FILTER_PANEL_DATA.ClientID_CACHEITEM = Nothing
			FILTER_PANEL_DATA.JobStatusID_CACHEITEM = Nothing
			Grid_DATA.CacheItem = Nothing
			Fields.Grid.Clear()

			WFSV.IsSuppressEvents = False
			' reload the screen
			Refresh()
			' set the final initialisation flag
			IsInitialised = True
		End Sub

		Public Overrides Sub Refresh()

			Try
				Fields.Tabs.SuspendDrawing()

				' if we are initialised then only force a filter refresh if something has actually changed
				If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Fields) Then _dataBinder.RefreshMainFilters()

				' should we be showing content?
				If Not _dataBinder.Filters_IsValid Then
					' Invalid filters always hide the content and send the tabs back to the
					' default tab.
					IsContentShowing = False
					Fields.Tabs.SelectDefaultTab(False)
				Else
					IsContentShowing = IsFilterButtonClicked
				End If
				' set the main panel visibility
				SetContentPanelVisibility(IsContentShowing)

				' Only the grid and report tabs load content here, and any other selected tab gets
				' no refresh.
				Select Case Fields.Tabs.SelectedTab
					Case Constants.TAB_GRID
						If IsContentShowing Then _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)

					Case Constants.TAB_REPORT
						If IsContentShowing Then
							_dataBinder.ReportTab_BindReport()
							_view.DisplayReportReportPanel()
						End If
				End Select

				' set the filter panel up ... ready for use
				ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL, Nothing).ResetScrollbars()

				SelectInitialControl()

				If ZALRONOR.Common.Helpers.RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

				' The filter panel collapses only when content is showing and the auto-collapse
				' setting is on, and otherwise it is expanded.
				If IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
					App.MainForm.CollapseFilterPanel(IsContentShowing)
				Else
					App.MainForm.ExpandFilterPanel(IsContentShowing)
				End If
				Fields.Tabs.ResumeDrawing()
			Catch ex As ScreenDataException
				SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
			Finally
				If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
			End Try
		End Sub

		Public Overrides Function GetScreenView() As LayoutPanel
			Return _view.CreateScreen
		End Function
		Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)
			_businessLogic.KeyDown(key)
		End Sub
		'Select next control.
		Public Overrides Sub SelectNext()
			If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectNext()
		End Sub

		'Select previous control.
		Public Overrides Sub SelectPrevious()
			If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectPrevious()
		End Sub
		'Select initial screen control.
		Public Overrides Sub SelectInitialControl()
			' Focus goes to an explicitly set initial control first, and to the first filter
			' otherwise.
			If Me.InitialControl IsNot Nothing Then
				Me.InitialControl.Focus()
				Me.InitialControl.Select()
			Else
				Me.SelectFirstFilter()
			End If
		End Sub

#End Region

#Region " Helper Functions "
		Friend Sub SelectNextControl(ByVal currentControl As Control, Optional ByVal isForward As Boolean = True)
			Screen.SelectNextControl(currentControl, isForward, True, True, True)
		End Sub

		Friend Sub SelectFirstFilter()
			' Moves forward from the collapse button within the expanded filter panel, wrapping if
			' needed, so focus lands on the first tab stop after that button.
			CType(ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing), Control).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
		End Sub

		Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)
			With Fields
				Dim contentPanel = App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
				' With no content panel in the dock this returns early and leaves the collapse
				' button's permission as it was.
				If contentPanel Is Nothing Then Return
				contentPanel.Visible = isVisible

				' The collapse button is made usable only while content is visible.
				If isVisible Then
					.FilterPanelCollapseButton.ControlPermissions.ModalPermissionType =
							RalnoRo.WinForms.Security.PermissionType.ReadWrite
				Else
					.FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.None
				End If
			End With
		End Sub

#End Region

	End Class

End Namespace
