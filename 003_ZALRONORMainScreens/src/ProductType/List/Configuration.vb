' Wires up and drives the product type list screen. Initialise builds the Fields, DataBinder,
' BusinessLogic, Controller and View once, each holding this object, and later calls reuse them.
' ShowScreen clears the cached grid data and the grid, then Refresh reloads the selected tab and
' re-applies permissions. A failure in these steps becomes an abort-and-close state, which is
' reported to MainForm.
Imports ZALRONOR.Common
Imports ZALRONOR.Common.Helpers
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Settings

Namespace ProductType.List
	Public Class Configuration
		Inherits RalnoRo.WinForms.Base.Configuration

		''' <summary>
		''' These are created on the first Initialise and kept for the life of this object, so
		''' repeated Initialise calls reuse them instead of rebuilding.
		''' </summary>
		Private _view As View
		Private _dataBinder As DataBinder
		Private _businessLogic As BusinessLogic
		Private _controller As Controller

		Public Sub New()
			IsInitialised = False
		End Sub

        ''' <summary>
        ''' The order of creation matters. Controller's constructor reads Fields and BusinessLogic
        ''' to hook up events, so both must exist before it runs, and the View is built last.
        ''' </summary>
        Public Overloads Overrides Sub Initialise(spawnParameters As ISpawnParameters)
            Me.SpawnParameters = CType(spawnParameters, SpawnParameters)
            IsInitialised = False

            ' This clears any abort state left from an earlier run, so the Finally check below
            ' reacts only to failures in this call.
            ClearAbortAndClose()
            ScreenTitle = "Product Types"
            Try
                '
                'create fields
                '
                If _fields Is Nothing Then _fields = New Fields(Me)
                '
                'create databinder
                '
                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                '
                'create business logic
                '
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                '
                'create controller
                '
                If _controller Is Nothing Then _controller = New Controller(Me)
                '
                'create view
                '
                If _view Is Nothing Then _view = New View(Me)
                '
                'select tab
                '
                Fields.Tabs.SelectDefaultTab(True)
                'initialise view
                _view.Initialise()
            Catch ex As Common.Structures.ScreenDataException
                SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                'We don't log an error message here because the system is not yet up and running ready to accept logging.
                SetAbortAndClose(Global.RalnoRo.WinForms.Constants.AbortAndCloseErrorType.ConfigurationOther, ex.Message, ex.StackTrace, Nothing)
            Finally
                ' This runs on both paths. If either Catch set the abort flag, MainForm is told
                ' that the screen failed.
                If IsAbortAndClose Then MainForm.ScreenCriticalError(Me, Nothing)
            End Try
		End Sub

		Public Overrides Sub ApplyInitialPermissions()
			With Fields
				.GridTab.ControlPermissions.ApplyPermissionType()
				.GridSaveButton.ControlPermissions.ApplyPermissionType()
			End With
		End Sub

		''' <summary>
		''' Event suppression is switched on only while the cached data and the grid are cleared,
		''' and it is turned off again before Refresh reloads them.
		''' </summary>
		Public Overrides Sub ShowScreen()
			Fields.Tabs.SuspendDrawing()
			'init
			WFSV.IsSuppressEvents = True

			' This drops the data last loaded for the grid, so nothing from an earlier showing
			' remains before Refresh fetches it again.
			Grid_DATA.CacheItem = Nothing
			Fields.Grid.Clear()
			WFSV.IsSuppressEvents = False

			Refresh()

			IsInitialised = True
		End Sub

		Public Overrides Sub Refresh()
			Try
				Fields.Tabs.SuspendDrawing()
				IsContentShowing = True

				' Only the "Grid" tab has content to load here. Any other selected tab skips both
				' the data refresh and the permission update.
				Select Case Fields.Tabs.SelectedTab
					Case "Grid"
						'-> about to activate the grid
						If IsContentShowing Then _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
						_businessLogic.Grid_RefreshControlPermissions( Global.RalnoRo.WinForms.Constants.UserInteractionType.View, Nothing )
				End Select
				'
				'select initial
				'
				SelectInitialControl()

				' The main menu items are refreshed only when RENNONOR.IsRefreshMenuCount is set.
				If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

				Fields.Tabs.ResumeDrawing()

            Catch ex As Common.Structures.ScreenDataException
                SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(Global.RalnoRo.WinForms.Constants.AbortAndCloseErrorType.ConfigurationOther, ex.Message, ex.StackTrace, Nothing)
            Finally
                If IsAbortAndClose Then
                    ' On failure the dirty flags are cleared, so pending edits no longer count
                    ' (Grid_Save skips saving when Grid.IsDirty is False). Controls are then put
                    ' back to view-only permissions before the critical error is raised.
                    DataBinder.IsDirty = False
                    Fields.Grid.IsDirty = False
                    BusinessLogic.Grid_RefreshControlPermissions( Global.RalnoRo.WinForms.Constants.UserInteractionType.View, Nothing )
                    MainForm.ScreenCriticalError(Me, Nothing)
                End If
            End Try
        End Sub

		Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
			Return _view.CreateScreen()
		End Function

		Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub

		Public Overrides Sub SelectNext()
			If Not Fields Is Nothing AndAlso Not Fields.Tabs Is Nothing Then Fields.Tabs.SelectNext()
		End Sub

		Public Overrides Sub SelectPrevious()
			If Not Fields Is Nothing AndAlso Not Fields.Tabs Is Nothing Then Fields.Tabs.SelectPrevious()
		End Sub

		Public Overrides Sub SelectInitialControl()
			If Not InitialControl Is Nothing Then
                InitialControl.Focus()
                InitialControl.Select()
			End If
		End Sub

		Friend Sub SelectNextControl(currentControl As System.Windows.Forms.Control, isForward As Boolean)
			' This moves focus among tab-stop controls in the content panel, including nested
			' ones, and wraps from the last control back to the first.
			Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
		End Sub

		Public Property IsInitialised As Boolean
		Public Property SpawnParameters() As SpawnParameters

		'data
		Friend ReadOnly Property Screen() As Object
			Get
				' The content panel is looked up by its constant id on every read and is never
				' cached.
				Return ScreenWindow.ScreenPanel.FindPanelById(Global.RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing)
			End Get
		End Property
		
        Friend ReadOnly Property BusinessLogic As BusinessLogic
            Get
                Return Me._businessLogic
            End Get
        End Property

        Friend ReadOnly Property DataBinder As DataBinder
            Get
                Return Me._dataBinder
            End Get
        End Property
		
		''' <summary>
		''' This class holds the fields for the control
		''' </summary>
		''' <remarks></remarks>
		Friend Shadows ReadOnly Property Fields As ZALRONOR.Main.Screens.ProductType.List.Fields
			Get
				' Fields is stored in the base class as a general type. This cast relies on
				' Initialise having put a product type list Fields object there.
				Return CType(MyBase._fields, ZALRONOR.Main.Screens.ProductType.List.Fields)
			End Get
		End Property
	End Class
End Namespace
