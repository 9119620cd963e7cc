' Coordinates a stock movement history list screen: it builds and owns the field set, data binder,
' business logic, controller and view, and drives the screen lifecycle through its overrides.
' Initialise creates the collaborators, each receiving this object. ShowScreen then clears cached
' filter selections and the grid and calls Refresh. Refresh re-reads the filters, decides whether
' the content panel shows, and loads the selected tab. IsInitialised and IsFilterButtonClicked are
' shared state that Refresh reads to tell a first load from a later filter run, and any exception
' in Initialise or Refresh marks the screen to abort and reports a critical error to the main
' form.
Imports ZALRONOR.Main
Imports ZALRONOR.Common
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.RadioButtons
Imports RalnoRo.WinForms.Controls.CheckBoxes

Namespace Stock_Movement.List


Public Class Configuration
	Inherits RalnoRo.WinForms.Base.Configuration

#Region " Objects "

	Private _view As View
	Private _dataBinder As DataBinder
	Private _businessLogic As BusinessLogic
	Private _controller As Controller

#End Region

#Region " Properties "

	''' <summary>
	''' Stays False until ShowScreen finishes, so the Refresh that ShowScreen calls is handled as a
	''' first load.
	''' </summary>
	Public Property IsInitialised() As Boolean = False
	''' <summary>
	''' Refresh copies this into IsContentShowing when the filters are valid, and sets it True when
	''' the screen was opened with a spawn call value.
	''' </summary>
	Public Property IsFilterButtonClicked() As Boolean = False
	Public Property SpawnParameters() As SpawnParameters

#End Region

#Region " Screen Sub Section "

	''' <summary>
	''' Returned as Object, so calls made on it, such as SelectNextControl, are resolved at run
	''' time.
	''' </summary>
	Friend ReadOnly Property Screen() As Object
		Get
			Return ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing)
		End Get
	End Property

#End Region

#Region " Object Shortcuts "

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

	Friend ReadOnly Property Fields() As Screens.Stock_Movement.List.Fields
		Get
			Return _fields
		End Get
	End Property

#End Region

	Public Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

		' Stored first because Refresh reads HasSpawnCallValue from it.
		Me.SpawnParameters = spawnParameters

		' Reset so that a re-initialised screen goes through the first-load path of Refresh again.
		IsInitialised = False

		ClearAbortAndClose()

		ScreenTitle = "Stock History"

		Try
			' Order matters: the Controller constructor attaches handlers to Fields and
			' BusinessLogic members, so both must exist before it. Each object is created only
			' once, so a repeated Initialise does not attach the handlers twice.
			If _fields Is Nothing Then _fields = New Fields(Me)
			If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
			If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
            If _controller Is Nothing Then _controller = New Controller(Me)
            If _view Is Nothing Then _view = New View(Me)

			Fields.Tabs.SelectDefaultTab(True)

			_view.Initialise()

		Catch ex As Common.Structures.ScreenDataException
			' ScreenDataException carries its own error type, parameter text and user message; any
			' other exception is reported as an unhandled screen error with its stack trace.
			SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

		Catch ex As Exception
			SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)

		Finally
			' Runs after either catch, so an abort set during construction or view setup closes
			' the screen through the main form.
			If IsAbortAndClose Then MainForm.ScreenCriticalError(Me, Nothing)

		End Try

	End Sub

	''' <summary>
	''' Applies the configured permission type to both tabs and to the ten filter controls.
	''' </summary>
	Public Overrides Sub ApplyInitialPermissions()

		With Fields
			.GridTab.ControlPermissions.ApplyPermissionType()
			.ReportTab.ControlPermissions.ApplyPermissionType()

			.StockLocationIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .ProductTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .ProductIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .MovementTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .DateFromFilterDatePicker.ControlPermissions.ApplyPermissionType()
            .DateToFilterDatePicker.ControlPermissions.ApplyPermissionType()
            .StockTakeNoFilterTextBox.ControlPermissions.ApplyPermissionType()
            .ProductionListNoFilterTextBox.ControlPermissions.ApplyPermissionType()
            .PurchaseOrderNoFilterTextBox.ControlPermissions.ApplyPermissionType()
            .IsCurrentFilterCheckBox.ControlPermissions.ApplyPermissionType()

		End With

	End Sub

	Public Overrides Sub ShowScreen()
		' Deactivate/Hide Tabs and Controls till data
 		' has Screen and show Tabs.
		Fields.Tabs.SuspendDrawing()

		' Event suppression covers only the reset below and is lifted before Refresh, so the
		' refresh runs with events enabled.
		WFSV.IsSuppressEvents = True

		' Clear validation
		FILTER_PANEL_DATA.StockLocationID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.ProductTypeID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.ProductID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.MovementTypeID_CACHEITEM = Nothing

		' Clear all view data
		Grid_DATA.CacheItem = Nothing


		Fields.Grid.Clear()

		WFSV.IsSuppressEvents = False
		' Refresh runs while IsInitialised is still False, so it always reloads the main filters
		' and, without a spawn call value, keeps the content panel hidden.
		Refresh()

		IsInitialised = True
	End Sub

	Public Overrides Sub Refresh()

		Try
			Fields.Tabs.SuspendDrawing()

			' Filters are reloaded unless the screen is initialised, the binder is not dirty and
			' the filter panel data is valid. For example, IsInitialised True, IsDirty False and
			' IsValid True skip the reload, while flipping any one of them forces it.
			If Not (IsInitialised AndAlso Not _dataBinder.IsDirty) OrElse _
			   Not FILTER_PANEL_DATA.IsValid(Fields) Then
				_dataBinder.RefreshMainFilters()
			End If

			' AndAlso binds tighter than OrElse, so content is hidden when the filters are
			' invalid, or when there is no spawn call value and the screen is not yet initialised.
			If Not _dataBinder.Filters_IsValid() OrElse _
			   Not SpawnParameters.HasSpawnCallValue AndAlso _
			   Not IsInitialised Then
				IsContentShowing = False
				Fields.Tabs.SelectDefaultTab(False)
			Else
				' A spawn call value counts as a Filter click, so a screen opened with one shows
				' its content at once.
				If SpawnParameters.HasSpawnCallValue Then
					IsFilterButtonClicked = True
				End If
				IsContentShowing = IsFilterButtonClicked
			End If

			SetContentPanelVisibility(IsContentShowing)

			' Only the active tab is loaded, and only while content is showing; a tab name other
			' than "Grid" or "Report" loads nothing.
			Select Case Fields.Tabs.SelectedTab
                Case "Grid"
                    ' Refreshes the grids when the active tab 
                    ' is the Grid Tab in the grid returned by
                    ' clicking the Filter button
                    If IsContentShowing Then _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)

                Case "Report"
                    If IsContentShowing Then
                        _dataBinder.ReportTab_BindReport()
                        _view.DisplayReportReportPanel()
                    End If
            End Select

			ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL, Nothing).ResetScrollbars()

			SelectInitialControl()

			If Common.Helpers.RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

			' The filter panel collapses only when content is showing and auto-collapse is on; in
			' every other case it is expanded.
			If IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
				App.MainForm.CollapseFilterPanel(IsContentShowing)
			Else
				App.MainForm.ExpandFilterPanel(IsContentShowing)
			End If

			Fields.Tabs.ResumeDrawing()

		Catch ex As Common.Structures.ScreenDataException
			SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

		Catch ex As Exception
			SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)

		Finally
			If IsAbortAndClose Then MainForm.ScreenCriticalError(Me, Nothing)
		End Try
	End Sub

	Public Overrides Function GetScreenView() As LayoutPanel
		' Relies on Initialise having created the view.
		Return _view.CreateScreen()
	End Function

	Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)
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
		If InitialControl IsNot Nothing Then
			InitialControl.Focus()
			InitialControl.Select()
		Else
			SelectFirstFilter()
		End If

	End Sub

	Friend Sub SelectNextControl(ByVal currentControl As System.Windows.Forms.Control, ByVal isForward As Boolean)
		' Moves between tab-stop controls only, including nested ones, and wraps from the last
		' control to the first.
		Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

	Friend Sub SelectFirstFilter()
		' Moves focus forward from the collapse button, so the first tab-stop control after it in
		' the expanded filter panel receives focus.
		CType(ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing),  System.Windows.Forms.Control).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
	End Sub

	Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)
		With Fields

            'Make Content Panel visible
            Dim layoutPanel As LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)

            ' With no content panel docked, nothing changes, including the collapse button
            ' permission.
            If layoutPanel Is Nothing Then Exit Sub

			layoutPanel.Visible = isVisible

			' The collapse button gets Write permission while content is visible and Override
			' while it is hidden.
			If isVisible Then
				.FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Write
			Else
				.FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Override
			End If

		End With
	End Sub


End Class


End Namespace
