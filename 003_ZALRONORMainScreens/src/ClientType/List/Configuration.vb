' Backs the client type list screen. It creates the fields, data binder, business logic,
' controller and view once, and reuses them on later Initialise calls. Screen set-up runs as
' Initialise, then ShowScreen, which clears the grid and calls Refresh. Refresh reloads the data
' for the selected tab through BusinessLogic. Any failure in Initialise or Refresh marks the
' screen to abort and close, and reports it to MainForm as a critical screen error.
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Settings
Imports ZALRONOR.Common.Helpers

Namespace ClientType.List
    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

#Region " Private Variables "

        ''' <summary>
        ''' These are created only when Nothing in Initialise, so repeated Initialise calls reuse
        ''' the same instances and the controller's event handlers are attached once.
        ''' </summary>
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller

#End Region

#Region " Properties "

        ''' <summary>
        ''' Set back to False at the start of Initialise and to True at the end of ShowScreen, even
        ''' when the Refresh inside ShowScreen aborted.
        ''' </summary>
        Public Property IsInitialised As Boolean = False
        Public Property SpawnParameters As SpawnParameters

        Friend ReadOnly Property Screen() As Object
            Get
                ' The content panel is looked up on every access, and is returned as Object, so
                ' calls made on it are late-bound.
                Return Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing)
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

        ''' <summary>
        ''' Provides access to this (Configuration) screen's Fields object instance.
        ''' </summary>
        Friend ReadOnly Property Fields() As Fields
            Get
                Return CType(_fields, Fields)
            End Get
        End Property

#End Region

#Region " Initialise "

        ''' <summary>
        ''' Setup failures are caught here rather than thrown, and end in the abort-and-close path.
        ''' </summary>
        Public Overrides Sub Initialise(ByVal spawnParameters As ISpawnParameters)
            Me.SpawnParameters = DirectCast(spawnParameters, SpawnParameters)
            Me.IsInitialised = False

            ' Clears any earlier abort flag so the Finally block below reacts only to failures
            ' from this run.
            Me.ClearAbortAndClose()
            Me.ScreenTitle = "Client Types"

            Try
                ' Order matters: Controller's constructor wires Fields events to BusinessLogic
                ' handlers, so both must exist before it is built, and View comes last.
                If _fields Is Nothing Then _fields = New Fields(Me)
                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                If _controller Is Nothing Then _controller = New Controller(Me)
                If _view Is Nothing Then _view = New View(Me)

                'starting screen tab
                Me.Fields.Tabs.SelectDefaultTab(initialise:=True)

                ' Runs after the default tab is chosen, so the view starts on that tab.
                _view.Initialise()

            Catch ex As Common.Structures.ScreenDataException
                ' A ScreenDataException carries its own error type and user message, while any
                ' other exception is logged as unhandled, with its stack trace as parameter text.
                Me.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                Me.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
            Finally
                ' Reports the critical error in one place for both catch branches.
                If Me.IsAbortAndClose Then MainForm.ScreenCriticalError(Me, Nothing)
            End Try
        End Sub

#End Region

#Region " Apply Initial Permissions "

        ''' <summary>
        ''' Only the grid tab and the grid save button get permissions applied here.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()

            With Me.Fields
                .GridTab.ControlPermissions.ApplyPermissionType()
                .GridSaveButton.ControlPermissions.ApplyPermissionType()
            End With

        End Sub

#End Region

#Region " Show Screen "

        ''' <summary>
        ''' Drawing is suspended here and resumed near the end of Refresh.
        ''' </summary>
        Public Overrides Sub ShowScreen()

            Me.Fields.Tabs.SuspendDrawing()

            ' Events are suppressed only while the cached grid data and the grid are cleared, then
            ' re-enabled before Refresh reloads them.
            WFSV.IsSuppressEvents = True
            Grid_DATA.CacheItem = Nothing
            Me.Fields.Grid.Clear()
            WFSV.IsSuppressEvents = False

            Me.Refresh()
            ' Refresh handles its own exceptions, so this line is reached even when the refresh
            ' aborted.
            Me.IsInitialised = True
        End Sub

#End Region

#Region " Refresh Screen "

        ''' <summary>
        ''' Re-fetches data and binds it to the form based on the currently selected tab.
        ''' </summary>
        Public Overrides Sub Refresh()
            Try
                Me.Fields.Tabs.SuspendDrawing()
                Me.IsContentShowing = True

                ' Only the "Grid" tab is handled, and any other selection skips straight to
                ' selecting the initial control.
                Select Case Me.Fields.Tabs.SelectedTab

                    Case "Grid"

                        If Me.IsContentShowing Then

                            Me.BusinessLogic.RefreshGrids_GridTab(Nothing, Nothing)
                        End If

                        ' Grid permissions are reset to the read-and-add interaction after every
                        ' grid refresh.
                        Me.BusinessLogic.Grid_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.ReadnAdd, Nothing)

                End Select

                Me.SelectInitialControl()

                ' The main menu is refreshed only when this flag is set.
                If RENNONOR.IsRefreshMenuCount Then
                    MainForm.RefreshMenuItems()
                End If
                Me.Fields.Tabs.ResumeDrawing()

            Catch ex As Common.Structures.ScreenDataException
                Me.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                Me.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
            Finally
                ' On abort, the dirty flags on the binder and the grid are cleared, so the closing
                ' screen is no longer marked as holding edits.
                If Me.IsAbortAndClose Then
                    With Me.DataBinder
                        .IsDirty = False
                    End With
                    Me.Fields.Grid.IsDirty = False

                    Me.BusinessLogic.Grid_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.ReadnAdd, Nothing)
                    MainForm.ScreenCriticalError(Me, Nothing)
                End If
            End Try
        End Sub

#End Region

#Region " GetScreenView "

        ''' <summary>
        ''' The layout is built by the view on each call.
        ''' </summary>
        Public Overrides Function GetScreenView() As LayoutPanel
            Return _view.CreateScreen()
        End Function

#End Region

#Region " KeyDown "

        ''' <summary>
        ''' All key handling is passed to the business logic.
        ''' </summary>
        Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub

#End Region

#Region " SelectNext "

        ''' <summary>
        ''' The null checks let this run safely before Initialise has created Fields.
        ''' </summary>
        Public Overrides Sub SelectNext()
            If Me.Fields IsNot Nothing Then
                If Me.Fields.Tabs IsNot Nothing Then
                    Me.Fields.Tabs.SelectNext()
                End If
            End If
        End Sub

#End Region

#Region " SelectPrevious "

        Public Overrides Sub SelectPrevious()
            If Me.Fields IsNot Nothing Then
                If Me.Fields.Tabs IsNot Nothing Then
                    Me.Fields.Tabs.SelectPrevious()
                End If
            End If
        End Sub

#End Region

#Region " SelectInitialControl "

        ''' <summary>
        ''' When there is no initial control, focus stays where it is.
        ''' </summary>
        Public Overrides Sub SelectInitialControl()
            If InitialControl IsNot Nothing Then
                InitialControl.Focus()
                InitialControl.Select()
            Else
                'DO NOT SELECT ANYTHING - User Rights.
            End If
        End Sub

#End Region

#Region " SelectNextControl "

        Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)

            ' Moves only between tab stops, including nested child controls, and wraps from the
            ' last control back to the first.
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)

        End Sub

#End Region

    End Class
End Namespace
