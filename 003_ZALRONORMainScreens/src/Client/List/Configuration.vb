' Drives the client list screen. It builds the screen's Fields, DataBinder, BusinessLogic,
' Controller and View once, then on each Refresh decides whether the filters reload, whether the
' content panel shows and which tab's data is bound. Content shows only when the filters are valid
' and IsFilterButtonClicked is set; filter edits in BusinessLogic clear that flag and
' FilterButton_Click sets it. ShowScreen clears the caches and calls Refresh before setting
' IsInitialised, so the first Refresh reloads everything.
Imports ZALRONOR.Common.Enumerations
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Structures
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.SplitPanels
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Settings

Namespace Client.List
	Public Class Configuration
		Inherits RalnoRo.WinForms.Base.Configuration

#Region " Private Members "
		Private _view As View
		Private _dataBinder As DataBinder
		Private _businessLogic As BusinessLogic
		Private _controller As Controller
#End Region

#Region " Constructors "
		Public Sub New()
			IsInitialised = False
			' Starts True so the first Refresh shows results as soon as the filters are valid,
			' without a Filter click.
			IsFilterButtonClicked = True
		End Sub
#End Region

#Region " Properties "
		Public Property IsInitialised As Boolean

		Public Property IsFilterButtonClicked As Boolean

		Public Property SpawnParameters As SpawnParameters

		''' <summary>
		''' Typed Object, so calls made through it, such as SelectNextControl, are resolved at run
		''' time.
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

		Friend ReadOnly Property Fields As Fields
			Get
				' The base class stores the fields untyped; this cast fails if _fields is not this
				' screen's Fields.
				Return DirectCast(_fields, Fields)
			End Get
		End Property
#End Region

#Region " Initialisation "
		Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)
			Me.SpawnParameters = DirectCast(spawnParameters, SpawnParameters)
			IsInitialised = False
			ClearAbortAndClose()
			ScreenTitle = "Clients"

			Try
				' Each part is created only on the first Initialise, so later calls reuse them and
				' the Controller wires its handlers once. Fields and BusinessLogic must exist
				' before the Controller, which subscribes to their events and methods.
				If _fields Is Nothing Then _fields = New ZALRONOR.Main.Screens.Client.List.Fields(Me)
				If _dataBinder Is Nothing Then _dataBinder = New ZALRONOR.Main.Screens.Client.List.DataBinder(Me)
				If _businessLogic Is Nothing Then _businessLogic = New ZALRONOR.Main.Screens.Client.List.BusinessLogic(Me)
				If _controller Is Nothing Then _controller = New ZALRONOR.Main.Screens.Client.List.Controller(Me)
				If _view Is Nothing Then _view = New ZALRONOR.Main.Screens.Client.List.View(Me)

				Fields.Tabs.SelectDefaultTab(True)
				_view.Initialise()
			Catch ex As ScreenDataException
				SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
			Finally
				If IsAbortAndClose Then MainForm.ScreenCriticalError(Me, Nothing)
			End Try
		End Sub
#End Region

#Region " Apply permissions "
		Public Overrides Sub ApplyInitialPermissions()
			With Fields
				.AddClientButton.ControlPermissions.ApplyPermissionType()

				.GridTab.ControlPermissions.ApplyPermissionType()
				.ReportTab.ControlPermissions.ApplyPermissionType()

				.ClientTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
				.AccountManagerUIDFilterComboBox.ControlPermissions.ApplyPermissionType()
				.IsActiveFilterCheckBox.ControlPermissions.ApplyPermissionType()
				.DBSearchTextFilterTextBox.ControlPermissions.ApplyPermissionType()
			End With
		End Sub
#End Region

#Region " ShowScreen/Refresh/GetScreenWindow "

		Public Overrides Sub ShowScreen()
			' Clear all the caches
			Fields.Tabs.SuspendDrawing()
			' Events are suppressed while the caches and grid are cleared, so the filter and grid
			' handlers do not react to the reset.
			WFSV.IsSuppressEvents = True
			FILTER_PANEL_DATA.ClientTypeID_CACHEITEM = Nothing
			FILTER_PANEL_DATA.AccountManagerUID_CACHEITEM = Nothing
			Grid_DATA.CacheItem = Nothing
			Fields.Grid.Clear()
			WFSV.IsSuppressEvents = False
			' Refresh runs while IsInitialised is still False, which forces a reload of the
			' filters and grid; IsInitialised is set only afterwards.
			Refresh()
			IsInitialised = True
		End Sub



		Public Overrides Sub Refresh()
			Try
				Fields.Tabs.SuspendDrawing()
				' Refresh the filters
				If Not (IsInitialised AndAlso Not _dataBinder.IsDirty) OrElse Not FILTER_PANEL_DATA.IsValid(Fields) Then
					_dataBinder.RefreshMainFilters()
				End If
				' Invalid filters always hide the content and return to the default tab. Valid
				' filters show content only after Filter was clicked; for example, valid filters
				' with IsFilterButtonClicked False leave the panel hidden.
				If Not _dataBinder.Filters_IsValid() Then
					IsContentShowing = False
					Fields.Tabs.SelectDefaultTab(False)
				Else
					IsContentShowing = IsFilterButtonClicked
				End If
				SetContentPanelVisibility(IsContentShowing)

				' Refresh selected tab
				Select Case Fields.Tabs.SelectedTab
					' Only the selected tab is refreshed, and only when content is showing.
					Case "Grid"
						If IsContentShowing Then _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
					Case "Report"
						If IsContentShowing Then
							_dataBinder.ReportTab_BindReport()
							_view.DisplayReportReportPanel()
						End If
				End Select

				' Set the scroll bars on the filter panel correctly
				ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL, Nothing).ResetScrollbars()

				SelectInitialControl()

				If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()
				' The filter panel collapses only when results are showing and
				' WFSV.IsAutoCollapseFilterPanel is set; otherwise it is expanded.
				If IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
					App.MainForm.CollapseFilterPanel(IsContentShowing)
				Else
					App.MainForm.ExpandFilterPanel(IsContentShowing)
				End If
				Fields.Tabs.ResumeDrawing()
			Catch ex As ScreenDataException
				SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
			Finally
				If IsAbortAndClose Then MainForm.ScreenCriticalError(Me, Nothing)
			End Try
		End Sub


		Public Overrides Function GetScreenView() As LayoutPanel
			Return _view.CreateScreen()
		End Function
#End Region

#Region " KeyDown "
		Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)
			_businessLogic.KeyDown(key)
		End Sub
#End Region

#Region " SelectNext/Previous, SelectInitialControl "

		''' <summary>
		''' Get screen to select the next tab, if there are tabs in the screen
		''' </summary>
		Public Overrides Sub SelectNext()
			' Returns quietly if called before Initialise has created the fields or tabs.
			If Fields Is Nothing OrElse Fields.Tabs Is Nothing Then Return
			Fields.Tabs.SelectNext()
		End Sub


		''' <summary>
		''' Get screen to select the previous tab, if there are tabs in the screen
		''' </summary>
		Public Overrides Sub SelectPrevious()
			If Fields Is Nothing OrElse Fields.Tabs Is Nothing Then Return
			Fields.Tabs.SelectPrevious()
		End Sub


		''' <summary>
		''' Get the screen to set focus to the initial control
		''' </summary>
		Public Overrides Sub SelectInitialControl()
			' Falls back to the first filter control when no initial control is set.
			If InitialControl IsNot Nothing Then
				InitialControl.Focus()
				InitialControl.Select()
			Else
				SelectFirstFilter()
			End If
		End Sub

		''' <summary>
		''' Select the next control on the screen
		''' </summary>
		''' <param name="currentControl">The control that initiates the action, to be used as a reference</param>
		''' <param name="isForward">TRUE to select the next control, FALSE to select the previous control</param>
		Friend Sub SelectNextControl(ByVal currentControl As System.Windows.Forms.Control, ByVal isForward As Boolean)
			' Moves among tab-stop controls only, including nested ones, and wraps past the last
			' control.
			Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
		End Sub


		''' <summary>
		''' Set focus to the first control on the filter panel
		''' </summary>
		Friend Sub SelectFirstFilter()
			' Starts from the collapse button and moves forward, so focus lands on the first
			' tab-stop control after it in the expanded filter panel.
			ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
		End Sub
#End Region

#Region " SetContentPanelVisibility "
		Friend Sub SetContentPanelVisibility(isVisible As Boolean)
			With Fields
				' Get reference to the content panel from the screen dock
				Dim contentPanel As LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
				' Does nothing if the screen dock has no content panel.
				If contentPanel Is Nothing Then Return

				contentPanel.Visible = isVisible
				' The collapse button's modal permission follows visibility: ReadWrite while
				' content is shown, Disabled while it is hidden.
				If isVisible Then
					.FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite
				Else
					.FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
				End If
			End With
		End Sub

#End Region


	End Class
End Namespace
