' Sets up and refreshes a stock location list screen built from Fields, a DataBinder, a
' BusinessLogic, a Controller and a View, each created once and all sharing this object.
' Initialise builds them, then ShowScreen clears the grid, runs the first Refresh and only after
' that sets IsInitialised, so that first Refresh always reloads filters and grid data. Refresh
' decides from the filters whether the content panel shows, then refreshes the Grid tab and its
' permissions. Any exception becomes an abort-and-close that clears the dirty flags and reports a
' critical error to the main form.
Imports ZALRONOR.Common.Structures
Imports ZALRONOR.Common.Helpers
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports System.Windows.Forms

Namespace StockLocation.List
Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

    Public Property IsInitialised As Boolean = False
    ''' <summary>
    ''' Defaults to True so the content panel shows on the first Refresh once the filters are valid;
    ''' the clear filter button sets it False to hide the content.
    ''' </summary>
    Public Property IsFilterButtonClicked As Boolean = True
    Public Property SpawnParameters As SpawnParameters

#Region "Properties"

    ''' <summary>
    ''' The content panel found by id; typed as Object, so the SelectNextControl call made on it is
    ''' late-bound.
    ''' </summary>
    Friend ReadOnly Property Screen As Object
        Get
            Return ScreenWindow.ScreenPanel.FindPanelById(CONTENT_PANEL, Nothing)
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

    ''' <summary>
    ''' Shadows the base Fields with this screen's own Fields type, cast from _fields.
    ''' </summary>
    Friend Shadows ReadOnly Property Fields As Fields
        Get
            Return CType(_fields, Fields)
        End Get
    End Property

#End Region

#Region "Initialise"

    ''' <summary>
    ''' Each collaborator is created only while still Nothing, so a repeated Initialise reuses them
    ''' and the Controller does not attach its handlers twice. Fields, DataBinder and BusinessLogic
    ''' must exist before the Controller, whose constructor reads them. Any exception becomes an
    ''' abort-and-close, which the Finally block reports as a critical error.
    ''' </summary>
    Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)

        Me.SpawnParameters = CType(spawnParameters, SpawnParameters)

        IsInitialised = False

        ClearAbortAndClose()

        ScreenTitle = "Depot Stock Location"

        Try

            If _fields Is Nothing Then _fields = New Fields(Me)

            If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)

            If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)

            If _controller Is Nothing Then _controller = New Controller(Me)

            If _view Is Nothing Then _view = New View(Me)

            Fields.Tabs.SelectDefaultTab(True)

            _view.Initialise()

        Catch ex As ScreenDataException

            SetAbortAndClose(CInt(ex.ErrorType), ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception

            SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)

        Finally

            If IsAbortAndClose Then

                MainForm.ScreenCriticalError(Me, Nothing)

            End If

        End Try

    End Sub

    Public Overrides Sub ApplyInitialPermissions()

        With Fields

            .GridTab.ControlPermissions.ApplyPermissionType()
            .GridSaveButton.ControlPermissions.ApplyPermissionType()

        End With

    End Sub

#End Region

#Region "Show"

    Public Overrides Sub ShowScreen()

        Fields.Tabs.SuspendDrawing()

        ' Events are suppressed through WFSV.IsSuppressEvents only around the cache reset and grid
        ' clear.
        WFSV.IsSuppressEvents = True

        Grid_DATA.CacheItem = Nothing

        Fields.Grid.Clear()

        WFSV.IsSuppressEvents = False

        Refresh()

        IsInitialised = True

    End Sub

#End Region

#Region "Refresh"

    Public Overrides Sub Refresh()

        Try

            Fields.Tabs.SuspendDrawing()

            'Security is applied to filter boxes (user control)
            If Not (IsInitialised AndAlso Not _dataBinder.IsDirty) OrElse Not FILTER_PANEL_DATA.IsValid(Fields) _
                Then _dataBinder.RefreshMainFilters()

            ' Filters are reloaded just above when the screen is not yet initialised, the binder
            ' is dirty or FILTER_PANEL_DATA reports them invalid. If they are still not valid, the
            ' content is hidden and the default tab is chosen; otherwise content shows only once
            ' the Filter button has been clicked.
            If Not _dataBinder.Filters_IsValid() Then

                'Cannot start gettting data until filters have set (normally UCFilterPanel combo boxes)
                'until these get values set (either default or last used values)
                'Therefore filters have to be initialised, and actually set
                'which explains what is happening above in refreshing the filters

                IsContentShowing = False

                Fields.Tabs.SelectDefaultTab(False)

            Else

                IsContentShowing = IsFilterButtonClicked

            End If

            SetContentPanelVisibility(IsContentShowing)

            'Specific Tabs

            Select Case Fields.Tabs.SelectedTab

                Case "Grid"

                    ' The grid reloads only while content is visible, but permissions are always
                    ' recalculated so the modal state and buttons match the current dirty flags.
                    If IsContentShowing Then _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)

                    _businessLogic.Grid_RefreshControlPermissions(UserInteractionType.None, Nothing)

            End Select

            SelectInitialControl()

            If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

            Fields.Tabs.ResumeDrawing()

        Catch ex As ScreenDataException

            SetAbortAndClose(CInt(ex.ErrorType), ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception

            SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)

        Finally

            If IsAbortAndClose Then

                ' On abort both dirty flags are cleared before permissions are recalculated, so
                ' the main form leaves its modal state before the critical error is reported.
                DataBinder.IsDirty = False
                Fields.Grid.IsDirty = False
                BusinessLogic.Grid_RefreshControlPermissions(UserInteractionType.None, Nothing)
                MainForm.ScreenCriticalError(Me, Nothing)

            End If

        End Try

    End Sub

#End Region

#Region "Screen View"

    Public Overrides Function GetScreenView() As LayoutPanel

        Return _view.CreateScreen()

    End Function

    Public Overrides Sub KeyDown(key As KeyEventArgs)

        _businessLogic.KeyDown(key)

    End Sub

    Public Overrides Sub SelectNext()

        If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectNext()

    End Sub

    Public Overrides Sub SelectPrevious()

        If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectPrevious()

    End Sub

    ''' <summary>
    ''' Will focus and select the first control needing input in content panel
    ''' </summary>
    Public Overrides Sub SelectInitialControl()

        If InitialControl IsNot Nothing Then

            InitialControl.Focus()

            InitialControl.Select()

        End If

    End Sub

    Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
        ' Moves focus within the content panel from currentControl to the next or previous tab
        ' stop, looking into nested controls and wrapping at the end.
        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    Friend Sub SelectFirstFilter()

        ' Starting from the collapse button, focus moves forward to the next tab stop in the
        ' expanded filter panel.
        CType(ScreenWindow.ScreenPanel.FindPanelById(EXPANDED_FILTER_PANEL, Nothing), Control).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)

    End Sub

    Friend Sub SetContentPanelVisibility(isVisible As Boolean)

        With Fields

            ' Does nothing if the content panel is not found; otherwise the collapse filter button
            ' is Editable only while content is visible.
            Dim panel As LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(CONTENT_PANEL)

            If panel Is Nothing Then Exit Sub

            DirectCast(panel, Control).Visible = isVisible

            If isVisible Then

                .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.Editable

            Else

                .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly

            End If

        End With

    End Sub

#End Region

End Class
End Namespace
