' Holds the supplier list screen's state. On first Initialise it builds Fields, DataBinder,
' BusinessLogic, Controller and View, and it reuses them on later calls. ShowScreen drops cached
' filter and grid data and calls Refresh. Refresh reloads filters as needed, decides from filter
' validity and IsFilterButtonClicked whether the content panel is shown, refreshes the grid on the
' grid tab, and collapses or expands the filter panel. IsInitialised stays False until
' ShowScreen's first Refresh finishes, which forces full reloads on that pass. Errors end in an
' abort-and-close reported to the main form.
Option Explicit On
Option Strict Off

Imports ZALRONOR.Common
Imports ZALRONOR.Main.Screens.Supplier.Details
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports System.Windows.Forms

Namespace Supplier.List


Public Class Configuration : Inherits RalnoRo.WinForms.Base.Configuration

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

    Sub New()
        IsInitialised = False
        ' Starts True so the first Refresh shows the content as soon as the filters are valid,
        ' without a filter click.
        IsFilterButtonClicked = True

    End Sub

#Region "Properties"

    Public Property IsInitialised As Boolean

    Public Property IsFilterButtonClicked As Boolean
    ''' <summary>
    ''' Set by Initialise and replaced with a new empty instance when the filters are cleared.
    ''' </summary>
    Public Property SpawnParameters As SpawnParameters

    ''' <summary>
    ''' The content panel of this screen's window, used as the container for tab-order moves in
    ''' SelectNextControl.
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

    Friend Overloads ReadOnly Property Fields As Fields
        Get
            Return CType(_fields, Fields)
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Resets the initialised and abort state on every call but creates each collaborator only when
    ''' it is missing. Order matters: Controller wires Fields events to BusinessLogic handlers
    ''' through this configuration, so both must exist before it is built.
    ''' </summary>
    Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)
        Me.SpawnParameters = CType(spawnParameters, SpawnParameters)
        IsInitialised = False
        ClearAbortAndClose()
        ScreenTitle = "Suppliers"

        Try

            If (_fields Is Nothing) Then _fields = New Fields(Me)


            If (_dataBinder Is Nothing) Then _dataBinder = New DataBinder(Me)

            If (_businessLogic Is Nothing) Then _businessLogic = New BusinessLogic(Me)

            ' Built only once per configuration, so event handlers are not attached a second time
            ' when the screen is initialised again.
            If (_controller Is Nothing) Then _controller = New Controller(Me)

            If (_view Is Nothing) Then _view = New View(Me)

            'Select tabs
            Fields.Tabs.SelectDefaultTab(True)

            _view.Initialise()
        Catch ex As Common.Structures.ScreenDataException
            SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
        Finally
            If IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(Me, Nothing)
        End Try


    End Sub

    ''' <summary>
    ''' Applies the configured permission to the add button, grid tab and filter inputs; the filter
    ''' panel buttons are switched through ModalPermissionType elsewhere.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()

        With Fields
            'Apply screen specific button fields.
            .AddSupplierButton.ControlPermissions.ApplyPermissionType()
            .GridTab.ControlPermissions.ApplyPermissionType()
            .SupplierTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .DBSearchTextFilterTextBox.ControlPermissions.ApplyPermissionType()
            .IsActiveFilterCheckBox.ControlPermissions.ApplyPermissionType()

        End With
    End Sub

    Public Overrides Sub ShowScreen()
        'Clean data
        Fields.Tabs.SuspendDrawing()

        ' The cached filter data and grid rows are dropped with IsSuppressEvents set, and the flag
        ' is restored before Refresh runs.
        WFSV.IsSuppressEvents = True
        FILTER_PANEL_DATA.SupplierTypeID_CACHEITEM = Nothing
        Grid_DATA.CacheItem = Nothing
        Fields.Grid.Clear()
        WFSV.IsSuppressEvents = False

        Refresh()
        ' Set only after Refresh, so that first Refresh treats the screen as new and reloads both
        ' the filters and the grid.
        IsInitialised = True


    End Sub


    Public Overrides Sub Refresh()
        Try
            ' Refresh data cache items
            Fields.Tabs.SuspendDrawing()
            ' Filters are reloaded on the first refresh, when the binder is dirty, or when the
            ' filter panel data is not valid for the current fields.
            If (Not (IsInitialised) OrElse (_dataBinder.IsDirty)) OrElse Not (FILTER_PANEL_DATA.IsValid(Fields)) Then
                _dataBinder.RefreshMainFilters()
            End If

            ' Content shows only when the filters are valid and the filter was applied. Example:
            ' valid filters after a filter edit, when the flag is False, keep the content hidden;
            ' invalid filters also switch back to the default tab.
            If Not _dataBinder.Filters_IsValid() Then
                IsContentShowing = False
                Fields.Tabs.SelectDefaultTab(False)
            Else
                IsContentShowing = IsFilterButtonClicked
            End If


            SetContentPanelVisibility(IsContentShowing)
            ' Only the grid tab loads data here, and only while the content is visible.
            Select Case Fields.Tabs.SelectedTab
                Case TAB_GRID
                    'Main grid data
                    If IsContentShowing Then _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
            End Select

            ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL, Nothing).ResetScrollbars()
            SelectInitialControl()

            If Common.Helpers.RENNONOR.IsRefreshMenuCount Then
                My.Forms.MainForm.RefreshMenuItems()
            End If

            ' The filter panel collapses only when content is showing and
            ' IsAutoCollapseFilterPanel is set; in every other case it is expanded.
            If IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
                App.MainForm.CollapseFilterPanel(IsContentShowing)
            Else
                App.MainForm.ExpandFilterPanel(IsContentShowing)
            End If
            Fields.Tabs.ResumeDrawing()

        Catch ex As Common.Structures.ScreenDataException
            SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
        Finally
            If IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(Me, Nothing)
        End Try
    End Sub


    Public Overrides Function GetScreenView() As LayoutPanel

        Return _view.CreateScreen()

    End Function


    Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)
        _businessLogic.KeyDown(key)

    End Sub


    Public Overrides Sub SelectNext()
        If Fields IsNot Nothing Then
            If Fields.Tabs IsNot Nothing Then
                Fields.Tabs.SelectNext()
            End If
        End If
    End Sub

    Public Overrides Sub SelectPrevious()
        If Fields IsNot Nothing Then
            If Fields.Tabs IsNot Nothing Then
                Fields.Tabs.SelectPrevious()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Falls back to the first filter when no initial control is set.
    ''' </summary>
    Public Overrides Sub SelectInitialControl()
        If InitialControl IsNot Nothing Then
            InitialControl.Focus()
            InitialControl.Select()
        Else
            SelectFirstFilter()
        End If
    End Sub


    ''' <summary>
    ''' Moves focus among tab stops inside the content panel, including nested controls, wrapping at
    ''' the end.
    ''' </summary>
    Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    ''' <summary>
    ''' Starts the search from the collapse button inside the expanded filter panel, so focus lands
    ''' on the next tab stop after it, wrapping if needed.
    ''' </summary>
    Friend Sub SelectFirstFilter()
        CType(ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing), Control).SelectNextControl(CType(Fields.FilterPanelCollapseButton, Control), True, True, True, True)
    End Sub

    ''' <summary>
    ''' Shows or hides the content panel and keeps the collapse button visible only while the
    ''' content is shown. If the dock has no content panel, neither changes.
    ''' </summary>
    Friend Sub SetContentPanelVisibility(isVisible As Boolean)
        With Fields
            Dim contentPanel As LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
            If contentPanel Is Nothing Then Exit Sub
            contentPanel.Visible = isVisible

            If isVisible Then
                .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.VIEW
            Else
                .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.HIDE
            End If


        End With
    End Sub

End Class
End Namespace
