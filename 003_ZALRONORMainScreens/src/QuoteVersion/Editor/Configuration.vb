' Sets up the "Create New Version" dialog and routes its lifecycle to the collaborating objects.
' Initialise creates the fields, data binder, business logic, controller and view in that order.
' The controller's constructor wires field events to business-logic handlers, so it must come
' after both. Any failure during setup or refresh is recorded with SetAbortAndClose and reported
' through MainForm.ScreenCriticalError. ShowScreen clears cached screen data, refreshes, records
' the initial control values and only then sets IsInitialised, which the data binder reads to
' decide whether to reset the fields.
Imports ZALRONOR.Common
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Structures
Imports ZALRONOR.Main.Controls
Imports ZALRONOR.Main.Screens.QuoteVersion.Editor
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Settings

Namespace QuoteVersion.Editor
	
	Public Class Configuration 
		Inherits RalnoRo.WinForms.Base.Configuration

#Region " Initialisation "

		''' <summary>
		''' Each collaborator is created only if still Nothing, so calling Initialise again reuses
		''' the existing instances.
		''' </summary>
		Private _view As View
		Private _dataBinder As DataBinder
		Private _businessLogic As BusinessLogic
		Private _controller As Controller

		''' <summary>
		''' Stays False until ShowScreen finishes. While it is False, Refresh always rebinds and
		''' RefreshControls resets the fields from the spawn parameters.
		''' </summary>
		Public Property IsInitialised As Boolean = False
		Public Overloads Property SpawnParameters As SpawnParameters
		Friend Property IsCloseOnSave As Boolean = True
		Friend Property IsResetOnSave As Boolean = False

		Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)
			Me.SpawnParameters = CType(spawnParameters, SpawnParameters)
			IsInitialised = False
			' Clears any earlier abort, so the Finally check below reacts only to failures raised
			' in this Try block.
			ClearAbortAndClose()

			DialogWidth = 620
			DialogHeight = 255
			ScreenTitle = "Create New Version"

			Try
				' Fields comes first because every later constructor receives Me and may reach the
				' fields. View is created last.
				If _fields Is Nothing Then _fields = New Fields(Me)
				If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
				If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
				If _controller Is Nothing Then _controller = New Controller(Me)
				If _view Is Nothing Then _view = New View(Me)
			Catch ex As ScreenDataException
				SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex)
			Catch ex As Exception
				SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex)
			Finally
				If IsAbortAndClose Then
					MainForm.ScreenCriticalError(Me)
				End If
			End Try
		End Sub
  
		''' <summary>
		''' Permissions are applied to the quote-by combo, the date picker, their labels and the
		''' save button; the cancel button is not included.
		''' </summary>
		Public Overrides Sub ApplyInitialPermissions()
			With Fields
				.QuoteByUIDComboBox.ControlPermissions.ApplyPermissionType()
				.QuoteByUIDComboBox_Label.ControlPermissions.ApplyPermissionType()
				.QuoteDateDatePicker.ControlPermissions.ApplyPermissionType()
				.QuoteDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
				.MainSaveButton.ControlPermissions.ApplyPermissionType()
			End With
		End Sub

#End Region


#Region " Properties "

		''' <summary>
		''' Typed Object, so the SelectNextControl calls on it below are resolved late-bound at run
		''' time.
		''' </summary>
		Friend ReadOnly Property Screen As Object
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

		Friend ReadOnly Property Fields As Fields
			Get
				' _fields is declared on the base class and is cast to this editor's Fields type.
				Return CType(_fields, Fields)
			End Get
		End Property

#End Region


#Region " Base Overrides "

		Public Overrides Sub ShowScreen()
			' Events are suppressed so that clearing the cached data does not fire the field
			' handlers.
			WFSV.IsSuppressEvents = True
			SCREENDATA.CacheItem = Nothing
			SCREENDATA.QuoteByUIDComboBox_CACHEITEM = Nothing
			WFSV.IsSuppressEvents = False

			' IsInitialised is still False here, so Refresh always runs RefreshControls, which
			' loads the quote named in the spawn parameters.
			Me.Refresh()

			'Set the default save and cancel buttons
			If TypeOf DialogForm Is Form AndAlso Fields IsNot Nothing Then
				' Enter triggers save and Escape triggers cancel.
				CType(DialogForm, Form).AcceptButton = Fields.MainSaveButton.ButtonControl
				CType(DialogForm, Form).CancelButton = Fields.MainCancelButton.ButtonControl

			End If

			' Runs after the refresh, so the date baseline is the loaded value that Main_PreSave
			' compares against.
			DataBinder.SetControlInitialValues()
			IsInitialised = True
		End Sub

		Public Overrides Sub Refresh()
			Try
				' Rebinds when the screen is not yet initialised, when the binder is dirty, or
				' when SCREENDATA is invalid. For example, after ShowScreen with IsDirty False and
				' valid data, rebinding is skipped but permissions, state and focus are still
				' refreshed.
				If Not (IsInitialised AndAlso Not _dataBinder.IsDirty) OrElse Not SCREENDATA.IsValid Then
					_dataBinder.RefreshControls()    'Common to both row add and select/edit
				End If

				IsContentShowing = True

				_businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Refresh)
				_businessLogic.RefreshState()

				SelectInitialControl()

				If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()
			Catch ex As ScreenDataException
				SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex)
			Catch ex As Exception
				SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex)
			Finally
				If IsAbortAndClose Then
					MainForm.ScreenCriticalError(Me)
				End If
			End Try
		End Sub

		Public Overrides Function GetScreenView() As LayoutPanel
			Return _view.CreateScreen()
		End Function

		Public Overrides Sub KeyDown(key As KeyEventArgs)
			_businessLogic.KeyDown(key)
		End Sub

		Public Overrides Sub SelectInitialControl()
			' Falls back to the first tab stop on the screen when no initial control is set.
			If InitialControl IsNot Nothing Then
				InitialControl.Focus()
				InitialControl.Select()
			Else
				SelectFirstControl()
			End If
		End Sub

		Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
			' Moves among tab-stop controls, including those in nested containers, and wraps from
			' the last control back to the first.
			Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
		End Sub

		Friend Sub SelectFirstControl()
			' Passing the screen itself as the starting control selects its first tab stop.
			Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
		End Sub

#End Region

	End Class

End Namespace
