' Holds the state of the user-role list screen and creates its parts (fields, data binder,
' business logic, controller, view), each once, with this instance, reused on later Initialise
' calls. Initialise must run before ShowScreen, Refresh and the forwarding methods, which use the
' parts it creates. ShowScreen clears the grid with events suppressed, then Refresh reloads
' filters as needed, decides whether the content panel shows, loads grid data and reapplies
' permissions. Exceptions in Initialise or Refresh set the abort-and-close state and report a
' critical screen error.
Imports ZALRONOR.Common
Imports ZALRONOR.Common.Structures
Imports RalnoRo.WinForms.Base
Imports Constants = RalnoRo.WinForms.Constants
Imports Security = RalnoRo.WinForms.Security
Imports Layout = RalnoRo.WinForms.Layout

Namespace DBUserRole.List
Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

#Region "Fields.."

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

#End Region

    ''' <summary>
    ''' False until ShowScreen's first Refresh finishes; while False, Refresh reloads the filters
    ''' and the business logic reloads the grid.
    ''' </summary>
    Public Property IsInitialised As Boolean
    ''' <summary>
    ''' Starts True so the content panel shows on first open when the filters are valid; the
    ''' clear-filter button sets it False.
    ''' </summary>
    Public Property IsFilterButtonClicked As Boolean
    Public Property SpawnParameters As SpawnParameters

    ''' <summary>
    ''' Looks up the content panel on every call; typed Object, so SelectNextControl is called
    ''' late-bound.
    ''' </summary>
    Friend ReadOnly Property Screen As Object
        Get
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
            Return CType(_fields, Fields)
        End Get
    End Property

#Region "Initialisation.."


    Public Sub New()
        IsInitialised = False
        IsFilterButtonClicked = True
    End Sub

    Public Overrides Sub Initialise(
      parameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

        Me.SpawnParameters = CType(parameters, SpawnParameters)

        IsInitialised = False
        ' Clears any earlier abort state so the Finally check reacts only to failures in this
        ' call.
        ClearAbortAndClose()

        ScreenTitle = "User Roles"

        Try
            'fields
            If _fields Is Nothing Then _fields = New Fields(Me)

            'sub classes
            If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
            If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
            If _controller Is Nothing Then _controller = New Controller(Me)

            'views
            If _view Is Nothing Then _view = New View(Me)


            'initial tab selection
            Me.Fields.Tabs.SelectDefaultTab(True)
            _view.Initialise()

        Catch ex As ScreenDataException
            Me.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            ' Unexpected exceptions are recorded as ScreenUnhandledError with the stack trace as
            ' parameter text.
            Me.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
        Finally
            If IsAbortAndClose = True Then
                MainForm.ScreenCriticalError(Me, Nothing)
            End If
        End Try
    End Sub

#End Region

#Region "Control Permissions.."

    Public Overrides Sub ApplyInitialPermissions()
        With Fields
            'enable required events for controls
            .GridTab.ControlPermissions.ApplyPermissionType()
            .GridSaveButton.ControlPermissions.ApplyPermissionType()
        End With
    End Sub

#End Region

#Region "Logic.."

    Public Overrides Sub ShowScreen()
        Me.Fields.Tabs.SuspendDrawing()

        ' Events are suppressed while the cached data and grid rows are cleared.
        RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
        'Reset the grid
        Grid_DATA.CacheItem = Nothing
        Me.Fields.Grid.Clear()
        RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False

        Refresh()

        ' Set only after Refresh, so the first Refresh reloads filters and grid data.
        IsInitialised = True
    End Sub

    Public Overrides Sub Refresh()

        Try
            Me.Fields.Tabs.SuspendDrawing()

            ' Filters are reloaded on the first refresh, when the binder is dirty, or when the
            ' filter panel data is not valid.
            If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Fields) Then _dataBinder.RefreshMainFilters()

            'Control filters and content panel
            If Not _dataBinder.Filters_IsValid() Then
                'there is more than one record or not specifically filtered
                Me.IsContentShowing = False
                Me.Fields.Tabs.SelectDefaultTab(False)
            Else
                ' Valid filters show the content only if the filter button was last used (or on
                ' first open).
                Me.IsContentShowing = IsFilterButtonClicked
            End If

            SetContentPanelVisibility(IsContentShowing)

            'data of the active tab
            Select Case Me.Fields.Tabs.SelectedTab
                Case "Grid"
                    ' Grid data loads only while content is visible; permissions are refreshed
                    ' either way.
                    If Me.IsContentShowing Then _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)

                    'refresh the control permissions accordingly
                    _businessLogic.Grid_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Refresh)
            End Select

            'select first control
            SelectInitialControl()
            'refresh the menu counts when a save has flagged it
            If Helpers.RENNONOR.IsRefreshMenuCount Then
                MainForm.RefreshMenuItems()
            End If

            Me.Fields.Tabs.ResumeDrawing()

        Catch ex As ScreenDataException
            Me.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            Me.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
        Finally
            If IsAbortAndClose = True Then
                ' Clearing both dirty flags before refreshing permissions makes the modal state
                ' False, so menus and other windows go back to Execute before the critical error
                ' is reported.
                Me.DataBinder.IsDirty = False
                Me.Fields.Grid.IsDirty = False
                Me.BusinessLogic.Grid_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Refresh)
                MainForm.ScreenCriticalError(Me, Nothing)
            End If
        End Try
    End Sub

#End Region

#Region "Views"

    Public Overrides Function GetScreenView() As Layout.Panels.LayoutPanel
        Return _view.CreateScreen()
    End Function

#End Region

#Region "KeyDown.."

    Public Overrides Sub KeyDown(
      key As KeyEventArgs)
        _businessLogic.KeyDown(key)
    End Sub

#End Region

#Region "SelectNext Tab"

    Public Overrides Sub SelectNext()
        If Fields Is Nothing OrElse Fields.Tabs Is Nothing Then Return
        Fields.Tabs.SelectNext()
    End Sub

    Public Overrides Sub SelectPrevious()
        If Fields Is Nothing OrElse Fields.Tabs Is Nothing Then Return
        Fields.Tabs.SelectPrevious()
    End Sub

#End Region

#Region "Select initial control.."

    Public Overrides Sub SelectInitialControl()
        If InitialControl IsNot Nothing Then
            InitialControl.Focus()
            InitialControl.Select()
        End If
    End Sub

    Friend Sub SelectNextControl(
      currentControl As Control,
      isForward As Boolean)
        ' Moves among tab-stop controls, including nested ones, wrapping past the last control.
        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    'selects the first control in the filter panel
    Friend Sub SelectFirstFilter()
        ' Starts after the collapse button, so focus lands on the first tab-stop control that
        ' follows it in the expanded filter panel.
        CType(ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing), Control).SelectNextControl(Me.Fields.FilterPanelCollapseButton, True, True, True, True)
    End Sub

#End Region

#Region "Enable fields for data update.."

    Friend Sub SetContentPanelVisibility(
      isVisible As Boolean)
        With Fields
            Dim panel As Layout.Panels.LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
            ' With no content panel in the dock, neither its visibility nor the collapse button's
            ' permission changes.
            If panel Is Nothing Then Return
            panel.Visible = isVisible

            ' Collapsing the filter panel is only allowed while the content panel is visible.
            If isVisible Then
                .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Execute
            Else
                .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
            End If
        End With
    End Sub

#End Region

End Class
End Namespace
