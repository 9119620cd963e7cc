' Sets up and drives the Quote Details screen. Initialise creates the Fields, CustomMethods,
' DataBinder, BusinessLogic, Controller and View helpers, handing each this object. ShowScreen
' then clears cached combo-box and grid data, calls Refresh and records the controls' starting
' values. Refresh rebinds controls when needed and refreshes only the selected tab's grids,
' permissions or report, then the subtitle, state, tab counts and traffic light. Initialise and
' Refresh both turn exceptions into an abort-and-close request, which is reported to MainForm as a
' critical error.
Imports ZALRONOR.Common
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Main.Screens.Quote.Details.Constants
Imports ZALRONOR.Main.Screens.Quote.Details.SCREENDATA
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels

Namespace Quote.Details

Public Class Configuration
	Inherits RalnoRo.WinForms.Base.Configuration

	''' <summary>
	''' Helper objects are created only while still Nothing, so calling Initialise again reuses the
	''' same instances instead of rebuilding them.
	''' </summary>
	Private _view As View
	Private _dataBinder As DataBinder
	Private _businessLogic As BusinessLogic
	Private _controller As Controller
	Private _customMethods As CustomMethods

#Region " Public Properties "

	''' <summary>
	''' Stays False from the start of Initialise until ShowScreen has finished; Refresh reads it to
	''' decide whether controls must be rebound.
	''' </summary>
	Public Property IsInitialised As Boolean = False

	Public Property SpawnParameters As SpawnParameters

	Friend Property CustomMethodResult As ZALRONOR.Common.Structures.ICustomMethodResult

	Friend ReadOnly Property Screen As Object
		Get
			' Looks up the content panel by its id on every access; because the result is typed
			' Object, members called on it are bound at run time.
			Return ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing)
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

	Friend ReadOnly Property Fields() As Fields
		Get
			Return _fields
		End Get
	End Property

	Friend ReadOnly Property CustomMethods() As CustomMethods
		Get
			return _customMethods
		End Get
	End Property

#End Region

	Public Overrides Sub Initialise(spawnParameters as ISpawnParameters)

		' Stored before anything else so helpers created below can read the spawn parameters.
		Me.SpawnParameters = spawnParameters

		IsInitialised = False
		' Clears any abort flag left over from an earlier run, so the Finally block reacts only to
		' a failure raised during this call.
		ClearAbortAndClose()

		ScreenTitle = "Quote Details"

		Try

			' Fields is created first because the tab selection and the other helpers below work
			' through it.
			If _fields Is Nothing Then _fields = New Fields(Me)
			If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)

			If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
			If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
			If _controller Is Nothing Then _controller = New Controller(Me)
			If _view Is Nothing Then _view = New View(Me)

			' CustomMethods is initialised before the default tab is chosen and before the view is
			' initialised.
			_customMethods.Initialise()

			Fields.Tabs.SelectDefaultTab(True)

			_view.Initialise()

		Catch ex As ZALRONOR.Common.Structures.ScreenDataException
			' Set a custimized user message before handling further
			SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			' Any other exception is recorded as an unhandled screen error, carrying the exception
			' message and stack trace.
			SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
		Finally
			' The abort flag can be set by either Catch block, and MainForm is told about the
			' failure only in that case.
			If IsAbortAndClose Then
				MainForm.ScreenCriticalError(Me)
			End If
		End Try

	End Sub

	Public Overrides Sub ApplyInitialPermissions()

		' Each input control and its label get their permission type applied as a pair; the
		' buttons and tabs below have no label and are applied on their own.
		With Fields
				.AddedByUserDisplayNameTextBox.ControlPermissions.ApplyPermissionType()
				.AddedByUserDisplayNameTextBox_Label.ControlPermissions.ApplyPermissionType()

				.AddedDateTimeTextBox.ControlPermissions.ApplyPermissionType()
				.AddedDateTimeTextBox_Label.ControlPermissions.ApplyPermissionType()

				.BuildTypeIDComboBox.ControlPermissions.ApplyPermissionType()
				.BuildTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()

				.CabTypeIDComboBox.ControlPermissions.ApplyPermissionType()
				.CabTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()

				.ClientIDComboBox.ControlPermissions.ApplyPermissionType()
				.ClientIDComboBox_Label.ControlPermissions.ApplyPermissionType()

				.EndClientIDComboBox.ControlPermissions.ApplyPermissionType()
				.EndClientIDComboBox_Label.ControlPermissions.ApplyPermissionType()

				.FileLocationTextBox.ControlPermissions.ApplyPermissionType()
				.FileLocationTextBox_Label.ControlPermissions.ApplyPermissionType()

				.GVWTextBox.ControlPermissions.ApplyPermissionType()
				.GVWTextBox_Label.ControlPermissions.ApplyPermissionType()

				.HeightDimensionTypeIDComboBox.ControlPermissions.ApplyPermissionType()
				.HeightDimensionTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()

				.IVAPriceTextBox.ControlPermissions.ApplyPermissionType()
				.IVAPriceTextBox_Label.ControlPermissions.ApplyPermissionType()

				.LengthDimensionTypeIDComboBox.ControlPermissions.ApplyPermissionType()
				.LengthDimensionTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()

				.ManufacturerIDComboBox.ControlPermissions.ApplyPermissionType()
				.ManufacturerIDComboBox_Label.ControlPermissions.ApplyPermissionType()

				.NoOfAxlesTextBox.ControlPermissions.ApplyPermissionType()
				.NoOfAxlesTextBox_Label.ControlPermissions.ApplyPermissionType()

				.NotesTextBox.ControlPermissions.ApplyPermissionType()
				.NotesTextBox_Label.ControlPermissions.ApplyPermissionType()

				.ProductionYearTextBox.ControlPermissions.ApplyPermissionType()
				.ProductionYearTextBox_Label.ControlPermissions.ApplyPermissionType()

				.QuoteByUIDComboBox.ControlPermissions.ApplyPermissionType()
				.QuoteByUIDComboBox_Label.ControlPermissions.ApplyPermissionType()

				.QuoteDateDatePicker.ControlPermissions.ApplyPermissionType()
				.QuoteDateDatePicker_Label.ControlPermissions.ApplyPermissionType()

				.QuoteNoTextBox.ControlPermissions.ApplyPermissionType()
				.QuoteNoTextBox_Label.ControlPermissions.ApplyPermissionType()

				.QuoteStatusNameTextBox.ControlPermissions.ApplyPermissionType()
				.QuoteStatusNameTextBox_Label.ControlPermissions.ApplyPermissionType()

				.SentDateTimeTextBox.ControlPermissions.ApplyPermissionType()
				.SentDateTimeTextBox_Label.ControlPermissions.ApplyPermissionType()

				.TotalExcVATTextBox.ControlPermissions.ApplyPermissionType()
				.TotalExcVATTextBox_Label.ControlPermissions.ApplyPermissionType()

				.VehicleHeightTextBox.ControlPermissions.ApplyPermissionType()
				.VehicleHeightTextBox_Label.ControlPermissions.ApplyPermissionType()

				.VehicleLengthTextBox.ControlPermissions.ApplyPermissionType()
				.VehicleLengthTextBox_Label.ControlPermissions.ApplyPermissionType()

				.VehicleQtyTextBox.ControlPermissions.ApplyPermissionType()
				.VehicleQtyTextBox_Label.ControlPermissions.ApplyPermissionType()

				.VehicleWidthTextBox.ControlPermissions.ApplyPermissionType()
				.VehicleWidthTextBox_Label.ControlPermissions.ApplyPermissionType()

				.VersionNoTextBox.ControlPermissions.ApplyPermissionType()
				.VersionNoTextBox_Label.ControlPermissions.ApplyPermissionType()

				.WidthDimensionTypeIDComboBox.ControlPermissions.ApplyPermissionType()
				.WidthDimensionTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()

				.ClientContactIDComboBox.ControlPermissions.ApplyPermissionType()
				.ClientContactIDComboBox_Label.ControlPermissions.ApplyPermissionType()

				.VehicleModelIDComboBox.ControlPermissions.ApplyPermissionType()
				.VehicleModelIDComboBox_Label.ControlPermissions.ApplyPermissionType()

				.EmailAddressTextBox.ControlPermissions.ApplyPermissionType()
				.EmailAddressTextBox_Label.ControlPermissions.ApplyPermissionType()

				.AdditionalNotesTextBox.ControlPermissions.ApplyPermissionType()
				.AdditionalNotesTextBox_Label.ControlPermissions.ApplyPermissionType()

				.EditQuoteVersionButton.ControlPermissions.ApplyPermissionType()

				.EditQuoteCopyButton.ControlPermissions.ApplyPermissionType()

				.EmailQuoteButton.ControlPermissions.ApplyPermissionType()

				.EditQuoteToJobButton.ControlPermissions.ApplyPermissionType()

				.MarkAsRejectedButton.ControlPermissions.ApplyPermissionType()

				.CancelQuoteButton.ControlPermissions.ApplyPermissionType()

				.DeleteButton.ControlPermissions.ApplyPermissionType()

				.Main_ViewJobButton.ControlPermissions.ApplyPermissionType()

				.Main_FileLocationSelectorButton.ControlPermissions.ApplyPermissionType()

				.Main_ExtViewFileFolderButton.ControlPermissions.ApplyPermissionType()

				.Main_EditClientButton.ControlPermissions.ApplyPermissionType()

				.MainTab.ControlPermissions.ApplyPermissionType()

				.MainSaveButton.ControlPermissions.ApplyPermissionType()

				.QuoteItemTab.ControlPermissions.ApplyPermissionType()

				.QuoteItemSaveButton.ControlPermissions.ApplyPermissionType()

				.QuoteOptionTab.ControlPermissions.ApplyPermissionType()

				.QuoteOptionSaveButton.ControlPermissions.ApplyPermissionType()

				.QuotationTab.ControlPermissions.ApplyPermissionType()

			End With

	End Sub

	Public Overrides Sub ShowScreen()

		' Tab drawing stays suspended while caches are cleared and Refresh runs; Refresh resumes
		' it at its end.
		Fields.Tabs.SuspendDrawing()

		' Events are suppressed while the caches and grids are cleared, so change handlers do not
		' fire on the old values.
		WFSV.IsSuppressEvents = True

		' reset cache so events will not push old data into database
		SCREENDATA.CacheItem = Nothing
		SCREENDATA.BuildTypeIDComboBox_CACHEITEM = Nothing
		SCREENDATA.CabTypeIDComboBox_CACHEITEM = Nothing
		SCREENDATA.ClientIDComboBox_CACHEITEM = Nothing
		SCREENDATA.EndClientIDComboBox_CACHEITEM = Nothing
		SCREENDATA.HeightDimensionTypeIDComboBox_CACHEITEM = Nothing
		SCREENDATA.LengthDimensionTypeIDComboBox_CACHEITEM = Nothing
		SCREENDATA.ManufacturerIDComboBox_CACHEITEM = Nothing
		SCREENDATA.QuoteByUIDComboBox_CACHEITEM = Nothing
		SCREENDATA.WidthDimensionTypeIDComboBox_CACHEITEM = Nothing
		SCREENDATA.ClientContactIDComboBox_CACHEITEM = Nothing
		SCREENDATA.VehicleModelIDComboBox_CACHEITEM = Nothing
		QuoteItemGrid_DATA.CacheItem = Nothing
		QuoteItemGrid_DATA.ItemTypeID_CACHEITEM = Nothing
		Fields.QuoteItemGrid.Clear()
		QuoteOptionGrid_DATA.CacheItem = Nothing
		Fields.QuoteOptionGrid.Clear()

		' Events are switched back on before Refresh, so binding the new data raises events
		' normally.
		WFSV.IsSuppressEvents = False

		' IsInitialised is still False here, so Refresh always rebinds the controls on first show:
		' Not (False AndAlso ...) evaluates to True.
		Refresh()

		' Initial values are recorded after Refresh has loaded the data, so they reflect what was
		' just bound.
		DataBinder.SetControlInitialValues()

		IsInitialised = True

	End Sub

	Public Overrides Sub Refresh()

		Try

			Fields.Tabs.SuspendDrawing()

			' Controls are rebound unless the screen is initialised with no unsaved edits and
			' SCREENDATA is valid. For example, IsInitialised True, IsDirty False and IsValid True
			' skips the rebind; if IsDirty is True, it rebinds.
			If Not (IsInitialised AndAlso Not _dataBinder.IsDirty) OrElse Not SCREENDATA.IsValid() Then
				_dataBinder.RefreshControls()
			End If

			' Set before the tab switch, so the IsContentShowing checks below pass on every
			' refresh.
			IsContentShowing = True

			' Only the selected tab is refreshed. The Main tab refreshes permissions only, the
			' item and option tabs reload their grid and then their permissions, and the Quotation
			' tab binds its report before showing the report panel.
			Select Case Fields.Tabs.SelectedTab
				Case TAB_MAIN
					_businessLogic.Main_RefreshControlPermissions(UserInteractionType.Refresh, Nothing)

				Case TAB_QUOTEITEM
					If IsContentShowing Then _businessLogic.RefreshGrids_QuoteItemTab(Nothing, Nothing)
					_businessLogic.QuoteItem_RefreshControlPermissions(UserInteractionType.Refresh, Nothing)

				Case TAB_QUOTEOPTION
					If IsContentShowing Then _businessLogic.RefreshGrids_QuoteOptionTab(Nothing, Nothing)
					_businessLogic.QuoteOption_RefreshControlPermissions(UserInteractionType.Refresh, Nothing)

				Case TAB_QUOTATION
					If IsContentShowing Then
						_dataBinder.QuotationTab_BindReport()
						_view.DisplayQuotationReportPanel()
					End If

			End Select

			' The subtitle is set after the tab content is refreshed, so it comes from the data
			' just bound.
			Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle()

			_businessLogic.RefreshState()

			' Focus is moved only after state has been refreshed, so the initial control is chosen
			' against the current permissions.
			SelectInitialControl()

			_businessLogic.ApplyTabCount()
			_businessLogic.ApplyTrafficLight()

			' Menu items are refreshed only when RENNONOR.IsRefreshMenuCount is set.
			If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

			Fields.Tabs.ResumeDrawing()

		Catch ex As ZALRONOR.Common.Structures.ScreenDataException
			' Set a custimized user message before handling further
			SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
		Finally
			If IsAbortAndClose Then
				' On abort, the dirty flag is cleared and the Main tab permissions are reapplied
				' before the critical error is reported.
				DataBinder.IsDirty = False
				BusinessLogic.Main_RefreshControlPermissions(UserInteractionType.Refresh, Nothing)
				MainForm.ScreenCriticalError(Me)
			End If
		End Try

	End Sub

	Public Overrides Function GetScreenView() As LayoutPanel
		' Depends on Initialise having created _view; before that, _view is Nothing.
		Return _view.CreateScreen()
	End Function

	Public Overrides sub KeyDown(key As system.Windows.Forms.KeyEventArgs)

		' Key handling is passed straight to BusinessLogic.
		_businessLogic.KeyDown(key)

	end sub

	Public Overrides Sub SelectNext()
		' Guards against calls made before Initialise has created Fields or before the tab control
		' exists; in that case nothing happens.
		if  fields is nothing then exit sub
		if fields.Tabs is nothing then exit sub

		Fields.Tabs.SelectNext()
	End sub

	Public Overrides Sub SelectPrevious()
		' Same guards as SelectNext, so moving back through the tabs is also a no-op before Fields
		' and its tabs exist.
		if  fields is nothing then exit sub
		if fields.Tabs is nothing then exit sub

		Fields.Tabs.SelectPrevious()
	End sub

	Public Overrides Sub SelectInitialControl()

		' When no initial control is set, focus falls back to the first tab stop on the content
		' panel.
		If InitialControl IsNot Nothing Then
			InitialControl.Focus()
			InitialControl.Select()
		Else
			SelectFirstControl()
		End If

	End Sub

	Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)

		' With wrap set to True, moving past the last tab stop continues from the first, and with
		' nested set to True, controls inside child containers are included.
		Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)

	End Sub

	Friend Sub SelectFirstControl()

		' Passing the panel itself as the starting control makes WinForms begin from the start of
		' its tab order, so the first tab-stop control receives focus.
		Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)

	End Sub


End Class

End Namespace
