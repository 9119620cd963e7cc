Imports ZALRONOR.Common
Imports ZALRONOR.Common.Structures

Namespace Quote.Selector
	''' <summary>
	''' One shared instance is passed to Fields, DataBinder, BusinessLogic, Controller and View, and
	''' they talk to each other through its properties.
	''' </summary>
	Public Class Configuration
		Inherits RalnoRo.WinForms.Base.Configuration

#Region " Private and Friend Fields "

		Private _view As View
		Private _dataBinder As DataBinder
		Private _businessLogic As BusinessLogic
		Private _controller As Controller

#End Region

#Region " Properties "

		Public Property IsInitialised As Boolean = False
		Public Property IsScreenTabFilterRefreshInProgress As Boolean = False
		Public Property MainTab_IsInitialised As Boolean = False
		Public Property IsDisplayOnLoad As Boolean = False
		Public Property SpawnParameters As SpawnParameters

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
				Return CType(MyBase.Fields, Fields)
			End Get
		End Property

		Friend ReadOnly Property View As View
			Get
				Return _view
			End Get
		End Property

#End Region

#Region " Base Overrides "

		''' <summary>
		''' The flags and abort state are reset on every call, but the component objects are created
		''' only the first time and reused afterwards.
		''' </summary>
		Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
			Me.SpawnParameters = CType(spawnParameters, SpawnParameters)

			IsInitialised = False
			MainTab_IsInitialised = False

			ClearAbortAndClose()

			DialogWidth = 620
			DialogHeight = 476
			ScreenTitle = "Select Quote"

			Try
				'first time creation 
				If _fields Is Nothing Then
					' The creation order matters. Controller's constructor subscribes Fields
					' events to BusinessLogic methods, so both must exist before it is built.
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

			Catch ex As ScreenDataException
				SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
			Finally
				If IsAbortAndClose Then
					MainForm.ScreenCriticalError(Me, Nothing)
				End If
			End Try

		End Sub

		''' <summary>
		''' Only the search box and the two buttons get their permissions here. The grid's
		''' permission is set at runtime in Refresh_Grid.
		''' </summary>
		Public Overrides Sub ApplyInitialPermissions()
			With Fields
				.SearchTextBox.ControlPermissions.ApplyPermissionType()
				.MainCancelButton.ControlPermissions.ApplyPermissionType()
				.MainClearButton.ControlPermissions.ApplyPermissionType()
			End With
		End Sub

		''' <summary>
		''' Cached results and grid rows are cleared before Refresh. That refresh runs with
		''' IsInitialised still False, so controls and filters reload from the spawn parameters.
		''' After it, IsInitialised is True and later refreshes skip that step.
		''' </summary>
		Public Overrides Sub ShowScreen()
			'ensure no grid is used for the display
			Grid_DATA.CacheItem = Nothing
			Fields.Grid.Clear()
			Refresh()
			IsInitialised = True
			' This makes the Escape key trigger the cancel button.
			DialogForm.CancelButton = Fields.MainCancelButton.ButtonControl
		End Sub

		Public Overrides Sub Refresh()
			Try
				IsContentShowing = True

				' Controls are reloaded before the filters so QuoteID and the search text are set
				' when the first grid load reads them.
				If Not IsInitialised Then
					_dataBinder.RefreshControls()

					' The flag is raised only while the filters refresh, so other code can tell a
					' filter refresh is under way.
					IsScreenTabFilterRefreshInProgress = True
					_dataBinder.RefreshTabFilters_MainTab()
					IsScreenTabFilterRefreshInProgress = False
				End If

				If Not Fields.Grid.IsInitialised Then
					Fields.Grid.Initialise()
				End If

				' The grid is reloaded on the first show, when it is marked dirty, or when the
				' cached data is not valid.
				If (Not IsInitialised OrElse Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid()) AndAlso IsContentShowing Then
					_dataBinder.Refresh_Grid()
				End If

			Catch ex As ScreenDataException
				SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
			Finally
				If IsAbortAndClose Then
					MainForm.ScreenCriticalError(Me, Nothing)
				End If
			End Try
		End Sub

		Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
			Return _view.CreateScreen()
		End Function

		Public Overrides Sub KeyDown(key As KeyEventArgs)
			_businessLogic.KeyDown(key)
		End Sub

		''' <summary>
		''' Focus is deliberately left where the form puts it.
		''' </summary>
		Public Overrides Sub SelectInitialControl()
			'do nothing
		End Sub

#End Region

	End Class
End Namespace
