Option Explicit On
Option Infer Off

#Region " Imports "

Imports ZALRONOR.Common
Imports ZALRONOR.Common.Helpers

Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Interfaces

#End Region

Namespace ProductSelection_CreateFromJob.Editor
	''' <summary>
	''' Add is set when no product exists yet, Edit once a ProductID is held.
	''' </summary>
	Public Structure State
		Public Sub New(ByVal Add As Boolean, ByVal Edit As Boolean)
			Me.Add = Add
			Me.Edit = Edit
		End Sub
		Public ReadOnly Property Add As Boolean
		Public ReadOnly Property Edit As Boolean
	End Structure

	''' <summary>
	''' The Configuration object is a defined object for each screen, where we initialise
	''' all the details required for that to screen to run and function.
	''' </summary>
	Public Class Configuration
		Inherits RalnoRo.WinForms.Base.Configuration

#Region " Private Vars "

		Private _view As View
		Private _dataBinder As DataBinder
		Private _businessLogic As BusinessLogic
		Private _controller As Controller

#End Region

#Region " Constructors "
		Public Sub New()
			MyBase.New()
		End Sub

#End Region

#Region " Initialisation Properties and Methods "

		Public Property IsInitialised() As Boolean = False

		''' <summary>
		''' This contains the specific properties that your screen requires to pass data between the Calling screen
		''' and this screen.
		''' </summary>
		Public Property SpawnParameters() As SpawnParameters

		''' <summary>
		''' With these defaults a successful save closes the dialog; the refresh and reset branches
		''' in MainSaveButton_Click run only if these are changed.
		''' </summary>
		Friend Property IsCloseOnSave() As Boolean = True
		Friend Property IsResetOnSave() As Boolean = False

		''' <summary>
		''' Reference to the screen contained within this object
		''' </summary>
		Friend Overloads ReadOnly Property Screen() As Object
			Get
				' Typed as Object, so calls made through Screen are resolved at run time against
				' the dialog form.
				Return DialogForm
			End Get
		End Property

		''' <summary>Reference to the business logic within the config object</summary>
		Friend ReadOnly Property BusinessLogic() As BusinessLogic
			Get
				Return _businessLogic
			End Get
		End Property

		''' <summary>Reference to the databind logic within the config object</summary>
		Friend ReadOnly Property DataBinder() As DataBinder
			Get
				Return _dataBinder
			End Get
		End Property

		''' <summary>Reference to the fields within the config object</summary>
		Friend Overloads ReadOnly Property Fields() As Fields
			Get
				Return CType(_fields, Fields)
			End Get
		End Property

		''' <summary>
		''' Sets Screen Constraints and creates the screen's components
		''' </summary>
		Public Overrides Sub Initialise(ByVal spawnParameters As ISpawnParameters)
			' This cast is outside the Try, so spawn parameters of another type raise an exception
			' to the caller instead of abort-and-close.
			Me.SpawnParameters = CType(spawnParameters, ZALRONOR.Main.Screens.ProductSelection_CreateFromJob.Editor.SpawnParameters)
			IsInitialised = False

			' Clears any abort flag left from an earlier opening so this screen is not closed
			' straight away.
			ClearAbortAndClose()
			DialogWidth = 620
			DialogHeight = 284
			ScreenTitle = "Generate Product Kit from BOM"

			Try
				' Order matters: Fields and BusinessLogic must exist before the Controller
				' attaches handlers to them. Each part is created only once, and later Initialise
				' calls reuse it.
				If _fields Is Nothing Then _fields = New Fields(Me)
				If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
				If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
				If _controller Is Nothing Then _controller = New Controller(Me)
				If _view Is Nothing Then _view = New View(Me)

			Catch ex As Common.Structures.ScreenDataException
				SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
			Finally
				If (IsAbortAndClose) Then
					ZALRONOR.Main.MainForm.ScreenCriticalError(Me)
				End If
			End Try
		End Sub

		Public Overrides Sub ApplyInitialPermissions()
			With Fields
				.ClientIDComboBox.ControlPermissions.ApplyPermissionType()
				.ClientIDComboBox_Label.ControlPermissions.ApplyPermissionType()
				.EndClientIDComboBox.ControlPermissions.ApplyPermissionType()
				.EndClientIDComboBox_Label.ControlPermissions.ApplyPermissionType()
				.NewProductNameTextBox.ControlPermissions.ApplyPermissionType()
				.NewProductNameTextBox_Label.ControlPermissions.ApplyPermissionType()
				.MainSaveButton.ControlPermissions.ApplyPermissionType()

			End With
		End Sub
#End Region

#Region " Data Methods "

		Public Overrides Sub ShowScreen()
			' SCREENDATA is emptied so no client or end-client list from an earlier opening
			' survives into this one.
			WFSV.IsSuppressEvents = True
			' Clear Cached Items
			SCREENDATA.CacheItem = Nothing
			SCREENDATA.ClientIDComboBox_CACHEITEM = Nothing
			SCREENDATA.EndClientIDComboBox_CACHEITEM = Nothing
			WFSV.IsSuppressEvents = False

			Refresh()
			' Enter triggers Save and Escape triggers Cancel through the form's accept and cancel
			' buttons.
			DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
			DialogForm.CancelButton = Fields.MainCancelButton.ButtonControl
			DataBinder.SetControlInitialValues()
			' Set only after Refresh, so that Refresh treated the screen as new and cleared its
			' fields.
			IsInitialised = True
		End Sub

		''' <summary>
		''' Perform GET to ensure that data is current and fill combos etc with values
		''' Load any values into screen and setup databinder
		''' Apply Visibilty and Permissions according to values returned to screen
		''' </summary>
		''' <remarks>
		''' This is allowed to change _state FIELDS because this will be called AFTER
		''' the screen has been reset and initialised.
		''' </remarks>
		Public Overrides Sub Refresh()
			Try
				' Controls are reloaded unless the screen is initialised, clean and SCREENDATA is
				' valid. A first show or unsaved edits always reload, and reloading resets the
				' dirty flag.
				If IsInitialised AndAlso (Not _dataBinder.IsDirty) AndAlso SCREENDATA.IsValid() Then
				Else
					_dataBinder.RefreshControls()
				End If
				IsContentShowing = True
				_businessLogic.Main_RefreshControlPermissions(UserInteractionType.Refresh)
				_businessLogic.RefreshState()
				SelectInitialControl()

				If (RENNONOR.IsRefreshMenuCount) Then
					MainForm.RefreshMenuItems()
				End If

			Catch ex As Structures.ScreenDataException
				SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
			Finally
				If (IsAbortAndClose) Then
					MainForm.ScreenCriticalError(Me)
				End If
			End Try
		End Sub

		''' <summary>
		''' Returns the layout of the screen
		''' </summary>
		Public Overrides Function GetScreenView() As LayoutPanel
			Return _view.CreateScreen
		End Function

#End Region

#Region " Key Handler "

		Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)
			_businessLogic.KeyDown(key)
		End Sub
#End Region

#Region " Navigation "

		Public Overrides Sub SelectInitialControl()
			If InitialControl IsNot Nothing Then
				InitialControl.Focus()
				InitialControl.Select()
			Else
				SelectFirstControl()
			End If
		End Sub

		Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
			' Wraps at the ends, stops only on tab stops and enters nested containers.
			Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
		End Sub

		Friend Sub SelectFirstControl()
			Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
		End Sub

#End Region

	End Class
End Namespace
