Imports ZALRONOR.Common.Structures
Imports ZALRONOR.Common.Helpers
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Settings

Namespace VATRate.List

    ''' <summary>
    ''' Provides all the business information on how to configure this screen and settings for the screen. 
    ''' </summary>
    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

        ''' <summary>Holds the Screen View class reference to draw the screen.</summary>
        Private _view As View

        ''' <summary>Holds the Screen Business Object class reference that handles united data functions.</summary>
        Private _dataBinder As DataBinder

        ''' <summary>Holds the Screen Business Logic class reference that handles the business logic and events.</summary>
        Private _businessLogic As BusinessLogic

        ''' <summary>Holds the Screen Controller class reference that controls events.</summary>
        Private _controller As Controller

#Region " Properties "

        ''' <summary>Sets or gets the value indicating this screen has been initialised.</summary>
        Public Property IsInitialised As Boolean = False

        ''' <summary>Sets or gets the Spawn Parameters information.</summary>
        Public Property SpawnParameters As SpawnParameters

#End Region

#Region " Screen Methods and Functions "

        ''' <summary>
        ''' Retrieves the current Screen and makes it friendly accessible within the Forms framework.
        ''' </summary>
        Friend ReadOnly Property Screen As Object
            Get
                ' Looks up the content panel on each call. SelectNextControl uses it, so tab
                ' movement goes through the content panel's control tree.
                Return ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing)
            End Get
        End Property

        ''' <summary>
        ''' Retrieves the current Screen Business Logic class and makes it friendly accessible within the Forms framework.
        ''' </summary>
        Friend ReadOnly Property BusinessLogic() As BusinessLogic
            Get
                Return _businessLogic
            End Get
        End Property

        ''' <summary>
        ''' Retrieves the current Screen Business Object class and makes it friendly accessible within the Forms framework.
        ''' </summary>
        Friend ReadOnly Property DataBinder() As DataBinder
            Get
                Return _dataBinder
            End Get
        End Property

        ''' <summary>
        ''' Retrieves the current Screen Control Fields and makes it friendly accessible within the Forms framework.
        ''' </summary>
        Friend Shadows ReadOnly Property Fields() As Fields
            Get
                Return CType(_fields, Fields)
            End Get
        End Property

#End Region

#Region " Public Screen Methods "

        ''' <summary>
        ''' Initialises the screen instance for use on the Screen. 
        ''' </summary>
        ''' <param name="spawnParameters">Represents the Screen spawn parameters information.</param>
        Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
            'Set Spawn Parameter Information
            Me.SpawnParameters = CType(spawnParameters, SpawnParameters) 'get spawn parameters and keep

            'Reset Initialise Flag
            Me.IsInitialised = False

            'Clear Abort Status
            Me.ClearAbortAndClose()

            ScreenTitle = "VAT Rates"

            ' The order of construction matters. DataBinder, BusinessLogic and Controller all
            ' receive this configuration and read Fields, so Fields must be built first.
            ' Controller must come after BusinessLogic because it binds BusinessLogic handlers to
            ' Fields events.
            Try
                'Build or Scan Field Components and create data bindings
                _fields = New Fields(Me)

                'Initialise Data binding classes
                _dataBinder = New DataBinder(Me)

                _businessLogic = New BusinessLogic(Me)

                'Initialise Controller classes
                _controller = New Controller(Me)

                'Initialise View classes
                _view = New View(Me)

                'Set initial tab focus
                Fields.Tabs.SelectDefaultTab()

                'Scan Screen View
                _view.Initialise()
            Catch ex As ScreenDataException
                ' A ScreenDataException keeps its own error type, parameter text and user message.
                ' Any other exception is reported as a plain Exception with its stack trace.
                Me.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                Me.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
            Finally
                ' The abort flag is cleared at the start of Initialise, so this reports only a
                ' failure raised during this call.
                If (Me.IsAbortAndClose()) Then ZALRONOR.Main.MainForm.ScreenCriticalError(Me, , "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\VATRate\VATRate.List\Configuration.vb", "Initialise")
            End Try
        End Sub

        ''' <summary>
        ''' Traverses the Screen tree and applies initial permissions to controls
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()
            ' Only the grid tab and the grid save button get initial permissions here.
            With Fields
                .GridTab.ControlPermissions.ApplyPermissionType()
                .GridSaveButton.ControlPermissions.ApplyPermissionType()
            End With
        End Sub

        ''' <summary>
        ''' Shows the screen. 
        ''' </summary>
        Public Overrides Sub ShowScreen()
            Fields.Tabs.SuspendDrawing()

            'Suppress any unwanted events
            WFSV.IsSuppressEvents = True

            ' Drops cached result sets from any earlier showing before the grid is emptied.
            ' Refresh then reloads rates and VAT types.
            Grid_DATA.CacheItem = Nothing
            Grid_DATA.VATTypeID_CACHEITEM = Nothing

            Fields.Grid.Clear()

            'Start handling events
            WFSV.IsSuppressEvents = False

            ' Refresh catches its own exceptions, so IsInitialised becomes True even when the load
            ' aborted the screen.
            Me.Refresh()
            Me.IsInitialised = True
        End Sub

        ''' <summary>
        ''' Refreshes the screen 
        ''' </summary>
        Public Overrides Sub Refresh()
            Try
                Fields.Tabs.SuspendDrawing()
                Me.IsContentShowing = True

                ' Only the grid tab loads data. With any other tab selected, nothing is refreshed
                ' apart from the initial control and menu items.
                Select Case Fields.Tabs.SelectedTab

                    Case Fields.GridTab.Name
                        If Me.IsContentShowing Then _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
                        _businessLogic.Grid_RefreshControlPermissions(UserInteractionType.Initial)
                End Select

                'Select default control
                SelectInitialControl()

                ' Menu items are refreshed only when the application-wide flag asks for it.
                If RENNONOR.IsRefreshMenuCount Then ZALRONOR.Main.MainForm.RefreshMenuItems()

                Fields.Tabs.ResumeDrawing()
            Catch ex As ScreenDataException
                Me.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                Me.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
            Finally
                ' On abort, the screen is marked clean and permissions are reset to the initial
                ' mode before the critical error is raised.
                If Me.IsAbortAndClose() Then
                    'Set dirty status
                    Me.DataBinder.IsDirty = False
                    Me.Fields.Grid.IsDirty = False
                    'Set permissions based on initial mode, view or read write
                    Me.BusinessLogic.Grid_RefreshControlPermissions(UserInteractionType.Initial)

                    ZALRONOR.Main.MainForm.ScreenCriticalError(Me, , "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\VATRate\VATRate.List\Configuration.vb", "Refresh")
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Returns the Screen View to be an explicitly cast control. 
        ''' </summary>
        Public Overrides Function GetScreenView() As LayoutPanel
            ' Builds a new layout on each call.
            Return _view.CreateScreen()
        End Function

        ''' <summary>
        ''' Handles Keypresses on the Screen. 
        ''' </summary>
        Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub

        ''' <summary>
        ''' Selects the next page in the tab at the top of the form. 
        ''' </summary>
        Public Overrides Sub SelectNext()
            ' Fields can still be Nothing if this is called before Initialise, or after Initialise
            ' failed while building Fields.
            If (Me.Fields IsNot Nothing) AndAlso (Me.Fields.Tabs IsNot Nothing) Then Me.Fields.Tabs.SelectNext()
        End Sub

        ''' <summary>
        ''' Selects the previous page in the tab at the top of the form.
        ''' </summary>
        Public Overrides Sub SelectPrevious()
            If (Me.Fields IsNot Nothing) AndAlso (Me.Fields.Tabs IsNot Nothing) Then Me.Fields.Tabs.SelectPrevious()
        End Sub

        ''' <summary>
        ''' Selects the initial screen control
        ''' </summary>
        Public Overrides Sub SelectInitialControl()
            ' If there is no initial control, focus is left where it is.
            If Me.InitialControl IsNot Nothing Then
                'Send focus message to change event handlers from KeyEvents to MouseEvents
                Me.InitialControl.Focus()
                'make sure the cell is selected .. ie the entire control
                Me.InitialControl.Select()
            Else
                'Nothing happens
            End If
        End Sub

#End Region

#Region " Private Screen Methods "

        Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
            With Screen

                ' Moves only between tab-stop controls, includes controls nested in containers,
                ' and wraps from the last control back to the first.
                .SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)

            End With
        End Sub

#End Region

    End Class


End Namespace
