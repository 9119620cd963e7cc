' Runs the error-log list screen: Initialise creates the Fields, DataBinder, BusinessLogic,
' Controller and View objects, each given this Configuration, so they share state through it.
' Controller is created after Fields and BusinessLogic because its constructor attaches
' BusinessLogic handlers to Fields controls. ShowScreen clears the cached filter and grid data,
' then calls Refresh. Refresh reloads the filters when needed, decides whether the content panel
' shows, fills the grid on the Grid tab and collapses or expands the filter panel. Failures in
' Initialise and Refresh go to SetAbortAndClose, and the Finally block then reports a critical
' error to the main form.
Namespace ErrorLog.List

	Public Class Configuration
		Inherits RalnoRo.WinForms.Base.Configuration

#Region "IS Shared"
		''' <summary>
		''' Stays False until ShowScreen's first Refresh has run. While it is False, Refresh always
		''' reloads the main filters.
		''' </summary>
		Public Property IsInitialised As Boolean = False
		''' <summary>
		''' Starts True, so the content panel shows on the first Refresh once the filters are valid.
		''' Refresh copies this value into IsContentShowing only when the filters are valid.
		''' </summary>
		Public Property IsFilterButtonClicked As Boolean = True
#End Region

#Region "Members"
		Private _view As View
		Private _dataBinder As DataBinder
		Private _businessLogic As BusinessLogic
		Private _controller As Controller
#End Region

		Public Property SpawnParameters As SpawnParameters

#Region "Properties"
		Friend ReadOnly Property Screen As Object
			Get
				' Looks up the content panel and returns it as Object, so a call made on Screen is
				' resolved at run time. SelectNextControl relies on this.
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
				' _fields is not declared in this class, so it comes from the base class. It is
				' cast here to this screen's Fields type.
				Return CType(_fields, Fields)
			End Get
		End Property
#End Region

		Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

			Me.SpawnParameters = CType(spawnParameters, SpawnParameters)
			' Resets the flag so the next Refresh reloads the main filters, even when the screen
			' is initialised again.
			IsInitialised = False

			' Clears any abort state from an earlier run, so the Finally block reports only
			' failures from this call.
			ClearAbortAndClose()
			ScreenTitle = "Error Log"

			Try
				' The Is Nothing guards keep the existing objects when Initialise runs again. As a
				' result, Controller attaches its handlers only once and no duplicate handlers are
				' added.
				If _fields Is Nothing Then _fields = New Fields(Me)
				If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
				If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
				If _controller Is Nothing Then _controller = New Controller(Me)
				If _view Is Nothing Then _view = New View(Me)

				Fields.Tabs.SelectDefaultTab(True)
				_view.Initialise()

			Catch ex As ZALRONOR.Common.Structures.ScreenDataException
				' ScreenDataException supplies its own error type, parameter text and user
				' message. Any other exception is logged as ScreenUnhandledError, with its stack
				' trace used as the parameter text.
				SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
			Finally
				' Runs after both success and failure, but reports to the main form only when the
				' abort flag has been set.
				If IsAbortAndClose Then
					MainForm.ScreenCriticalError(Me, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\ErrorLog\ErrorLog.List\Configuration.vb", "Initialise")
				End If

			End Try
		End Sub

		Public Overrides Sub ApplyInitialPermissions()
			With Me.Fields
				' Applies the stored permission type to the grid tab and to each filter control,
				' one at a time.
				.GridTab.ControlPermissions.ApplyPermissionType()

				.ErrorTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
				.ErrorNoFilterTextBox.ControlPermissions.ApplyPermissionType()
				.UserNameFilterTextBox.ControlPermissions.ApplyPermissionType()
				.WebUserNameFilterTextBox.ControlPermissions.ApplyPermissionType()
				.MajorVersionFilterTextBox.ControlPermissions.ApplyPermissionType()
				.MinorVersionFilterTextBox.ControlPermissions.ApplyPermissionType()
				.DateFromFilterDatePicker.ControlPermissions.ApplyPermissionType()
				.DateToFilterDatePicker.ControlPermissions.ApplyPermissionType()
				.IsErrorFilterCheckBox.ControlPermissions.ApplyPermissionType()
				.DBSearchTextFilterTextBox.ControlPermissions.ApplyPermissionType()
			End With
		End Sub

		Public Overloads Overrides Sub ShowScreen()
			Fields.Tabs.SuspendDrawing()

			' Raises the global suppress flag around the cache clearing and grid clear. Code that
			' checks the flag can then ignore the change events these clears cause.
			RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True

			' Dropping the cached error-type item and grid data makes the next load fetch them
			' again.
			ErrorLog.List.FILTER_PANEL_DATA.ErrorTypeID_CACHEITEM = Nothing

			ErrorLog.List.Grid_DATA.CacheItem = Nothing
			Fields.Grid.Clear()

			RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False

			' Refresh runs while IsInitialised is still False, so the filters are always reloaded
			' on first show. The flag is set only after that.
			Refresh()

			IsInitialised = True
		End Sub

		Public Overrides Sub Refresh()
			Try
				Fields.Tabs.SuspendDrawing()
				' OrElse stops at the first true condition. The filters reload on first show, when
				' the binder is dirty, or when the filter panel fails validation.
				If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Fields) Then _dataBinder.RefreshMainFilters()
				' Invalid filters hide the content and return to the default tab. Valid filters
				' show the content only if IsFilterButtonClicked is set.
				If _dataBinder.Filters_IsValid = False Then
					IsContentShowing = False
					Fields.Tabs.SelectDefaultTab(False)
				Else
					IsContentShowing = IsFilterButtonClicked
				End If
				SetContentPanelVisibility(IsContentShowing)

				' Setup Top Level Panel
				Select Case Fields.Tabs.SelectedTab

					' Only the Grid tab has refresh work. The grid is filled only when the content
					' is visible.
					Case "Grid"
						' refresh main grids
						If IsContentShowing Then
							_businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
						End If

				End Select

				ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL, Nothing).ResetScrollbars()

				SelectInitialControl()

				' Notify the main window to update its counts. 
				If ZALRONOR.Common.Helpers.RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

				' Do this AFTER the tab changes so that panels sizes are computed correctly
				If IsContentShowing AndAlso RalnoRo.WinForms.Settings.WFSV.IsAutoCollapseFilterPanel Then
					' Collapses the filter panel only when content is showing and auto-collapse is
					' on. Otherwise it expands the panel, passing the current content state.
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
				If IsAbortAndClose Then
					MainForm.ScreenCriticalError(Me, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\ErrorLog\ErrorLog.List\Configuration.vb", "Refresh")
				End If
			End Try
		End Sub

		Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
			' The layout comes from View, which Initialise must already have created.
			Return _view.CreateScreen()
		End Function

		Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)
			' Key handling is passed to BusinessLogic.
			_businessLogic.KeyDown(key)
		End Sub

		Public Overrides Sub SelectNext()
			' These guards let the call run before Initialise has created Fields, or with no tabs,
			' without throwing.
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
			If InitialControl IsNot Nothing Then
				' Focuses and selects the stored initial control. When none is set, focus falls
				' back to the first filter.
				InitialControl.Focus()
				InitialControl.Select()
			Else
				SelectFirstFilter()
			End If
		End Sub

#Region "Helpers"
		Friend Sub SelectNextControl(currentControl As System.Windows.Forms.Control, isForward As Boolean)
			Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
		End Sub

		Friend Sub SelectFirstFilter()
			' Moves forward from the collapse button, counting only tab stops and including nested
			' controls, with wrapping. Focus therefore lands on the first tab-stop control after
			' that button.
			ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
		End Sub

		Friend Sub SetContentPanelVisibility(isVisible As Boolean)
			With Fields
				' Takes the panel from the main form's dock, not from ScreenPanel. If no panel is
				' found, nothing changes, not even the collapse button's permission.
				Dim contentPanel As RalnoRo.WinForms.Layout.Panels.LayoutPanel = RalnoRo.WinForms.Base.App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
				If contentPanel Is Nothing Then
					Exit Sub
				End If
				contentPanel.Visible = isVisible
				' The collapse button is enabled only while the content is visible, so the filter
				' panel cannot be collapsed when nothing is shown.
				If isVisible Then
					.FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Normal
				Else
					.FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
				End If
			End With
		End Sub
#End Region

	End Class
End Namespace
