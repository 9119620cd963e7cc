' Sets up the Manufacturer list screen and drives its life cycle on top of the base Configuration.
' Initialise builds the fields, DataBinder, BusinessLogic, Controller and View in that order, and
' only once. ShowScreen clears the grid, refreshes and then marks the screen initialised. Refresh
' reloads the selected tab and updates permissions through BusinessLogic. Any failure in these
' steps is recorded with SetAbortAndClose and reported to the main form as a critical error.
Imports RalnoRo
Imports RalnoRo.WinForms.Settings
Namespace Manufacturer.List
Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

    Public Shadows Property IsInitialised() As Boolean
    Public Shadows Property SpawnParameters() As SpawnParameters

    Sub New()
        Me.IsInitialised = False
    End Sub


    ''' <summary>
    ''' The content panel of the screen window, found by its id. SelectNextControl moves focus
    ''' inside it.
    ''' </summary>
    Friend Shadows ReadOnly Property Screen() As Object
        Get
            Return Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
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

    Friend Shadows ReadOnly Property Fields() As Fields
        Get
            Return DirectCast(_fields, Fields)
        End Get
    End Property

    ''' <summary>
    ''' IsInitialised is set back to False here, so the next grid refresh always reloads data until
    ''' ShowScreen finishes.
    ''' </summary>
    Public Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
        Me.SpawnParameters = DirectCast(spawnParameters, SpawnParameters)
        Me.IsInitialised = False
        Me.ClearAbortAndClose()
        Me.ScreenTitle = "Manufacturer"

        Try
            If _fields Is Nothing Then
                ' Fields must exist first, because later steps use them. Controller also needs
                ' BusinessLogic to exist, because it attaches that object's handlers to the field
                ' events.
                _fields = New Fields(Me) 'needs to be built first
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
            Me.Fields.Tabs.SelectDefaultTab() 'only once upon initialisation
            _view.Initialise()
        Catch ex As Common.Structures.ScreenDataException
            Me.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            Me.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
        Finally
            ' Runs whether or not an exception was caught, so an abort set earlier, or by a catch
            ' block here, still reaches MainForm.ScreenCriticalError.
            If Me.IsAbortAndClose Then
                MainForm.ScreenCriticalError(Me)
            End If
        End Try
    End Sub

    Public Overrides Sub ApplyInitialPermissions()
        With Me.Fields

            .GridTab.ControlPermissions.ApplyPermissionType()
            .GridSaveButton.ControlPermissions.ApplyPermissionType()

        End With
    End Sub

    ''' <summary>
    ''' Clears the grid and its cached data with WFSV.IsSuppressEvents set, then refreshes.
    ''' IsInitialised is still False during that refresh, so RefreshGrids_GridTab is forced to
    ''' reload rows.
    ''' </summary>
    Public Overrides Sub ShowScreen()
        Me.Fields.Tabs.SuspendDrawing()

        WFSV.IsSuppressEvents = True
        Grid_DATA.CacheItem = Nothing
        Me.Fields.Grid.Clear()
        WFSV.IsSuppressEvents = False

        Me.Refresh()
        Me.IsInitialised = True
    End Sub

    ''' <summary>
    ''' Only the Grid tab has content, so for any other selected tab only focus, the menu counts and
    ''' drawing are handled.
    ''' </summary>
    Public Overrides Sub Refresh()

        Try
            Me.Fields.Tabs.SuspendDrawing()
            Me.IsContentShowing = True
            Select Case Me.Fields.Tabs.SelectedTab
                Case "Grid"
                    If Me.IsContentShowing Then
                        _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
                    End If
                    _businessLogic.Grid_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.FormLoad)
            End Select

            'always refresh current tab

            Me.SelectInitialControl()
            If Common.Helpers.RENNONOR.IsRefreshMenuCount Then
                'need to resfrsh the left menu incase something else has been edited and the menu count needs to change
                MainForm.RefreshMenuItems()
            End If
            Me.Fields.Tabs.ResumeDrawing()

        Catch ex As Common.Structures.ScreenDataException
            Me.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            Me.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
        Finally
            If Me.IsAbortAndClose Then
                ' Clearing both dirty flags before the permission update makes a previously dirty
                ' screen release the main form's modal lock and menus before the error is shown.
                Me.DataBinder.IsDirty = False 'data binds set everything to dirty = true
                Me.Fields.Grid.IsDirty = False
                Me.BusinessLogic.Grid_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.FormLoad)
                MainForm.ScreenCriticalError(Me)
            End If
        End Try

    End Sub

    Public Overrides Function GetScreenView() As WinForms.Layout.Panels.LayoutPanel
        Return _view.CreateScreen
    End Function

    ''' <summary>
    ''' Key handling is forwarded to BusinessLogic, which holds the shortcut rules.
    ''' </summary>
    Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)
        _businessLogic.KeyDown(key)
    End Sub

    ''' <summary>
    ''' SelectNext and SelectPrevious do nothing when Fields or Tabs do not exist yet, for example
    ''' before Initialise has run.
    ''' </summary>
    Public Overrides Sub SelectNext()
        If Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing Then
            Me.Fields.Tabs.SelectNext()
        End If
    End Sub
    
    Public Overrides Sub SelectPrevious()
        If Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing Then
            Me.Fields.Tabs.SelectPrevious()
        End If
    End Sub
    
    Public Overrides Sub SelectInitialControl()
        
        If Me.InitialControl IsNot Nothing Then
            'we then select the datagrid
            Me.InitialControl.Focus()
            Me.InitialControl.Select()
        End If
    End Sub
    
    ''' <summary>
    ''' Moves only between tab-stop controls, including nested ones, and wraps from the last control
    ''' back to the first.
    ''' </summary>
    Friend Overloads Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

End Class
End Namespace
