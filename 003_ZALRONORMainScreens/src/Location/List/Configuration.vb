' Central object for the "Depots" list screen: it owns the Fields, DataBinder, BusinessLogic,
' Controller and View, and each of those is given this object so it can reach the others.
' Initialise creates the collaborators. ShowScreen then clears the grid cache and contents, and
' Refresh loads the selected tab. Only after that is the screen marked initialised. Exceptions in
' Initialise and Refresh are turned into an abort-and-close state, which is passed to the main
' form.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports ZALRONOR.Common.Helpers

Namespace Location.List

	Public Class Configuration
		Inherits Base.Configuration

		Private _view As View
		Private _dataBinder As DataBinder
		Private _businessLogic As BusinessLogic
		Private _controller As Controller
		''' <summary>
		''' Stays False until the first ShowScreen has finished its Refresh, and BusinessLogic reads
		''' it to force the first grid load.
		''' </summary>
		Public Property IsInitialised As Boolean
		Public Property SpawnParameters As SpawnParameters

		Public Sub New()
			Me.IsInitialised = False
		End Sub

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

		Friend ReadOnly Property Fields() As Fields
			Get
				Return DirectCast(_fields, Fields)
			End Get
		End Property

		Public Overrides Sub Initialise(parameters As Interfaces.ISpawnParameters)
			Me.SpawnParameters = CType(parameters, SpawnParameters)
			Me.IsInitialised = False
			' Clearing the abort state first means the Finally check below reacts only to failures
			' in this call.
			ClearAbortAndClose()
			Me.ScreenTitle = "Depots"
			Try
				' Each object is created only when missing, so calling Initialise again reuses the
				' existing objects. Controller must come after Fields and BusinessLogic because
				' its constructor attaches BusinessLogic handlers to Fields.Grid events.
				If _fields Is Nothing Then _fields = New Fields(Me)
				If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
				If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
				If _controller Is Nothing Then _controller = New Controller(Me)

				If _view Is Nothing Then _view = New View(Me)

				Fields.Tabs.SelectDefaultTab(True)
				_view.Initialise()

			Catch cacheEx As Common.Structures.ScreenDataException
				' ScreenDataException carries its own error type and user message; any other
				' exception is recorded as an unhandled screen error with its stack trace.
				SetAbortAndClose(cacheEx.ErrorType, cacheEx.Message, cacheEx.ParameterText, cacheEx.UserErrorMessage)
			Catch ex As Exception
				SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
			Finally
				If IsAbortAndClose Then MainForm.ScreenCriticalError(Me, Nothing)
			End Try
		End Sub

		Public Overrides Sub ApplyInitialPermissions()
			With Fields
				.GridTab.ControlPermissions.ApplyPermissionType()
			End With
		End Sub

		Public Overrides Sub ShowScreen()
			Fields.Tabs.SuspendDrawing()
			' Events are suppressed while the cache and grid are cleared and re-enabled before
			' Refresh, so the reload runs with events on.
			WFSV.IsSuppressEvents = True
			Grid_DATA.CacheItem = Nothing
			Fields.Grid.Clear()
			WFSV.IsSuppressEvents = False
			Refresh()
			' Set after Refresh so that this first refresh is never skipped as already loaded.
			Me.IsInitialised = True
		End Sub

		Public Overrides Sub Refresh()
			Try
				Fields.Tabs.SuspendDrawing()
				Me.IsContentShowing = True

				' Only the "Grid" tab has loading logic; any other selected tab loads nothing.
				Select Case Fields.Tabs.SelectedTab
					Case "Grid"
						If Me.IsContentShowing Then _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
				End Select

				SelectInitialControl()
				' Menu item counts are refreshed only when the RENNONOR flag asks for it.
				If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()
				Fields.Tabs.ResumeDrawing()

			Catch cacheEx As Common.Structures.ScreenDataException
				SetAbortAndClose(cacheEx.ErrorType, cacheEx.Message, cacheEx.ParameterText, cacheEx.UserErrorMessage)
			Catch ex As Exception
				SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
			Finally
				If IsAbortAndClose Then MainForm.ScreenCriticalError(Me, Nothing)
			End Try
		End Sub

		Public Overrides Function GetScreenView() As LayoutPanel
			' Needs Initialise to have run first, because _view is created there.
			Return _view.CreateScreen()
		End Function

		Public Overrides Sub KeyDown(key As KeyEventArgs)
			_businessLogic.KeyDown(key)
		End Sub

		Public Overrides Sub SelectNext()
			' Navigation can arrive before Initialise has created Fields, in which case it is
			' ignored.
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
			End If
		End Sub

		Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
			' Screen is typed Object, so this call is late-bound; it moves among tab stops inside
			' the content panel, wrapping at the ends and entering nested containers.
			Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
		End Sub

	End Class

End Namespace
