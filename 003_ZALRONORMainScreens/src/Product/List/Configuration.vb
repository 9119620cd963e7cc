' Acts as the hub of the product list screen. Initialise builds the Fields, DataBinder,
' BusinessLogic, Controller and View objects once, passes each of them this instance, and they
' reach one another through its properties. ShowScreen clears the filter caches, the grid data and
' the grid, then runs Refresh while IsInitialised is still False, so that Refresh reloads the
' filter controls with their first-load defaults. Refresh decides whether the content panel shows,
' binds the selected tab and sets the filter panel's collapsed state. Failures in Initialise and
' Refresh become SetAbortAndClose calls, and the Finally block reports a critical error to
' MainForm when the abort flag is set.
Imports ZALRONOR.Common
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Structures
Imports RalnoRo
Imports RalnoRo.WinForms.Settings

Namespace Product.List
Public Class Configuration
    Inherits WinForms.Base.Configuration

    ''' <summary>
    ''' Built once by Initialise. The Controller constructor reads Fields and BusinessLogic, so both
    ''' must exist before it runs, and the creation order in Initialise keeps that.
    ''' </summary>
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

    ''' <summary>
    ''' A new screen starts uninitialised and with IsFilterButtonClicked True, so once the filters
    ''' are valid Refresh shows the content without waiting for a Filter click.
    ''' </summary>
    Public Sub New()
        Me.IsInitialised = False
        Me.IsFilterButtonClicked = True
    End Sub

    Public Property IsInitialised() As Boolean
    Public Property IsFilterButtonClicked() As Boolean
    Public Property SpawnParameters() As SpawnParameters

    Friend ReadOnly Property Screen
        Get
            ' Content panel looked up by id; SelectNextControl moves focus within it.
            Return Me.ScreenWindow.ScreenPanel.FindPanelById(WinForms.Constants.View.CONTENT_PANEL, Nothing)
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
    ''' Property exposing the fields
    ''' </summary>
    Friend ReadOnly Property Fields() As Fields
        Get
            ' Casts the base class's _fields to this screen's Fields type; it is Nothing until
            ' Initialise has run.
            Return CType(_fields, Fields)
        End Get
    End Property

    Public Overrides Sub Initialise(ByVal spawnParameters As WinForms.Interfaces.ISpawnParameters)
        ' The cast runs outside the Try, so a spawn parameter object of another type raises an
        ' InvalidCastException to the caller instead of aborting the screen.
        Me.SpawnParameters = DirectCast(spawnParameters, SpawnParameters)

        Me.IsInitialised = False
        ' Runs before the Try because the Finally block below decides on a critical error from
        ' IsAbortAndClose.
        Me.ClearAbortAndClose()
        Me.ScreenTitle = "Products"

        Try

            ' Each object is created only when missing, so a repeated Initialise reuses them and
            ' the Controller does not attach its event handlers a second time.
            If _fields Is Nothing Then
                _fields = New Fields(Me)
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

            Me.Fields.Tabs.SelectDefaultTab(True)

            _view.Initialise()

        Catch ex As ScreenDataException
            Me.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception
            Me.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
        Finally
            If Me.IsAbortAndClose Then
                MainForm.ScreenCriticalError(Me, Nothing)
            End If
        End Try
    End Sub

    Public Overrides Sub ApplyInitialPermissions()
        With Me.Fields
            .AddProductButton.ControlPermissions.ApplyPermissionType()
            .AddProductSelectionButton.ControlPermissions.ApplyPermissionType()
            .GridTab.ControlPermissions.ApplyPermissionType()
            .ReportTab.ControlPermissions.ApplyPermissionType()
            .ProductTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .SupplierIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .IsConsumableFilterCheckBox.ControlPermissions.ApplyPermissionType()
            .DBSearchTextFilterTextBox.ControlPermissions.ApplyPermissionType()
            .IsActiveFilterCheckBox.ControlPermissions.ApplyPermissionType()


        End With
    End Sub

    Public Overrides Sub ShowScreen()
        Me.Fields.Tabs.SuspendDrawing()
        ' Events stay suppressed while the caches and grid are reset. They are turned back on
        ' before Refresh because RefreshMainFilters sets and clears the same flag itself.
        WFSV.IsSuppressEvents = True

        'Reset caches
        FILTER_PANEL_DATA.ProductTypeID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.SupplierID_CACHEITEM = Nothing

        'Reset data
        Grid_DATA.CacheItem = Nothing

        'Reset grid
        Me.Fields.Grid.Clear()

        WFSV.IsSuppressEvents = False
        Me.Refresh()
        ' Set only after Refresh, so that Refresh sees IsInitialised False and RefreshMainFilters
        ' applies the first-load defaults.
        Me.IsInitialised = True
    End Sub

    Public Overrides Sub Refresh()
        Try
            Me.Fields.Tabs.SuspendDrawing()

            ' Main filters reload unless all three hold: the screen is initialised, the binder is
            ' not dirty and FILTER_PANEL_DATA.IsValid accepts the fields. After Initialise,
            ' IsInitialised stays False until ShowScreen finishes, so the Refresh that ShowScreen
            ' runs reloads them.
            If Not (Me.IsInitialised AndAlso Not _dataBinder.IsDirty AndAlso FILTER_PANEL_DATA.IsValid(Me.Fields)) Then
                'Refresh data dependent on main filters
                _dataBinder.RefreshMainFilters()
            End If

            'Show filter panel if not all filters have a valid value
            If Not _dataBinder.Filters_IsValid() Then
                Me.IsContentShowing = False
                Me.Fields.Tabs.SelectDefaultTab(False)
            Else
                ' With valid filters, the content shows only while IsFilterButtonClicked is True.
                Me.IsContentShowing = Me.IsFilterButtonClicked
            End If
            SetContentPanelVisibility(Me.IsContentShowing)

            'Bind data tabs
            Select Case Me.Fields.Tabs.SelectedTab
                ' Each tab is bound only while content shows; a tab name other than Grid or Report
                ' binds nothing.
                Case "Grid"
                    If Me.IsContentShowing Then
                        _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
                    End If
                Case "Report"
                    If Me.IsContentShowing Then
                        _dataBinder.ReportTab_BindReport()
                        _view.DisplayReportReportPanel()
                    End If
            End Select

            'Refresh scroll bars
            Me.ScreenWindow.ScreenPanel.FindPanelById(WinForms.Constants.View.FILTER_PANEL, Nothing).ResetScrollbars()

            Me.SelectInitialControl()

            If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

            ' The filter panel collapses only when content shows and the IsAutoCollapseFilterPanel
            ' setting is on; in every other case it is expanded.
            If Me.IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
                WinForms.Base.App.MainForm.CollapseFilterPanel(Me.IsContentShowing)
            Else
                WinForms.Base.App.MainForm.ExpandFilterPanel(Me.IsContentShowing)
            End If

            Me.Fields.Tabs.ResumeDrawing()

        Catch ex As ScreenDataException
            Me.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception
            Me.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
        Finally
            If Me.IsAbortAndClose Then
                MainForm.ScreenCriticalError(Me, Nothing)
            End If
        End Try
    End Sub

    Public Overrides Function GetScreenView() As WinForms.Layout.Panels.LayoutPanel
        Return _view.CreateScreen()
    End Function

    Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)
        _businessLogic.KeyDown(key)
    End Sub

    Public Overrides Sub SelectNext()
        If Me.Fields IsNot Nothing Then
            If Me.Fields.Tabs IsNot Nothing Then
                Me.Fields.Tabs.SelectNext()
            End If
        End If
    End Sub

    Public Overrides Sub SelectPrevious()
        If Me.Fields IsNot Nothing Then
            If Me.Fields.Tabs IsNot Nothing Then
                Me.Fields.Tabs.SelectPrevious()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Set the focus on the first control requiring user input.
    ''' </summary>
    Public Overrides Sub SelectInitialControl()
        If Me.InitialControl IsNot Nothing Then
            Me.InitialControl.Focus()
            Me.InitialControl.Select()
        Else
            Me.SelectFirstFilter()
        End If
    End Sub

    Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
        Me.Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    Friend Sub SelectFirstFilter()
        ' Steps forward from the collapse button, counting tab stops only, searching nested
        ' controls and wrapping. Focus therefore lands on the first tab-stop control after that
        ' button in the expanded filter panel.
        CType(Me.ScreenWindow.ScreenPanel.FindPanelById(WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing), Control).SelectNextControl(Me.Fields.FilterPanelCollapseButton, True, True, True, True)
    End Sub

    Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)
        With Me.Fields
            'Set the visibility of the content dock panel
            Dim contentPanel = WinForms.Base.App.MainForm.ScreenDock.GetLayoutPanel(WinForms.Constants.View.CONTENT_PANEL)
            ' Without a content panel the method returns before touching the collapse button,
            ' which keeps its permission as it was.
            If contentPanel Is Nothing Then
                Exit Sub
            End If

            contentPanel.Visible = isVisible

            'Hide collapse button if content is hidden
            If isVisible Then
                .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Enabled
            Else
                .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Hidden
            End If
        End With
    End Sub

End Class
End Namespace
