' Sets up and drives the purchase order line selector dialog. It sizes and titles the dialog,
' builds the Fields, DataBinder, BusinessLogic, Controller and View objects that share this
' instance, and decides when the grid is reloaded. Initialise runs before ShowScreen, and
' ShowScreen calls Refresh while IsInitialised is still False. The first pass therefore loads the
' spawn parameters and filters. Later refreshes only requery when the grid is dirty or its cached
' data is invalid. Errors set the abort state and raise a critical screen error.
Imports ZALRONOR.Common
Imports RalnoRo.Reporting.Controls
Imports RalnoRo.Reporting.ReportViews
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels

Namespace PurchaseOrderLine.Selector
    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

#Region " Screen Member Declarations "
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
#End Region

#Region " Implemented Base Configuration Interface Methods "
        Public Property IsInitialised As Boolean = False
        Public Property IsScreenTabFilterRefreshInProgress As Boolean = False
        Public Property MainTab_IsInitialised As Boolean = False
        ''' <summary>
        ''' Left True, the grid is searched and shown on load even with no search text or line ID.
        ''' </summary>
        Public Property IsDisplayOnLoad As Boolean = True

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

        ''' <summary>
        ''' Shadows the base Fields with this screen's Fields type by casting the base instance
        ''' created in Initialise.
        ''' </summary>
        Friend Shadows ReadOnly Property Fields As Fields
            Get
                Return CType(MyBase.Fields, Fields)
            End Get
        End Property

        Friend ReadOnly Property View As View
            Get
                Return _view
            End Get
        End Property

        Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)
            Me.SpawnParameters = spawnParameters

            IsInitialised = False
            MainTab_IsInitialised = False

            ClearAbortAndClose()

            DialogWidth = 620
            DialogHeight = 476

            ScreenTitle = "Select Purchase Order Line"

            Try
                ' Objects are built once and reused on later Initialise calls, so event handlers
                ' are not added twice. Fields comes first, and Controller comes after
                ' BusinessLogic, because the Controller constructor binds field events to
                ' BusinessLogic methods.
                If _fields Is Nothing Then _fields = New Fields(Me)
                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                If _controller Is Nothing Then _controller = New Controller(Me)
                If _view Is Nothing Then _view = New View(Me)


            Catch ex1 As Structures.ScreenDataException
                SetAbortAndClose(CType(ex1.ErrorType, Integer), ex1.Message, ex1.ParameterText, ex1.UserErrorMessage)
            Catch ex2 As Exception
                SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex2.Message, ex2.StackTrace)
            Finally
                If IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try
        End Sub

        Public Overrides Sub ApplyInitialPermissions()
            With Fields
                .SearchTextBox.ControlPermissions.ApplyPermissionType()
                .MainCancelButton.ControlPermissions.ApplyPermissionType()
                .MainClearButton.ControlPermissions.ApplyPermissionType()
            End With
        End Sub

        Public Overrides Sub ShowScreen()
            ' Dropping the cached result and the grid contents forces Refresh to query afresh.
            Grid_DATA.CacheItem = Nothing
            Fields.Grid.Clear()
            Refresh()
            IsInitialised = True
            ' Pressing Escape on the dialog then clicks the Cancel button.
            DialogForm.CancelButton = Fields.MainCancelButton.ButtonControl
        End Sub

        Public Overrides Sub Refresh()
            Try
                IsContentShowing = True

                ' First pass only: RefreshControls loads the spawned line ID, then the filters
                ' load with the in-progress flag set around them.
                If Not IsInitialised Then
                    _dataBinder.RefreshControls()
                    IsScreenTabFilterRefreshInProgress = True
                    _dataBinder.RefreshTabFilters_MainTab()
                    IsScreenTabFilterRefreshInProgress = False
                End If

                If Not Fields.Grid.IsInitialised Then Fields.Grid.Initialise()

                ' Reloads on the first pass, when the grid is marked dirty, or when the cached
                ' search result is no longer valid.
                If (Not IsInitialised OrElse Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid()) AndAlso IsContentShowing Then
                    _dataBinder.Refresh_Grid()
                End If
            Catch ex1 As Structures.ScreenDataException
                SetAbortAndClose(CType(ex1.ErrorType, Integer), ex1.Message, ex1.ParameterText, ex1.UserErrorMessage)
            Catch ex2 As Exception
                SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex2.Message, ex2.StackTrace)
            Finally
                If IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try
        End Sub

        Public Overrides Function GetScreenView() As LayoutPanel
            Return _view.CreateScreen
        End Function

        ''' <summary>
        ''' Key presses are forwarded to BusinessLogic for the F4 and F11 shortcuts.
        ''' </summary>
        Public Overrides Sub KeyDown(key As KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub

        Public Overrides Sub SelectInitialControl()

        End Sub
#End Region

    End Class
End Namespace
