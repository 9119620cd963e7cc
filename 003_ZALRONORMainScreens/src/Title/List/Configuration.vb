Imports ZALRONOR.Common
Imports ZALRONOR.Common.Structures
Imports ZALRONOR.Common.DAL.Silos
Imports ZALRONOR.Common.Helpers
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Extensions

Namespace Title.List

	Public Class Configuration
		Inherits RalnoRo.WinForms.Base.Configuration


#Region " Private Variables "

		'Views are the main reactionary components that operate in response to changes in the state of the 
		'configuration (model).
		Private _view As View

		'Responsible for binding all of the fields on the screen to the backing datasource.
		Private _dataBinder As DataBinder

		'In a pure MVC application, the business logic should remain stateless, and only operate on the configuration model. 
		'In order for a model to be possess testing support, RalnoRo uses this same method, but applied to the WinForms domain. 
		'State changes to the configuration are controlled by invoking one of its BusinessLogic instance's public methods directly. 
		'If debugging is required in order to determine which operations are provoking the change, simply add a breakpoint to the method 
		'and inspect the stack frame to analyze the chain of events.
		Private _businessLogic As BusinessLogic

		'The controller's job is to wire up the screen's control events to the business logic.
		Private _controller As Controller

#End Region

#Region " Constructors "

		Sub New()
			MyBase.New()
			IsInitialised = False
		End Sub

#End Region

#Region " Properties "

		Public Property IsInitialised As Boolean

		Property SpawnParameters As SpawnParameters

		Friend ReadOnly Property Screen() As Object
			Get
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

		Friend ReadOnly Property Fields As Fields
			Get
				Return _fields
			End Get
		End Property

#End Region

#Region " Initialise "

		''' <summary>
		''' Performs an initialisation by instantiating the UI Manager components, spawning the screen, allowing the view to raise, and updating the component
		''' configurations (model).
		''' Initialisations are performed when a screen is spawned, and the UIManager has reusable state (usually the result cache), that is a reuse of 
		''' the screen configuration instance.
		''' </summary>

		Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)

			Me.SpawnParameters = spawnParameters
			IsInitialised = False
			' Clears any abort left from an earlier spawn. Otherwise the Finally block would
			' report a critical error even when this initialisation succeeds.
			ClearAbortAndClose()
			ScreenTitle = "Titles"

			Try
				' Components are created on the first Initialise only and reused on later spawns.
				' This keeps the Controller from adding the same event handlers again.
				If _fields Is Nothing Then
					' The fields collection hooks up references to controls for the purposes of code development familiarity.
					_fields = New Fields(Me)
				End If

				If _dataBinder Is Nothing Then
					' In a pure MVC application, the business logic should remain stateless, and only operate on the configuration model. 
					' Since the model can change from initialisation to initialisation, it is passed as a parameter to the business logic on initialisation. 
					' To improve developer familiarity, and to allow models to be used in hosting conditions, the model is exposed as the configuration class, 
					' as a partially extensible class. This not only allows for a more familiar syntax (no passing of models between methods of the same logical 
					' component, but allows the model to be used in multiple hosting environments.
					' The added benefit of exposing the model as part of the configuration is that it promotes a development pattern that is TDD compliant.
					_dataBinder = New DataBinder(Me)
				End If

				If _businessLogic Is Nothing Then
					' The businesslogic is exposed as a partially extensible class.
					_businessLogic = New BusinessLogic(Me)
				End If

				' The Controller must come after Fields and BusinessLogic, because its constructor
				' attaches handlers from one to the other.
				If _controller Is Nothing Then
					' The controller defines the event wire-up to the business logic.
					' It is exposed as a partially extensible class.
					_controller = New Controller(Me)
				End If

				If _view Is Nothing Then
					' The view is responsible only for reacting to state changes on the configuration (model). In addition, it defines the default focus behaviour.
					' It is exposed as a partially extensible class. Custom content may be added in the partial class.
					_view = New View(Me)
				End If

				' Refresh picks what to load from SelectedTab, so a tab must be selected before
				' the screen is shown.
				Fields.Tabs.SelectDefaultTab(True)

				' Initialise may only be called when the screen is spawned.
				_view.Initialise()

			Catch ex As ZALRONOR.Common.Structures.ScreenDataException
				SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				SetAbortAndClose(46, ex.Message, ex.StackTrace)
			Finally
				' This runs after either Catch, so both kinds of failure end in the critical error
				' handling.
				If IsAbortAndClose Then
					MainForm.ScreenCriticalError(Me)
				End If
			End Try

		End Sub

#End Region

#Region " ApplyInitialPermissions "

		''' <summary>
		''' Applies permissions to all of the screen's controls. This should be done
		''' when a screen is instantiated.
		''' </summary>

		Public Overrides Sub ApplyInitialPermissions()
			With Me.Fields

				.GridTab.ControlPermissions.ApplyPermissionType()
				.GridSaveButton.ControlPermissions.ApplyPermissionType()

			End With
		End Sub

#End Region

#Region " ShowScreen "

		''' <summary>
		''' Clears all of the screen's controls and refreshes the screen.
		''' </summary>

		Public Overrides Sub ShowScreen()

			' Drawing is resumed inside Refresh on its success path.
			Fields.Tabs.SuspendDrawing()

			'Between screen spawns, always clear all of the controls.
			WFSV.IsSuppressEvents = True

			' Drops the previous spawn's table. Refresh_Grid loads a new one from the data layer.
			Grid_DATA.CacheItem = Nothing
			Fields.Grid.Clear()

			WFSV.IsSuppressEvents = False

			Refresh()

			IsInitialised = True

		End Sub

#End Region

#Region " Refresh "

		''' <summary>
		''' Assigns values to the screen fields. This is a high-order method, and
		''' therefore should only call:
		''' 
		''' Cache Classes
		''' Business Logic Classes
		''' Methods within this class that begin with
		''' 
		''' PopulateControl_ and
		''' if data has already been retrieved by the screen's cache class. 
		''' 
		''' If an Exception is thrown by this method, do not
		''' exit the method prematurely as other screen components may rely on the
		''' Cache data to be populated.
		''' </summary>

		Public Overrides Sub Refresh()

			Try
				Fields.Tabs.SuspendDrawing()

				IsContentShowing = True

				' Only the "Grid" tab loads data. Any other selected tab still gets the initial
				' control focus and the menu refresh below.
				Select Case Fields.Tabs.SelectedTab

					Case "Grid"
						If IsContentShowing Then
							_businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
						End If

						_businessLogic.Grid_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Refresh)
				End Select


				SelectInitialControl()

				If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

				Fields.Tabs.ResumeDrawing()

			Catch ex As ZALRONOR.Common.Structures.ScreenDataException
				SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				SetAbortAndClose(46, ex.Message, ex.StackTrace)
			Finally
				' On abort, both dirty flags are cleared and permissions are reapplied before the
				' critical error is raised. This leaves no pending-save state on the screen.
				With Me
					If .IsAbortAndClose Then
						.DataBinder.IsDirty = False
						.Fields.Grid.IsDirty = False
						.BusinessLogic.Grid_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Refresh)

						MainForm.ScreenCriticalError(Me)
					End If
				End With

			End Try

		End Sub

#End Region

#Region " GetScreenView "

		''' <summary>
		''' Obtains the screen layout definition. By convention, this is the second
		''' method called by a PanelManager instance.
		''' </summary>

		Public Overrides Function GetScreenView() As LayoutPanel
			Return _view.CreateScreen
		End Function

#End Region

#Region " KeyDown "

		''' <summary>
		''' Same as the WinForm event, but processed regardless of the control's Enabled or Visibility state.
		''' </summary>

		Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)

			_businessLogic.KeyDown(key)
		End Sub

#End Region

		Public Overrides Sub SelectNext()
			' These can be called before Initialise has created Fields, so both references are
			' checked.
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

			End If
		End Sub

		Friend Sub SelectNextControl(currentControl As System.Windows.Forms.Control, _
		 isForward As Boolean)

			' Screen is typed Object, so SelectNextControl is resolved at run time. A panel
			' without that method fails only when this line runs.
			With Screen

				.SelectNextControl(ctl:=currentControl, _
					forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
			End With
		End Sub

	End Class

End Namespace
