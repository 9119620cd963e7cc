Imports ZALRONOR.Common
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Structures
Imports RalnoRo.WinForms.Extensions
Imports RalnoRo.WinForms.Layout.Panels
Imports ZALRONOR.Main.Screens.ProductOption.Editor
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Interfaces

Namespace ProductOption.Editor
	''' <summary>
	''' Editor dialog for one product option. It creates and holds the screen's Fields, DataBinder,
	''' BusinessLogic, Controller and View.
	''' </summary>
	Public Class Configuration
		Inherits RalnoRo.WinForms.Base.Configuration

		Private _view As View
		Private _dataBinder As DataBinder
		Private _businessLogic As BusinessLogic
		Private _controller As Controller

		Public Property IsInitialised As Boolean = False
		Public Property SpawnParameters As SpawnParameters
		Friend Property IsCloseOnSave As Boolean = True
		Friend Property IsResetOnSave As Boolean = False

		''' <summary>
		''' The Initialise method creates the screen object in memory (not in the actual GUI, only in the computer memory).
		''' </summary>
		''' <remarks>
		''' This method should:
		''' <list type="bullet">
		''' <item>set the object to its initial state</item>
		''' <item>set any default values.</item>
		''' <item>create any instances that needs to be created for the lifetime of the object.</item>
		''' <item>set any variables or properties that are to be set when the object is first initialised and never set again while the object remains instantiated.</item>
		''' </list>
		''' </remarks>
		Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)
			Me.SpawnParameters = spawnParameters

			' Cleared so the first Refresh always reloads the controls and RefreshControls resets
			' every field.
			IsInitialised = False
			ClearAbortAndClose()

			'Setting any properties for the Dialog sheet:
			DialogWidth = 620
			DialogHeight = 226
			ScreenTitle = "Add Product Option"

			Try

				'Create the objects for the Business and Data layers of the screen:
				If _fields Is Nothing Then _fields = New Fields(Me)
				' Each object is created only when missing, so a repeated Initialise keeps the
				' existing instances.
				If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
				If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
				' Controller must follow Fields and BusinessLogic, because its constructor
				' attaches handlers from one to the other.
				If _controller Is Nothing Then _controller = New Controller(Me)

				'Create the visual objects last: (View after the others)
				If _view Is Nothing Then _view = New View(Me)

			Catch ex As ScreenDataException
				Me.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				' Any failure that is not a ScreenDataException is reported with code 19, and the
				' stack trace is passed as the parameter text.
				Me.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
			Finally
				' Runs after either catch, but reports only when a failure set the abort flag.
				If IsAbortAndClose Then
					MainForm.ScreenCriticalError(
						Me, Nothing,
						"C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\ProductOption\ProductOption.Editor\" & "Configuration.vb",
						"Initialise")
				End If
			End Try
		End Sub

		Public Overrides Sub ApplyInitialPermissions()
			'Apply the current initial permissions of this screens Controls:
			With Fields
				.ProductOptionNameTextBox.ControlPermissions.ApplyPermissionType()
				.ProductOptionNameTextBox_Label.ControlPermissions.ApplyPermissionType()

				.MainSaveButton.ControlPermissions.ApplyPermissionType()
			End With
		End Sub

		''' <summary>
		''' The ShowScreen method is called after Refresh was successful, to set values that would be lost in the Refresh Function.
		''' </summary>
		''' <remarks>
		''' This method should:
		''' <list type="bullet">
		''' <item>Set any properties that might cause events to be fired (such as SelectedValue on a Combo Box/Drop Down)</item>
		''' <item>Set the form Accept and Cancel keys (if required)</item>
		''' <item>Set the first interactive control to be focused when the screen is first shown</item>
		''' </list>
		''' </remarks>
		Public Overrides Sub ShowScreen()
			'Set screen data to be empty as some events cause screen data to be set
			SCREENDATA.CacheItem = Nothing
			'DO we have a need to refresh
			Refresh()

			SelectInitialControl()

			DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
			DialogForm.CancelButton = Fields.MainCancelButton.ButtonControl

			_dataBinder.SetControlInitialValues()

			' Set only after the first Refresh, so that Refresh clears the fields and fills the
			' defaults.
			IsInitialised = True
		End Sub

		Public Overrides Sub Refresh()
			Try
				' Controls are reloaded unless the screen is initialised, has no unsaved edits and
				' still has a valid cache. IsValid runs only when the first two hold, and it may
				' clear CacheItem.
				If Not (IsInitialised AndAlso Not _dataBinder.IsDirty AndAlso SCREENDATA.IsValid) Then
					_dataBinder.RefreshControls()
					IsContentShowing = True
				End If

				' Permissions and state are refreshed on every call, even when the controls are
				' not reloaded.
				_businessLogic.Main_RefreshControlPermissions(0)

				Fields.HeaderPanelSubTitleLabel.Caption = _dataBinder.GetScreenSubTitle()

				_businessLogic.RefreshState()

				SelectInitialControl()

				If RENNONOR.IsRefreshMenuCount Then
					MainForm.RefreshMenuItems()
				End If
			Catch ex As ScreenDataException
				Me.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				Me.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
			Finally
				If IsAbortAndClose Then
					MainForm.ScreenCriticalError(
						Me, Nothing,
						"C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\ProductOption\ProductOption.Editor\" & "Configuration.vb",
						"Refresh")
				End If
			End Try
		End Sub

		Public Overrides Function GetScreenView() As LayoutPanel
			Return _view.CreateScreen()
		End Function

		Public Overrides Sub KeyDown(key As KeyEventArgs)
			_businessLogic.KeyDown(key)
		End Sub

		Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
			Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
		End Sub

		Friend Sub SelectFirstControl()
			Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
		End Sub

		''' <summary>
		''' Returned as Object, so the SelectNextControl calls made on it are late bound.
		''' </summary>
		Friend ReadOnly Property Screen As Object
			Get
				Return DialogForm
			End Get
		End Property

		Friend ReadOnly Property Fields As Fields
			Get
				Return _fields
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

		''' <summary>
		''' Falls back to the first tab-stop control when no InitialControl is set.
		''' </summary>
		Public Overrides Sub SelectInitialControl()
			If Not InitialControl Is Nothing Then
				InitialControl.Focus()
				InitialControl.Select()
			Else
				SelectFirstControl()
			End If
		End Sub
	End Class
End Namespace
