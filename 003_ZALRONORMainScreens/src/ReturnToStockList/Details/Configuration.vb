' Sets up and drives a details screen that lists stock-return items behind a filter panel, with a
' Main tab holding a grid and a Report tab. Initialise builds the screen's collaborators in a
' fixed order and routes any failure to a critical-error close. ShowScreen clears the cached data,
' then calls Refresh. Refresh reloads controls and filters, decides whether the content panel
' shows, and refreshes the selected tab. Controller hooks the field events to BusinessLogic
' handlers, so user actions flow from Fields into BusinessLogic.
Namespace ReturnToStockList.Details

	Public Class Configuration
		Inherits RalnoRo.WinForms.Base.Configuration

		Private _view As View
		Private _dataBinder As DataBinder
		Private _businessLogic As BusinessLogic
		Private _controller As Controller

		''' <summary>
		''' Set False at the start of Initialise and True only at the end of ShowScreen, so the
		''' Refresh inside ShowScreen always reloads controls and filters.
		''' </summary>
		Public Property IsInitialised() As Boolean = False
		''' <summary>
		''' Defaults to True, so content shows on the first Refresh whose filters are valid.
		''' </summary>
		Public Property IsFilterButtonClicked As Boolean = True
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
				' The base class holds _fields untyped; this cast exposes the screen-specific
				' Fields.
				Return CType(_fields, Fields)
			End Get
		End Property

		Public Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

			Me.SpawnParameters = CType(spawnParameters, SpawnParameters)

			IsInitialised = False

			ClearAbortAndClose()
			ScreenTitle = "Stock Return Items"

			Try

				' The creation order matters: Controller's constructor reads Fields and
				' BusinessLogic, so both must exist first. View is created last and initialised
				' after the default tab is selected.
				If _fields Is Nothing Then _fields = New Fields(Me)
				If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
				If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
				' The Is Nothing guard means a repeated Initialise creates no second Controller,
				' so each handler is attached once per Configuration.
				If _controller Is Nothing Then _controller = New Controller(Me)
				If _view Is Nothing Then _view = New View(Me)

				Fields.Tabs.SelectDefaultTab(True)

				_view.Initialise()

			Catch ex As ZALRONOR.Common.Structures.ScreenDataException
				' ScreenDataException keeps its own error type and user message; any other
				' exception is recorded as an unhandled screen error with its stack trace.
				SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
			Finally
				' Runs after either catch, so any failure in setup closes the screen through
				' MainForm.
				If IsAbortAndClose Then MainForm.ScreenCriticalError(Me, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\ReturnToStockList\ReturnToStockList.Details\Configuration.vb", NameOf(Initialise))
			End Try

		End Sub
		Public Overrides Sub ApplyInitialPermissions()

			With Fields

				.ConfirmStockReturnButton.ControlPermissions.ApplyPermissionType()
				.DiscardStockReturnButton.ControlPermissions.ApplyPermissionType()
				.ViewStock_MovementButton.ControlPermissions.ApplyPermissionType()
				.ViewJobProductButton.ControlPermissions.ApplyPermissionType()

				.MainTab.ControlPermissions.ApplyPermissionType()
				.MainSaveButton.ControlPermissions.ApplyPermissionType()

				.ReportTab.ControlPermissions.ApplyPermissionType()

				.ProductTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
				.DBSearchTextFilterTextBox.ControlPermissions.ApplyPermissionType()

			End With

		End Sub
		Public Overrides Sub Refresh()

			Try

				Fields.Tabs.SuspendDrawing()

				' Controls are reloaded unless the screen is initialised, not dirty and its cached
				' data is valid. For example, with IsInitialised True, IsDirty False and valid
				' data, the reload is skipped; set IsDirty True and it runs.
				If Not (IsInitialised And Not _dataBinder.IsDirty) OrElse Not SCREENDATA.IsValid() Then _dataBinder.RefreshControls()
				' Uses the same rule as the line above, but tests the filter panel cache against
				' Fields.
				If Not (IsInitialised And Not _dataBinder.IsDirty) OrElse Not FILTER_PANEL_DATA.IsValid(Fields) Then _dataBinder.RefreshMainFilters()

				' Invalid filters hide the content and reset the default tab. Valid filters show
				' content only if the filter button has been clicked.
				If Not _dataBinder.Filters_IsValid() Then

					IsContentShowing = False
					Fields.Tabs.SelectDefaultTab(False)

				Else
					IsContentShowing = IsFilterButtonClicked
				End If

				SetContentPanelVisibility(IsContentShowing)

				' Only the tab captions "Main" and "Report" are handled; any other selected tab
				' refreshes nothing here.
				Select Case Fields.Tabs.SelectedTab

					Case "Main"

						' Grids load only while content is showing, but control permissions are
						' refreshed in either case.
						If IsContentShowing Then _businessLogic.RefreshGrids_MainTab(Nothing, Nothing)
						_businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Refresh, Nothing)

					Case "Report"

						If IsContentShowing Then

							_dataBinder.ReportTab_BindReport()
							_view.DisplayReportReportPanel()

						End If

				End Select

				Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle()

				ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL, Nothing).ResetScrollbars()

				_businessLogic.RefreshState()
				SelectInitialControl()

				If ZALRONOR.Common.Helpers.RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()
				' Filter panel is collapsed only when content is showing and the auto-collapse
				' setting is on; in every other case it is expanded.
				If IsContentShowing AndAlso RalnoRo.WinForms.Settings.WFSV.IsAutoCollapseFilterPanel Then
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
				' Before the critical error, the dirty flag is cleared and permissions are
				' refreshed.
				If IsAbortAndClose Then
					DataBinder.IsDirty = False
					BusinessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Refresh, Nothing)

					MainForm.ScreenCriticalError(Me, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\ReturnToStockList\ReturnToStockList.Details\Configuration.vb", NameOf(Refresh))
				End If
			End Try

		End Sub
		Public Overrides Sub ShowScreen()

			Fields.Tabs.SuspendDrawing()
			' Events are suppressed while the caches and the grid are cleared, so clearing the
			' grid does not run BusinessLogic handlers.
			RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True

			SCREENDATA.CacheItem = Nothing
			FILTER_PANEL_DATA.ProductTypeID_CACHEITEM = Nothing

			ProductionListItem_ReturnToStockGrid_DATA.CacheItem = Nothing
			ProductionListItem_ReturnToStockGrid_DATA.StockLocationID_CACHEITEM = Nothing

			Fields.ProductionListItem_ReturnToStockGrid.Clear()

			RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False

			' Refresh runs before the initial control values are set and before IsInitialised
			' becomes True.
			Refresh()
			DataBinder.SetControlInitialValues()
			IsInitialised = True

		End Sub
		Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
			Return _view.CreateScreen()
		End Function
		Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)
			_businessLogic.KeyDown(key)
		End Sub

		Public Overrides Sub SelectNext()

			' Both checks guard calls made before Initialise has created Fields.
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

			' With no initial control assigned, focus falls back to the first filter control.
			If InitialControl IsNot Nothing Then
				InitialControl.Focus()
				InitialControl.Select()
			Else
				SelectFirstFilter()
			End If

		End Sub

		Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
			Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
		End Sub
		Friend Sub SelectFirstFilter()

			' Starts from the collapse button and moves forward through tab stops inside nested
			' containers, wrapping around, so focus lands on the first tab-stop control after that
			' button.
			ScreenWindow.
				ScreenPanel.
				FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing).
				SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)

		End Sub
		Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)

			With Fields

				Dim layoutPanel As RalnoRo.WinForms.Layout.Panels.LayoutPanel = RalnoRo.WinForms.Base.App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
				' If the dock has no content panel, nothing changes, including the collapse
				' button's permission.
				If layoutPanel Is Nothing Then Exit Sub

				layoutPanel.Visible = isVisible

				If isVisible Then
					' The collapse button is shown only while content is visible.
					.FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Normal
				Else
					.FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
				End If

			End With

		End Sub

	End Class

	''' <summary>
	''' Immutable set of four flags; each value is fixed by the constructor.
	''' </summary>
	Public Structure State

		Public ReadOnly Property Add As Boolean
		Public ReadOnly Property Edit As Boolean
		Public ReadOnly Property IsNotUnconfirmed As Boolean
		Public ReadOnly Property IsUnconfirmed As Boolean

		Public Sub New(ByVal Add As Boolean, ByVal Edit As Boolean, ByVal IsNotUnconfirmed As Boolean, ByVal IsUnconfirmed As Boolean)

			' Assigns the backing fields of the read-only auto-properties, the only place they can
			' be set.
			_Add = Add
			_Edit = Edit
			_IsNotUnconfirmed = IsNotUnconfirmed
			_IsUnconfirmed = IsUnconfirmed
		End Sub

	End Structure

	''' <summary>
	''' Wiring-only class: its constructor subscribes BusinessLogic handlers to field events and
	''' keeps no state.
	''' </summary>
	Public Class Controller

		Public Sub New(ByVal config As Configuration)

			With config

				AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged
				AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
				AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
				AddHandler .Fields.ConfirmStockReturnButton.Click, AddressOf .BusinessLogic.ConfirmStockReturnButton_Click
				AddHandler .Fields.DiscardStockReturnButton.Click, AddressOf .BusinessLogic.DiscardStockReturnButton_Click
				AddHandler .Fields.ViewStock_MovementButton.Click, AddressOf .BusinessLogic.VIEWSTOCK_MOVEMENTBUTTON_Click
				AddHandler .Fields.ViewJobProductButton.Click, AddressOf .BusinessLogic.VIEWJOBPRODUCTBUTTON_Click

				AddHandler .Fields.ProductionListItem_ReturnToStockGrid.ButtonClick, AddressOf .BusinessLogic.ProductionListItem_ReturnToStockGrid_ButtonClick
				AddHandler .Fields.ProductionListItem_ReturnToStockGrid.GridChanged, AddressOf .BusinessLogic.ProductionListItem_ReturnToStockGrid_GridChanged
				AddHandler .Fields.ProductionListItem_ReturnToStockGrid.Leave, AddressOf .BusinessLogic.ProductionListItem_ReturnToStockGrid_Leave
				AddHandler .Fields.ProductionListItem_ReturnToStockGrid.RowClick, AddressOf .BusinessLogic.ProductionListItem_ReturnToStockGrid_RowClick

				AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
				AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
				AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

				AddHandler .Fields.ProductTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProductTypeIDFilterComboBox_SelectedValueChanged
				' Pressing Enter in either filter control runs the same handler as the filter
				' button.
				AddHandler .Fields.ProductTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

				AddHandler .Fields.DBSearchTextFilterTextBox.TextChanged, AddressOf .BusinessLogic.DBSearchTextFilterTextBox_TextChanged
				AddHandler .Fields.DBSearchTextFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
			End With

		End Sub

	End Class

End Namespace
