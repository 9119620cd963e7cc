' Configuration for the stocktake items screen. It builds the screen's helper objects, each given
' this instance, and exposes them to one another through Friend properties; the Controller then
' wires control events to BusinessLogic handlers. ShowScreen clears cached data and grids, then
' calls Refresh. Refresh rebinds controls and filters when the screen is not yet initialised, is
' dirty, or its cached data is invalid, and refreshes only the selected tab. Any exception in
' Initialise or Refresh goes to SetAbortAndClose, and the Finally block reports a critical error
' to the main form.
Imports ZALRONOR.Common
Imports ZALRONOR.Common.Helpers
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Settings

Namespace Stocktake.Details

	Public Class Configuration
		Inherits Base.Configuration

#Region "Declarations"

		Private _view As View
		Private _dataBinder As DataBinder
		Private _businessLogic As BusinessLogic
		Private _controller As Controller

		''' <summary>
		''' Created by Initialise alongside the other helpers and initialised there before the
		''' default tab is selected and the view is set up.
		''' </summary>
		Private _customMethods As CustomMethods

#End Region

#Region "Constructor"

		''' <summary>
		''' IsFilterButtonClicked starts True, so content is shown on the first Refresh as soon as
		''' the filters are valid, without the filter button being pressed.
		''' </summary>
		Public Sub New()
			IsInitialised = False
			IsFilterButtonClicked = True
		End Sub

#End Region

#Region "Base"

		''' <summary>
		''' Set False by Initialise and True only at the end of ShowScreen, so the first Refresh
		''' inside ShowScreen always rebinds controls and filters.
		''' </summary>
		Public Property IsInitialised As Boolean
		Public Property IsFilterButtonClicked As Boolean
		Public Property SpawnParameters As SpawnParameters
		Friend Property CustomMethodResult As ZALRONOR.Common.Structures.ICustomMethodResult

#End Region

#Region "Properties_Friend"

		''' <summary>
		''' Looks up the content panel on each call. Untyped, so the value is Object and
		''' SelectNextControl on it is late-bound.
		''' </summary>
		Friend ReadOnly Property Screen
			Get
				Return MyBase.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing)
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
				Return DirectCast(_fields, Fields)
			End Get
		End Property

		Friend ReadOnly Property CustomMethods As CustomMethods
			Get
				Return _customMethods
			End Get
		End Property

#End Region

#Region "Methods_Base"

		''' <summary>
		''' Helpers are created only when still Nothing, so calling Initialise again reuses them.
		''' CustomMethods, default tab selection and view initialisation run on every call.
		''' </summary>
		Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)
			Me.SpawnParameters = DirectCast(spawnParameters, SpawnParameters)
			IsInitialised = False

			' Resets any earlier abort state so the Finally check reflects only this run.
			ClearAbortAndClose()
			MyBase.ScreenTitle = "Stocktake Items"

			Try

				If _fields Is Nothing Then
					_fields = New Fields(Me)
				End If

				If _customMethods Is Nothing Then
					_customMethods = New CustomMethods(Me)
				End If

				If _dataBinder Is Nothing Then
					_dataBinder = New DataBinder(Me)
				End If

				If _businessLogic Is Nothing Then
					_businessLogic = New BusinessLogic(Me)
				End If

				' Must follow Fields and BusinessLogic because the Controller constructor reads
				' both to attach its handlers. Creating it only once keeps handlers from being
				' attached twice.
				If _controller Is Nothing Then
					_controller = New Controller(Me)
				End If

				If _view Is Nothing Then
					_view = New View(Me)
				End If

				_customMethods.Initialise()
				Me.Fields.Tabs.SelectDefaultTab(True)
				_view.Initialise()

			Catch ex As ZALRONOR.Common.Structures.ScreenDataException
				SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
			Finally
				' Set by either Catch branch through SetAbortAndClose; the main form is then told
				' the screen hit a critical error in Initialise.
				If IsAbortAndClose Then
					ZALRONOR.Main.MainForm.ScreenCriticalError(Me, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Stocktake\Stocktake.Details\Configuration.vb", NameOf(Initialise))
				End If
			End Try
		End Sub

		''' <summary>
		''' Applies the configured permission type to each listed button, tab and filter control
		''' before the screen is used.
		''' </summary>
		Public Overrides Sub ApplyInitialPermissions()
			With Me.Fields
				.ConfirmStocktakeButton.ControlPermissions.ApplyPermissionType()
				.DiscardStocktakeButton.ControlPermissions.ApplyPermissionType()
				.ViewStock_MovementButton.ControlPermissions.ApplyPermissionType()
				.MainTab.ControlPermissions.ApplyPermissionType()
				.MainSaveButton.ControlPermissions.ApplyPermissionType()
				.StocktakeItem_TotalsTab.ControlPermissions.ApplyPermissionType()
				.ItemReportTab.ControlPermissions.ApplyPermissionType()
				.TotalsReportTab.ControlPermissions.ApplyPermissionType()
				.StockLocationIDFilterComboBox.ControlPermissions.ApplyPermissionType()
				.ProductTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
				.ProductIDFilterComboBox.ControlPermissions.ApplyPermissionType()
				.CountByUIDFilterComboBox.ControlPermissions.ApplyPermissionType()
				.IsNotEmptyLocationFilterCheckBox.ControlPermissions.ApplyPermissionType()
				.IsNotAsPlannedFilterCheckBox.ControlPermissions.ApplyPermissionType()
			End With
		End Sub

		''' <summary>
		''' Event suppression stays on while cache items are cleared and both grids are emptied, so
		''' clearing does not fire grid or filter handlers. It is turned off before Refresh so later
		''' user actions raise events again.
		''' </summary>
		Public Overrides Sub ShowScreen()
			Fields.Tabs.SuspendDrawing()
			WFSV.IsSuppressEvents = True
			SCREENDATA.CacheItem = Nothing
			FILTER_PANEL_DATA.StockLocationID_CACHEITEM = Nothing
			FILTER_PANEL_DATA.ProductTypeID_CACHEITEM = Nothing
			FILTER_PANEL_DATA.ProductID_CACHEITEM = Nothing
			FILTER_PANEL_DATA.CountByUID_CACHEITEM = Nothing
			StocktakeItemGrid_DATA.CacheItem = Nothing
			StocktakeItemGrid_DATA.StockLocationID_CACHEITEM = Nothing
			StocktakeItemGrid_DATA.ProductTypeID_CACHEITEM = Nothing
			StocktakeItemGrid_DATA.ProductID_CACHEITEM = Nothing
			StocktakeItemGrid_DATA.ProductOptionID_CACHEITEM = Nothing
			Fields.StocktakeItemGrid.Clear()
			StocktakeItem_TotalsGrid_DATA.CacheItem = Nothing
			Fields.StocktakeItem_TotalsGrid.Clear()
			WFSV.IsSuppressEvents = False
			Refresh()
			' Initial control values are set after Refresh has bound the data, and only then is
			' the screen marked initialised.
			Me.DataBinder.SetControlInitialValues()
			Me.IsInitialised = True
		End Sub

		Public Overrides Sub Refresh()

			Try

				Me.Fields.Tabs.SuspendDrawing()

				' Rebinds unless the screen is initialised and clean. For example, IsInitialised
				' True, IsDirty False and valid SCREENDATA skips the rebind; any dirty state,
				' first show, or invalid cache forces it. The filter block below uses the same
				' rule with FILTER_PANEL_DATA.
				If Not (IsInitialised AndAlso Not _dataBinder.IsDirty) OrElse Not SCREENDATA.IsValid() Then
					_dataBinder.RefreshControls()
				End If

				If Not (IsInitialised AndAlso Not _dataBinder.IsDirty) OrElse Not FILTER_PANEL_DATA.IsValid(Me.Fields) Then
					_dataBinder.RefreshMainFilters()
				End If

				' Invalid filters hide the content and return to the default tab. Otherwise
				' content shows only if the filter button has been clicked, or the flag is still
				' at its constructor default.
				If Not _dataBinder.Filters_IsValid() Then
					MyBase.IsContentShowing = False
					Fields.Tabs.SelectDefaultTab(False)
				Else
					MyBase.IsContentShowing = IsFilterButtonClicked
				End If

				SetContentPanelVisibility(MyBase.IsContentShowing)

				' Only on the first Refresh, and only when the spawn parameters ask for it. A
				' missing IsMainTab value counts as False.
				If Not IsInitialised AndAlso Me.SpawnParameters.IsMainTab.GetValueOrDefault Then
					Me.Fields.Tabs.SelectTab("Main")
				End If

				' Only the selected tab's grids or report are reloaded, and only while content is
				' showing. Main-tab control permissions are refreshed even when content is hidden.
				Select Case Fields.Tabs.SelectedTab
					Case "Main"
						If MyBase.IsContentShowing Then _businessLogic.RefreshGrids_MainTab(Nothing, Nothing)
						_businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Refreshing, Nothing)

					Case "StocktakeItem_Totals"
						If MyBase.IsContentShowing Then _businessLogic.RefreshGrids_StocktakeItem_TotalsTab(Nothing, Nothing)

					Case "ItemReport"
						If MyBase.IsContentShowing Then
							_dataBinder.ItemReportTab_BindReport()
							_view.DisplayItemReportReportPanel()
						End If

					Case "TotalsReport"
						If MyBase.IsContentShowing Then
							_dataBinder.TotalsReportTab_BindReport()
							_view.DisplayTotalsReportReportPanel()
						End If

				End Select

				Me.Fields.HeaderPanelSubTitleLabel.Caption = Me.DataBinder.GetScreenSubTitle()
				MyBase.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL, Nothing).ResetScrollbars()
				_businessLogic.RefreshState()

				SelectInitialControl()
				_businessLogic.ApplyTabCount()

				' The menu counts are refreshed when RENNONOR.IsRefreshMenuCount is set.
				If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

				' The filter panel collapses only when content is showing and auto-collapse is
				' enabled. In every other case it is expanded, with the content state passed
				' along.
				If MyBase.IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
					App.MainForm.CollapseFilterPanel(MyBase.IsContentShowing)
				Else
					App.MainForm.ExpandFilterPanel(MyBase.IsContentShowing)
				End If
				Me.Fields.Tabs.ResumeDrawing()

			Catch ex As ZALRONOR.Common.Structures.ScreenDataException
				SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
			Finally
				' On abort, the dirty flag is cleared and main-tab permissions are refreshed
				' before the critical error is reported, so the screen is not left flagged with
				' unsaved changes.
				If Me.IsAbortAndClose Then
					Me.DataBinder.IsDirty = False
					Me.BusinessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Refreshing, Nothing)
					MainForm.ScreenCriticalError(Me, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Stocktake\Stocktake.Details\Configuration.vb", NameOf(Refresh))
				End If
			End Try

		End Sub

		Public Overrides Function GetScreenView() As LayoutPanel
			Return _view.CreateScreen()
		End Function

		Public Overrides Sub KeyDown(key As KeyEventArgs)
			_businessLogic.KeyDown(key)
		End Sub

		Public Overrides Sub SelectNext()
			If Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing Then
				Me.Fields.Tabs.SelectNext()
			End If
		End Sub

		Public Overrides Sub SelectPrevious()
			If Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing Then
				Me.Fields.Tabs.SelectPrevious()
			End If
		End Sub

		''' <summary>
		''' Uses the base class's stored initial control when one exists, and otherwise falls back
		''' to the first filter control.
		''' </summary>
		Public Overrides Sub SelectInitialControl()

			If MyBase.InitialControl IsNot Nothing Then

				MyBase.InitialControl.Focus()
				MyBase.InitialControl.Select()

			Else
				SelectFirstFilter()
			End If

		End Sub

#End Region

#Region "Methods_Friend"

		Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
			Screen.SelectNextControl(currentControl, isForward, True, True, True)
		End Sub

		''' <summary>
		''' Moves focus forward from the collapse button inside the expanded filter panel, so focus
		''' lands on the first focusable filter after that button.
		''' </summary>
		Friend Sub SelectFirstFilter()
			MyBase.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
		End Sub

		''' <summary>
		''' Does nothing if the main form's dock has no content panel. The collapse button is hidden
		''' while content is hidden, because there is then nothing to collapse the filters for.
		''' </summary>
		Friend Sub SetContentPanelVisibility(isVisible As Boolean)
			With Fields
				Dim contentPanel As LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
				If contentPanel Is Nothing Then Exit Sub
				contentPanel.Visible = isVisible
				If isVisible Then
					.FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
				Else
					.FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
				End If
			End With
		End Sub

#End Region

	End Class

#Region "State"

	''' <summary>
	''' An immutable set of four flags filled only through the constructor. A default-constructed
	''' value has every flag False.
	''' </summary>
	Public Structure State
		Public ReadOnly Property Add As Boolean
		Public ReadOnly Property Edit As Boolean
		Public ReadOnly Property IsNotUnconfirmed As Boolean
		Public ReadOnly Property IsUnconfirmed As Boolean

		Public Sub New(Add As Boolean, Edit As Boolean, IsNotUnconfirmed As Boolean, IsUnconfirmed As Boolean)
			_Add = Add
			_Edit = Edit
			_IsNotUnconfirmed = IsNotUnconfirmed
			_IsUnconfirmed = IsUnconfirmed
		End Sub
	End Structure

#End Region

#Region "Controller"

	''' <summary>
	''' All wiring happens in the constructor, which needs config.Fields and config.BusinessLogic to
	''' be set already. Each filter combo box's EnterKeyPressed is routed to FilterButton_Click, so
	''' pressing Enter in a filter applies the filters just like the button does.
	''' </summary>
	Public Class Controller

#Region "Methods"

		Public Sub New(config As Configuration)
			With config
				AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged
				AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
				AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
				AddHandler .Fields.ConfirmStocktakeButton.Click, AddressOf .BusinessLogic.ConfirmStocktakeButton_Click
				AddHandler .Fields.DiscardStocktakeButton.Click, AddressOf .BusinessLogic.DiscardStocktakeButton_Click
				AddHandler .Fields.ViewStock_MovementButton.Click, AddressOf .BusinessLogic.VIEWSTOCK_MOVEMENTBUTTON_Click
				AddHandler .Fields.StocktakeItemGrid.GridChanged, AddressOf .BusinessLogic.StocktakeItemGrid_GridChanged
				AddHandler .Fields.StocktakeItemGrid.Leave, AddressOf .BusinessLogic.StocktakeItemGrid_Leave
				AddHandler .Fields.StocktakeItemGrid.CellValueChanged, AddressOf .BusinessLogic.StocktakeItemGrid_CellValueChanged
				AddHandler .Fields.StocktakeItemGrid.CellEditorInitialised, AddressOf .BusinessLogic.StocktakeItemGrid_CellEditorInitialised
				AddHandler .Fields.StocktakeItemGrid.RowClick, AddressOf .BusinessLogic.StocktakeItemGrid_RowClick
				AddHandler .Fields.StocktakeItem_TotalsGrid.ButtonClick, AddressOf .BusinessLogic.StocktakeItem_TotalsGrid_ButtonClick
				AddHandler .Fields.StocktakeItem_TotalsGrid.RowDoubleClick, AddressOf .BusinessLogic.StocktakeItem_TotalsGrid_RowDoubleClick
				AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
				AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
				AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click
				AddHandler .Fields.StockLocationIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.StockLocationIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.StockLocationIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.ProductTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProductTypeIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.ProductTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.ProductIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProductIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.ProductIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.CountByUIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CountByUIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.CountByUIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				' Check-box filters respond to toggle changes only. Unlike the combo boxes, they
				' have no Enter-key route to the filter handler.
				AddHandler .Fields.IsNotEmptyLocationFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsNotEmptyLocationFilterCheckBox_ToggleStateChanged
				AddHandler .Fields.IsNotAsPlannedFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsNotAsPlannedFilterCheckBox_ToggleStateChanged
			End With
		End Sub

#End Region

	End Class

#End Region

End Namespace
