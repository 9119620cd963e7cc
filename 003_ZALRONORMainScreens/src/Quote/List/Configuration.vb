' Sets up and drives a quote list screen on top of the base screen configuration. Initialise
' creates the fields, data binder, business logic, controller and view, handing each this
' configuration, then selects the default tab and initialises the view. ShowScreen clears cached
' filter and grid bindings while events are suppressed, then calls Refresh and marks the screen
' initialised. Refresh reloads filters when needed, decides whether content shows, and loads only
' the selected tab. Errors in Initialise and Refresh become an abort-and-close state, which the
' main form then reports as a critical screen error.
Imports System.Windows.Forms
Imports ZALRONOR.Common.Structures
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base

Namespace Quote.List

	Partial Public Class Configuration
		Inherits RalnoRo.WinForms.Base.Configuration

		Private _view As View
		Private _dataBinder As DataBinder
		Private _businessLogic As BusinessLogic
		Private _controller As Controller

		''' <summary>
		''' Stays False until ShowScreen finishes. While it is False, Refresh always reloads the
		''' main filters.
		''' </summary>
		Public Property IsInitialised() As Boolean = False
		''' <summary>
		''' Defaults to True, so valid filters show content on the first Refresh, which copies this
		''' value into IsContentShowing.
		''' </summary>
		Public Property IsFilterButtonClicked() As Boolean = True
		Public Property SpawnParameters() As SpawnParameters

		''' <summary>
		''' Declared without a type, so it is Object and the SelectNextControl call made on it is
		''' late-bound.
		''' </summary>
		Friend ReadOnly Property Screen
			Get
				Return (Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL))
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
		''' Hides the base Fields and casts the shared _fields to this screen's Fields type.
		''' DirectCast throws if _fields holds any other type.
		''' </summary>
		Friend Shadows ReadOnly Property Fields() As Fields
			Get
				Return DirectCast(_fields, Fields)
			End Get
		End Property


		Public Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
			Me.SpawnParameters = DirectCast(spawnParameters, SpawnParameters)
			' Reset here so the next Refresh reloads the main filters until ShowScreen sets it
			' again.
			IsInitialised = False

			Me.ClearAbortAndClose()

			'set title bar text
			Me.ScreenTitle = "Quotes"

			Try


				' Each part is created only if missing, so calling Initialise again reuses the
				' same objects and the Controller does not attach its handlers a second time.
				If _fields Is Nothing Then
					_fields = New Fields(Me)
				End If
				If _dataBinder Is Nothing Then
					_dataBinder = New DataBinder(Me)
				End If
				If _businessLogic Is Nothing Then
					_businessLogic = New BusinessLogic(Me)
				End If
				' Must come after Fields and BusinessLogic, because the Controller constructor
				' reads both to wire its event handlers.
				If _controller Is Nothing Then
					_controller = New Controller(Me)
				End If
				If _view Is Nothing Then
					_view = New View(Me)
				End If

				Fields.Tabs.SelectDefaultTab(True)

				_view.Initialise()

			Catch dtex As ZALRONOR.Common.Structures.ScreenDataException
				Me.SetAbortAndClose(dtex.ErrorType, dtex.Message, dtex.ParameterText, dtex.UserErrorMessage)

			Catch ex As Exception
				Me.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)

			Finally
				' Runs on success as well as after either Catch. The main form is told only when
				' an abort was actually set.
				If Me.IsAbortAndClose Then
					My.Forms.MainForm.ScreenCriticalError(Me)
				End If

			End Try
		End Sub


		Public Overrides Sub ApplyInitialPermissions()
			With Fields
				.AddQuoteButton.ControlPermissions.ApplyPermissionType()

				.GridTab.ControlPermissions.ApplyPermissionType()
				.ReportTab.ControlPermissions.ApplyPermissionType()

				.ClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
				.QuoteNoFilterTextBox.ControlPermissions.ApplyPermissionType()
				.QuoteByUIDFilterComboBox.ControlPermissions.ApplyPermissionType()
				.QuoteStatusIDFilterComboBox.ControlPermissions.ApplyPermissionType()
				.ManufacturerIDFilterComboBox.ControlPermissions.ApplyPermissionType()
				.VehicleModelIDFilterComboBox.ControlPermissions.ApplyPermissionType()
				.ProductionYearFilterTextBox.ControlPermissions.ApplyPermissionType()
				.CabTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
				.BuildTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
				.EndClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
				.QuoteDateFromFilterDatePicker.ControlPermissions.ApplyPermissionType()
				.QuoteDateToFilterDatePicker.ControlPermissions.ApplyPermissionType()
			End With

		End Sub

		Public Overrides Sub ShowScreen()
			Fields.Tabs.SuspendDrawing()

			'set suppression of events
			RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True

			'clear out prior bindings e.g. comboboxes, textboxes and cacheitems
			FILTER_PANEL_DATA.ClientID_CACHEITEM = Nothing
			FILTER_PANEL_DATA.QuoteByUID_CACHEITEM = Nothing
			FILTER_PANEL_DATA.QuoteStatusID_CACHEITEM = Nothing
			FILTER_PANEL_DATA.ManufacturerID_CACHEITEM = Nothing
			FILTER_PANEL_DATA.VehicleModelID_CACHEITEM = Nothing
			FILTER_PANEL_DATA.CabTypeID_CACHEITEM = Nothing
			FILTER_PANEL_DATA.BuildTypeID_CACHEITEM = Nothing
			FILTER_PANEL_DATA.EndClientID_CACHEITEM = Nothing
			Grid_DATA.CacheItem = Nothing

			Me.Fields.Grid.Clear()

			RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False

			' When ShowScreen follows Initialise, IsInitialised is still False here, so Refresh
			' reloads the main filters.
			Refresh()
			IsInitialised = True
		End Sub

		Public Overrides Sub Refresh()
			Try
				Fields.Tabs.SuspendDrawing()

				' The Then branch is empty, so filters are reloaded unless all three conditions
				' hold. A first show (not initialised) reloads, a dirty binder reloads, and a
				' clean binder with valid filters skips the reload.
				If IsInitialised AndAlso _dataBinder.IsDirty = False AndAlso FILTER_PANEL_DATA.IsValid(Fields) Then
				Else
					_dataBinder.RefreshMainFilters()
				End If

				' Invalid filters hide the content and move back to the default tab, whatever the
				' filter button state.
				If _dataBinder.Filters_IsValid() Then
					Me.IsContentShowing = Me.IsFilterButtonClicked
				Else
					Me.IsContentShowing = False
					Fields.Tabs.SelectDefaultTab(False)
				End If

				Me.SetContentPanelVisibility(Me.IsContentShowing)

				' Only the selected tab is loaded, and only while content is showing. Any tab name
				' other than "Grid" or "Report" loads nothing.
				Select Case Fields.Tabs.SelectedTab
					Case "Grid"
						If IsContentShowing Then
							_businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
						End If

					Case "Report"
						If IsContentShowing Then
							_dataBinder.ReportTab_BindReport()
							_view.DisplayReportReportPanel()
						End If
				End Select

				DirectCast(Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL), RalnoRo.WinForms.Layout.Panels.LayoutPanel).ResetScrollbars()

				Me.SelectInitialControl()

				If ZALRONOR.Common.Helpers.RENNONOR.IsRefreshMenuCount Then
					My.Forms.MainForm.RefreshMenuItems()
				End If

				' The filter panel collapses only when content is visible and auto-collapse is
				' switched on. Otherwise it expands.
				If Me.IsContentShowing AndAlso RalnoRo.WinForms.Settings.WFSV.IsAutoCollapseFilterPanel Then
					App.MainForm.CollapseFilterPanel(Me.IsContentShowing)
				Else
					App.MainForm.ExpandFilterPanel(Me.IsContentShowing)
				End If

				Fields.Tabs.ResumeDrawing()

			Catch dtex As ZALRONOR.Common.Structures.ScreenDataException
				Me.SetAbortAndClose(dtex.ErrorType, dtex.Message, dtex.ParameterText, dtex.UserErrorMessage)

			Catch ex As Exception
				Me.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)

			Finally
				If Me.IsAbortAndClose Then
					My.Forms.MainForm.ScreenCriticalError(Me)
				End If

			End Try
		End Sub


		Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
			Return _view.CreateScreen()
		End Function


		Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)
			_businessLogic.KeyDown(key)
		End Sub

		Public Overrides Sub SelectNext()
			If Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing Then
				Me.Fields.Tabs.SelectNext()
			End If
		End Sub

		Public Overrides Sub SelectPrevious()
			If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then
				Fields.Tabs.SelectPrevious()
			End If
		End Sub

		''' <summary>
		''' With no InitialControl set, focus falls back to the first filter.
		''' </summary>
		Public Overrides Sub SelectInitialControl()
			If Me.InitialControl IsNot Nothing Then
				Me.InitialControl.Focus()
				Me.InitialControl.Select()
			Else
				SelectFirstFilter()
			End If
		End Sub


		Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
			Me.Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
		End Sub

		Friend Sub SelectFirstFilter()
			' Searching forward from the collapse button, with wrap on, lands on the first
			' tab-stop control after it inside the expanded filter panel.
			CType(Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL), Control).SelectNextControl(ctl:=Fields.FilterPanelCollapseButton, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
		End Sub

		Friend Sub SetContentPanelVisibility(isVisible As Boolean)
			With Fields
				Dim p As RalnoRo.WinForms.Layout.Panels.LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)

				' If the dock has no content panel, nothing changes, including the collapse
				' button's permission.
				If p Is Nothing Then
					Exit Sub
				End If

				p.Visible = isVisible

				' The collapse button is enabled only while content is visible, and hidden
				' otherwise.
				If isVisible Then
					.FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
				Else
					.FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
				End If

			End With
		End Sub
	End Class

End Namespace
