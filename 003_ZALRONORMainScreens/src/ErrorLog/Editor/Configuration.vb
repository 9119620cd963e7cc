' Configures the error-log editor dialog by setting its size and title, lazily creating the
' Fields, DataBinder, BusinessLogic, Controller and View helpers, and applying permissions to the
' editor's controls. Each of those helpers receives this configuration object when it is created.
' The expected order is Initialise, then ShowScreen, which calls Refresh while IsInitialised is
' still False and so forces the data binder to reload the controls. Initialise and Refresh catch
' exceptions, record them with SetAbortAndClose, and report a critical error to the main form
' whenever the abort flag ends up set. Keyboard input is forwarded to the business logic, and the
' screen layout comes from the View.
Imports ZALRONOR.Common
Imports ZALRONOR.Common.Helpers
Imports RalnoRo.WinForms.Settings

Namespace ErrorLog.Editor
	''' <summary>
	''' File Generated on 11/07/2023
	''' </summary>
	Public Class Configuration
		Inherits RalnoRo.WinForms.Base.Configuration

		''' <summary>
		''' Helpers are created once in Initialise and reused on later calls.
		''' </summary>
		Private _view As View
		Private _dataBinder As DataBinder
		Private _businessLogic As BusinessLogic
		Private _controller As Controller


		''' <summary>
		''' Defaults are: not yet initialised, close the dialog after save, and do not reset it.
		''' </summary>
		Sub New()
			IsInitialised = False
			IsCloseOnSave = True
			IsResetOnSave = False
		End Sub

		''' <summary>
		''' Screen Member
		''' </summary>
		Public Property IsInitialised As Boolean

		''' <summary>
		''' Screen Member
		''' </summary>
		Public Property SpawnParameters As SpawnParameters

		''' <summary>
		''' Screen Member
		''' </summary>
		Friend Property IsCloseOnSave As Boolean

		''' <summary>
		''' Screen Member
		''' </summary>
		Friend Property IsResetOnSave As Boolean

		''' <summary>
		''' Access to Screen
		''' </summary>
		Friend ReadOnly Property Screen
			Get
				' The dialog form doubles as the screen used for tab navigation.
				Return Me.DialogForm
			End Get
		End Property

		''' <summary>
		''' Acess to BusinessLogic
		''' </summary>
		Friend ReadOnly Property BusinessLogic As BusinessLogic
			Get
				Return _businessLogic
			End Get
		End Property

		''' <summary>
		''' Acess to DataBinder
		''' </summary>
		Friend ReadOnly Property DataBinder As DataBinder
			Get
				Return _dataBinder
			End Get
		End Property

		''' <summary>
		''' Acess to Fields
		''' </summary>
		Friend ReadOnly Property Fields As Fields
			Get
				Return _fields
			End Get
		End Property

		''' <summary>
		''' Configures Members and Shared Classes after New and before ShowScreen
		''' </summary>
		Public Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

			Me.SpawnParameters = spawnParameters
			' IsInitialised goes back to False so the next ShowScreen forces a full control
			' refresh.
			Me.IsInitialised = False

			' Clears any earlier abort so the Finally check reflects only this call.
			Me.ClearAbortAndClose()

			Me.DialogWidth = 620
			Me.DialogHeight = 719
			Me.ScreenTitle = "Error Log"

			Try
				' Each helper is created only when missing, so calling Initialise again keeps the
				' existing instances and their state.
				If _fields Is Nothing Then
					_fields = New Fields(Me)
				End If

				If _dataBinder Is Nothing Then
					_dataBinder = New DataBinder(Me)
				End If

				If _businessLogic Is Nothing Then
					_businessLogic = New BusinessLogic(Me)
				End If

				If _controller Is Nothing Then
					_controller = New Controller(Me)
				End If

				If _view Is Nothing Then
					_view = New View(Me)
				End If
			Catch ex1 As Structures.ScreenDataException
				' Screen data errors keep their own error type and user message, while any other
				' exception is logged as an unhandled screen error with its stack trace.
				Me.SetAbortAndClose(ex1.ErrorType, ex1.Message, ex1.ParameterText, ex1.UserErrorMessage)
			Catch ex As Exception
				Me.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
			Finally
				' This runs whether or not an exception occurred, but reports only when an abort
				' was recorded.
				If Me.IsAbortAndClose Then
					MainForm.ScreenCriticalError(Me, , "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\ErrorLog\ErrorLog.Editor\Configuration.vb", "Initialise")
				End If
			End Try

		End Sub

		''' <summary>
		''' Sets Initial Control Permissions
		''' </summary>
		Public Overrides Sub ApplyInitialPermissions()
			' Ten controls and their labels each apply their own permission type; the main cancel
			' button is not among them.
			With Me.Fields
				.ErrorDateTimeTextBox.ControlPermissions.ApplyPermissionType()
				.ErrorDateTimeTextBox_Label.ControlPermissions.ApplyPermissionType()
				.ErrorNoTextBox.ControlPermissions.ApplyPermissionType()
				.ErrorNoTextBox_Label.ControlPermissions.ApplyPermissionType()
				.ErrorTextTextBox.ControlPermissions.ApplyPermissionType()
				.ErrorTextTextBox_Label.ControlPermissions.ApplyPermissionType()
				.ErrorTypeNameTextBox.ControlPermissions.ApplyPermissionType()
				.ErrorTypeNameTextBox_Label.ControlPermissions.ApplyPermissionType()
				.EventNameTextBox.ControlPermissions.ApplyPermissionType()
				.EventNameTextBox_Label.ControlPermissions.ApplyPermissionType()
				.ExecutionTimeTextBox.ControlPermissions.ApplyPermissionType()
				.ExecutionTimeTextBox_Label.ControlPermissions.ApplyPermissionType()
				.FullUserNameTextBox.ControlPermissions.ApplyPermissionType()
				.FullUserNameTextBox_Label.ControlPermissions.ApplyPermissionType()
				.FullVersionNoTextBox.ControlPermissions.ApplyPermissionType()
				.FullVersionNoTextBox_Label.ControlPermissions.ApplyPermissionType()
				.IsErrorCheckBox.ControlPermissions.ApplyPermissionType()
				.IsErrorCheckBox_Label.ControlPermissions.ApplyPermissionType()
				.ParameterTextTextBox.ControlPermissions.ApplyPermissionType()
				.ParameterTextTextBox_Label.ControlPermissions.ApplyPermissionType()
			End With
		End Sub
		''' <summary>
		''' Shows the screen
		''' </summary>
		Public Overrides Sub ShowScreen()
			' Events are suppressed only while the cached item is cleared.
			WFSV.IsSuppressEvents = True
			SCREENDATA.CacheItem = Nothing
			WFSV.IsSuppressEvents = False
			' Refresh runs before IsInitialised becomes True, so the first show always reloads the
			' controls.
			Me.Refresh()
			' Mapping the cancel button lets the Escape key trigger it.
			Me.DialogForm.CancelButton = Me.Fields.MainCancelButton.ButtonControl
			Me.DataBinder.SetControlInitialValues()
			' This is set last, so later Refresh calls reload only when data is dirty or the
			' screen data is invalid.
			Me.IsInitialised = True
		End Sub

		''' <summary>
		''' Resets the screen
		''' </summary>
		Public Overrides Sub Refresh()

			Try
				' Any one of the three conditions forces RefreshControls. For example, once the
				' screen is initialised, with no unsaved changes and valid screen data, the reload
				' is skipped and only focus selection and the menu refresh run.
				If (Not Me.IsInitialised OrElse Me._dataBinder.IsDirty) OrElse Not SCREENDATA.IsValid Then
					Me._dataBinder.RefreshControls()
				End If
				Me.IsContentShowing = True
				Me.SelectInitialControl()
				If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()
			Catch ex1 As Structures.ScreenDataException
				Me.SetAbortAndClose(ex1.ErrorType, ex1.Message, ex1.ParameterText, ex1.UserErrorMessage)
			Catch ex As Exception
				Me.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
			Finally
				If Me.IsAbortAndClose Then
					MainForm.ScreenCriticalError(Me, , "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\ErrorLog\ErrorLog.Editor\Configuration.vb", "Refresh")
				End If
			End Try

		End Sub

		''' <summary>
		''' Returns the screen view
		''' </summary>
		Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
			' _view is created in Initialise, so this must run after it.
			Return _view.CreateScreen()
		End Function

		Public Overrides Sub KeyDown(key As KeyEventArgs)
			' Delegates to BusinessLogic, which handles F11 and Alt+C.
			_businessLogic.KeyDown(key)
		End Sub

		Public Overrides Sub SelectInitialControl()

			' With no initial control set, nothing receives focus.
			If Me.InitialControl IsNot Nothing Then
				Me.InitialControl.Focus()
				Me.InitialControl.Select()
			Else
			End If
		End Sub

		Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)

			' Moves focus among tab-stop controls, including nested ones, wrapping past the last
			' or first control.
			Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)

		End Sub

	End Class
End Namespace
