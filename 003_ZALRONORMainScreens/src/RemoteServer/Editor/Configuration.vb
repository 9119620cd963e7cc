' Hosts the Remote Server editor dialog and owns its collaborators. Initialise builds one each of
' Fields, DataBinder, BusinessLogic, Controller and View and keeps them across calls; ShowScreen
' then clears the cached screen data and calls Refresh. Refresh reloads the controls through the
' DataBinder and asks BusinessLogic to reapply permissions and state. IsInitialised stays False
' from Initialise until ShowScreen finishes, and the DataBinder reads it to decide whether to
' blank the controls and take the record ID from SpawnParameters. Any failure during set-up or
' refresh is recorded through SetAbortAndClose and passed to MainForm as a critical screen error.
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Settings
Imports ZALRONOR.Common.DAL
Imports ZALRONOR.Common.Structures
Imports ZALRONOR.Common.Helpers

Namespace RemoteServer.Editor
Public Class Configuration
	Inherits RalnoRo.WinForms.Base.Configuration

#Region "Private Properties"
	Private _view As View
	Private _dataBinder As DataBinder
	Private _businessLogic As BusinessLogic
	Private _controller As Controller
#End Region

#Region "Public Properties"

	Public Property IsInitialised As Boolean = False
	Public Property SpawnParameters As SpawnParameters
	Friend Property IsCloseOnSave As Boolean = True
	Friend Property IsResetOnSave As Boolean = False

#End Region

#Region "Friend Properties"

	Friend Overloads ReadOnly Property Screen As Object
		Get
			Return DialogForm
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

	Friend Overloads ReadOnly Property Fields As Fields
		Get
			Return _fields
		End Get
	End Property

#End Region

#Region "Public Methods"

	Public Overloads Overrides Sub Initialise(ByVal spawnParameters As ISpawnParameters)
		Me.SpawnParameters = spawnParameters
		' Reset so that the first Refresh after this call treats the screen as a fresh load rather
		' than a refresh of edited data.
		IsInitialised = False
		' Clear any original errors
		ClearAbortAndClose()
		' Set the default pre-defined dialog dimensions
		DialogWidth = 620
		DialogHeight = 632
		ScreenTitle = "Remote Server"

		Try
			' Create only ONE instance of the LAYOUT
			If _fields Is Nothing Then
				_fields = New Fields(Me)
			End If

			If _dataBinder Is Nothing Then
				_dataBinder = New DataBinder(Me)
			End If

			If _businessLogic Is Nothing Then
				_businessLogic = New BusinessLogic(Me)
			End If

			' The Controller must come after Fields and BusinessLogic because its constructor
			' attaches BusinessLogic handlers to Fields controls; each object is created only when
			' missing, so calling Initialise again does not attach those handlers a second time.
			If _controller Is Nothing Then
				_controller = New Controller(Me)
			End If

			If _view Is Nothing Then
				_view = New View(Me)
			End If

		Catch ex As ScreenDataException
			' ScreenDataException carries its own error type, parameter text and user message;
			' anything else is recorded as an unhandled screen error with its stack trace.
			SetAbortAndClose(ex.ErrorType,
							 ex.Message,
							 ex.ParameterText,
							 ex.UserErrorMessage)
		Catch ex As Exception
			SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError,
							 ex.Message,
							 ex.StackTrace)
		Finally
			' This runs on success too, so an abort flag set by either catch hands the screen to
			' MainForm's critical-error path, while flags from before this call were cleared by
			' ClearAbortAndClose above.
			If (IsAbortAndClose) Then
				MainForm.ScreenCriticalError(Me)
			End If
		End Try

	End Sub

	Public Overloads Overrides Sub ApplyInitialPermissions()

		' Each editable control and its label get their permission applied, plus the Save button.
		With Fields
			' Apply control permissions at start up
			.AdminNameTextBox.ControlPermissions.ApplyPermissionType()
			.AdminNameTextBox_Label.ControlPermissions.ApplyPermissionType()
			.DisplayNameTextBox.ControlPermissions.ApplyPermissionType()
			.DisplayNameTextBox_Label.ControlPermissions.ApplyPermissionType()
			.EmailSignatureTextBox.ControlPermissions.ApplyPermissionType()
			.EmailSignatureTextBox_Label.ControlPermissions.ApplyPermissionType()
			.IsSecureCheckBox.ControlPermissions.ApplyPermissionType()
			.IsSecureCheckBox_Label.ControlPermissions.ApplyPermissionType()
			.LoginPasswordTextBox.ControlPermissions.ApplyPermissionType()
			.LoginPasswordTextBox_Label.ControlPermissions.ApplyPermissionType()
			.PortTextBox.ControlPermissions.ApplyPermissionType()
			.PortTextBox_Label.ControlPermissions.ApplyPermissionType()
			.RootFolderTextBox.ControlPermissions.ApplyPermissionType()
			.RootFolderTextBox_Label.ControlPermissions.ApplyPermissionType()
			.ServerNameTextBox.ControlPermissions.ApplyPermissionType()
			.ServerNameTextBox_Label.ControlPermissions.ApplyPermissionType()
			.ServerTypeIDComboBox.ControlPermissions.ApplyPermissionType()
			.ServerTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
			.UNCFolderTextBox.ControlPermissions.ApplyPermissionType()
			.UNCFolderTextBox_Label.ControlPermissions.ApplyPermissionType()
			.UserNameTextBox.ControlPermissions.ApplyPermissionType()
			.UserNameTextBox_Label.ControlPermissions.ApplyPermissionType()
			.MainSaveButton.ControlPermissions.ApplyPermissionType()
		End With

	End Sub

	Public Overloads Overrides Sub ShowScreen()

		' Important we suppress events here because refreshing our datasource could result in CHANGE events
		' i.e. between SelectedIndexChanged events, the state of the list box could change, turning the Save button on. 
		WFSV.IsSuppressEvents = True
		' Clear screen data to force a reload
		SCREENDATA.CacheItem = Nothing
		SCREENDATA.ServerTypeIDComboBox_CACHEITEM = Nothing
		WFSV.IsSuppressEvents = False
		' Refresh screen controls with initial screen data
		Refresh()
		' Initialise Default/Cancel buttons
		DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
		DialogForm.CancelButton = Fields.MainCancelButton.ButtonControl
		' Set initial values for all the controls
		DataBinder.SetControlInitialValues()
		' Set last so that the Refresh above still runs as a first load, blanking the controls and
		' reading the ID from SpawnParameters.
		IsInitialised = True

	End Sub

	Public Overloads Overrides Sub Refresh()

		Try
			' Controls are reloaded unless the screen is initialised, not dirty and SCREENDATA
			' reports valid; for example the Refresh called from ShowScreen sees IsInitialised
			' False and so always reloads.
			If Not (IsInitialised AndAlso Not _dataBinder.IsDirty) OrElse
					Not SCREENDATA.IsValid() Then
				_dataBinder.RefreshControls()
			End If

			IsContentShowing = True

			_businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Refresh)
			' The subtitle follows the server name text box, so it is blank for a new record.
			Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle()
			_businessLogic.RefreshState()
			SelectInitialControl()

			If (RENNONOR.IsRefreshMenuCount) Then
				MainForm.RefreshMenuItems()
			End If

		Catch ex As ScreenDataException
			SetAbortAndClose(ex.ErrorType,
							 ex.Message,
							 ex.ParameterText,
							 ex.UserErrorMessage)
		Catch ex As Exception
			SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError,
							 ex.Message,
							 ex.StackTrace)
		Finally
			If (IsAbortAndClose) Then
				MainForm.ScreenCriticalError(Me)
			End If
		End Try

	End Sub

	Public Overloads Overrides Function GetScreenView() As LayoutPanel
		Return _view.CreateScreen()
	End Function

#Region "Events"

	Public Overloads Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)
		_businessLogic.KeyDown(key)
	End Sub

	Public Overrides Sub SelectInitialControl()
		' Falls back to the first tab-stop control of the dialog when no initial control is set.
		If (Not InitialControl Is Nothing) Then
			InitialControl.Focus()
			InitialControl.Select()
		Else
			SelectFirstControl()
		End If
	End Sub

	Friend Sub SelectNextControl(currentControl As Windows.Forms.Control, isForward As Boolean)
		' Screen returns DialogForm typed as Object, so this call is late bound; it moves among
		' tab stops, including nested containers, and wraps at the end.
		CType(Screen, Object).SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
	End Sub

	Friend Sub SelectFirstControl()
		' Starting from the form itself with wrap on selects its first tab-stop control.
		CType(Screen, Object).SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
	End Sub

#End Region

#End Region

End Class
End Namespace
