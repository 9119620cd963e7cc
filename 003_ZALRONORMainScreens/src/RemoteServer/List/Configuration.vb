' Acts as the hub of the remote-server list screen: it owns the Fields, DataBinder, BusinessLogic,
' Controller and View objects and lets each reach the others through its properties. Initialise
' builds them, selects the default tab and initialises the view. ShowScreen clears the grid and
' its cached data with events suppressed, then calls Refresh, which for the Grid tab asks
' BusinessLogic whether DataBinder must reload. Initialise and Refresh both convert exceptions
' into the abort-and-close state and report a critical error to the main form.
Imports RalnoRo.WinForms.Controls.Base

Namespace RemoteServer.List

    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

#Region "Constructor/destructor"

        Public Sub New()
            MyBase.New()
        End Sub

#End Region

#Region "Declarations"

        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller

#End Region

#Region "Enums"
#End Region

#Region "Events"
#End Region

#Region "Properties"
        ''' <summary>
        ''' Stays False through the first Refresh that ShowScreen runs, so the early exit in
        ''' RefreshGrids_GridTab can only apply on later refreshes.
        ''' </summary>
        Public Property IsInitialised As Boolean = False

        Public Property SpawnParameters As SpawnParameters

        Friend ReadOnly Property Screen As Object
            Get
                ' Typed as Object, so the SelectNextControl call made on it is late bound.
                Return ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing)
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
                ' _Fields is declared in the base class; DirectCast throws if it holds any type
                ' other than this screen's Fields.
                Return DirectCast(_Fields, Fields)
            End Get
        End Property
#End Region

#Region "Public methods"
        Public Overrides Sub Initialise(spawnParams As RalnoRo.WinForms.Interfaces.ISpawnParameters)

            Me.SpawnParameters = CType(spawnParams, SpawnParameters)
            ' Resetting the initialised and abort flags lets the same configuration be initialised
            ' again.
            Me.IsInitialised = False
            Me.ClearAbortAndClose()

            Me.ScreenTitle = "Remote Servers"

            Try
                ' Each collaborator is created only when missing, so a repeated Initialise reuses
                ' the existing ones; Controller must come after Fields and BusinessLogic because
                ' its constructor attaches BusinessLogic handlers to Fields events.
                If _Fields Is Nothing Then _Fields = New Fields(Me)
                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                If _controller Is Nothing Then _controller = New Controller(Me)
                If _view Is Nothing Then _view = New View(Me)
                Fields.Tabs.SelectDefaultTab(True)
                _view.Initialise()
            Catch ex_ScreenData As ZALRONOR.Common.Structures.ScreenDataException
                SetAbortAndClose(ex_ScreenData.ErrorType, ex_ScreenData.Message, ex_ScreenData.ParameterText, ex_ScreenData.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
            Finally
                ' Runs whether or not an exception occurred, but reports a critical error only
                ' when the abort flag was set.
                If IsAbortAndClose Then
                    My.Forms.MainForm.ScreenCriticalError(Me, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\RemoteServer\RemoteServer.List\Configuration.vb", "Initialise")
                End If
            End Try
        End Sub

        Public Overrides Sub ApplyInitialPermissions()
            With Fields
                .AddRemoteServerButton.ControlPermissions.ApplyPermissionType()
                .GridTab.ControlPermissions.ApplyPermissionType()
            End With
        End Sub

        Public Overrides Sub ShowScreen()
            Fields.Tabs.SuspendDrawing()

            ' Events are suppressed only while the cache and grid are cleared, and are re-enabled
            ' before Refresh so the reload raises events normally.
            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True

            Grid_DATA.CacheItem = Nothing
            Fields.Grid.Clear()

            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False

            Refresh()
            IsInitialised = True
        End Sub

        Public Overrides Sub Refresh()
            Try
                Fields.Tabs.SuspendDrawing()
                IsContentShowing = True
                ' Only the "Grid" tab has reload work; for any other selected tab the code still
                ' selects the initial control and may refresh the menu.
                Select Case Fields.Tabs.SelectedTab
                    Case "Grid"
                        If IsContentShowing Then _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
                End Select
                SelectInitialControl()
                ' The main form's menu items are refreshed only when this global helper flag is
                ' set.
                If ZALRONOR.Common.Helpers.RENNONOR.IsRefreshMenuCount Then
                    My.Forms.MainForm.RefreshMenuItems()
                End If
                Fields.Tabs.ResumeDrawing()
            Catch ex_ScreenData As ZALRONOR.Common.Structures.ScreenDataException
                SetAbortAndClose(ex_ScreenData.ErrorType, ex_ScreenData.Message, ex_ScreenData.ParameterText, ex_ScreenData.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
            Finally
                If IsAbortAndClose Then
                    My.Forms.MainForm.ScreenCriticalError(Me, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\RemoteServer\RemoteServer.List\Configuration.vb", "Refresh")
                End If
            End Try
        End Sub

        Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
            Return _view.CreateScreen()
        End Function

        Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)
            ' Key handling is delegated to BusinessLogic.
            _businessLogic.KeyDown(key)
        End Sub

        Public Overrides Sub SelectNext()
            ' The checks guard calls made before Initialise has created Fields and their Tabs.
            If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectNext()
        End Sub

        Public Overrides Sub SelectPrevious()
            If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectPrevious()
        End Sub

        Public Overrides Sub SelectInitialControl()
            If InitialControl IsNot Nothing Then
                InitialControl.Focus()
                InitialControl.[Select]()
            Else
            End If
        End Sub

        Friend Sub SelectNextControl(currentControl As Windows.Forms.Control, isForward As Boolean)
            ' The arguments follow Control.SelectNextControl: direction, tab stops only, nested
            ' children included, and wrap around at the end.
            Screen.SelectNextControl(currentControl, isForward, True, True, True)
        End Sub

#End Region

    End Class

End Namespace
