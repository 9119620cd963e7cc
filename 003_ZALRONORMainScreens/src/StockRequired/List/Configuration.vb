' Drives the stock requirements list screen: Initialise creates the Fields, DataBinder,
' BusinessLogic, Controller and View helpers, and passes each this Configuration so they reach one
' another through it. ShowScreen clears the cached filter and grid items, runs Refresh, and only
' then marks the screen initialised. Refresh decides whether the filters must be rebuilt and shows
' content only when the filters are valid. It then reloads whichever of the Grid or Report tabs is
' selected. Failures in Initialise and Refresh become SetAbortAndClose and are reported through
' MainForm.ScreenCriticalError.
Imports RalnoRo
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Settings
Imports ZALRONOR.Common
Imports ZALRONOR.Common.Helpers

Namespace StockRequired.List
Public Class Configuration

    Inherits WinForms.Base.Configuration

    ''' <summary>
    ''' Helper instances built once in Initialise and kept when Initialise runs again.
    ''' </summary>
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

    ''' <summary>
    ''' False from the start of Initialise until ShowScreen finishes, so the first Refresh always
    ''' rebuilds the main filters.
    ''' </summary>
    Public Property IsInitialised As Boolean = False
    ''' <summary>
    ''' Starts True, so the first Refresh with valid filters shows content; Refresh copies it into
    ''' IsContentShowing.
    ''' </summary>
    Public Property IsFilterButtonClicked As Boolean = True

    Public Property SpawnParameters As SpawnParameters

    ''' <summary>
    ''' Looked up on every access; it is typed Object, so SelectNextControl on it is late-bound.
    ''' </summary>
    Friend ReadOnly Property Screen As Object
        Get
            Return Me.ScreenWindow.ScreenPanel.FindPanelById(WinForms.Constants.View.CONTENT_PANEL, Nothing)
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
            Return _fields
        End Get
    End Property

#Region "Initialise/Refresh"

    Public Overrides Sub Initialise(spawnParameters As WinForms.Interfaces.ISpawnParameters)
        Me.SpawnParameters = spawnParameters
        Me.IsInitialised = False
        ' Clears any earlier abort, so the Finally block reacts only to a failure in this call.
        ClearAbortAndClose()
        Me.ScreenTitle = "Stock Requirements"

        Try
            ' Fields and BusinessLogic must exist before Controller, because its constructor
            ' attaches handlers taken from both. The Nothing checks stop a second Initialise from
            ' creating another Controller, which would attach every handler twice.
            If _fields Is Nothing Then _fields = New Fields(Me)
            If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
            If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
            If _controller Is Nothing Then _controller = New Controller(Me)
            If _view Is Nothing Then _view = New View(Me)

            Me.Fields.Tabs.SelectDefaultTab(True)

            _view.Initialise()

        Catch ex As Structures.ScreenDataException
            ' ScreenDataException carries its own error type and user message; any other exception
            ' is reported as ScreenUnhandledError with its stack trace.
            SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception
            SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)

        Finally
            ' Runs after either Catch, so any failure ends in ScreenCriticalError.
            If Me.IsAbortAndClose Then MainForm.ScreenCriticalError(Me, Nothing)

        End Try

    End Sub

    Public Overrides Sub ApplyInitialPermissions()

        With Me.Fields

            .AddPurchaseOrderButton.ControlPermissions.ApplyPermissionType()
            .GridTab.ControlPermissions.ApplyPermissionType()
            .ReportTab.ControlPermissions.ApplyPermissionType()

            .ProductTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .ProductIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .SupplierIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .ClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .JobIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .IsConsumableFilterCheckBox.ControlPermissions.ApplyPermissionType()
            .IsPurchaseReqFilterCheckBox.ControlPermissions.ApplyPermissionType()

        End With

    End Sub

    Public Overrides Sub ShowScreen()

        ' performance tuning!
        Me.Fields.Tabs.SuspendDrawing()
        ' Events are suppressed while the caches and grid are cleared, so filter and grid handlers
        ' do not fire on these resets.
        WFSV.IsSuppressEvents = True

        FILTER_PANEL_DATA.ProductTypeID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.ProductID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.SupplierID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.ClientID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.JobID_CACHEITEM = Nothing

        Grid_DATA.CacheItem = Nothing
        Grid_DATA.ChildCacheItem = Nothing

        Me.Fields.Grid.Clear()

        WFSV.IsSuppressEvents = False

        ' IsInitialised is still False here, so the condition in Refresh fails and
        ' RefreshMainFilters runs on the first showing.
        Me.Refresh()

        Me.IsInitialised = True

    End Sub

    Public Overrides Sub Refresh()
        Try

            'Performance tuning! suspend the drawing
            Me.Fields.Tabs.SuspendDrawing()

            ' The empty Then branch skips the rebuild. Filters are rebuilt unless the screen is
            ' initialised, the binder is not dirty and FILTER_PANEL_DATA is valid for the current
            ' Fields. For example, a later Refresh with a clean binder and valid filters keeps the
            ' current filters.
            If Me.IsInitialised AndAlso Not _dataBinder.IsDirty AndAlso FILTER_PANEL_DATA.IsValid(Me.Fields) Then

            Else
                _dataBinder.RefreshMainFilters()

            End If

            ' With invalid filters the content stays hidden whatever IsFilterButtonClicked holds,
            ' and the tabs go back to the default.
            If Not _dataBinder.Filters_IsValid() Then
                Me.IsContentShowing = False
                Me.Fields.Tabs.SelectDefaultTab(False)

            Else
                Me.IsContentShowing = Me.IsFilterButtonClicked

            End If

            SetContentPanelVisibility(Me.IsContentShowing)

            ' Only the "Grid" and "Report" tab names are handled; any other name loads nothing.
            ' Even these load only while content is showing.
            Select Case Me.Fields.Tabs.SelectedTab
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

            Me.ScreenWindow.ScreenPanel.FindPanelById(WinForms.Constants.View.FILTER_PANEL, Nothing).ResetScrollbars()

            Me.SelectInitialControl()

            If RENNONOR.IsRefreshMenuCount Then
                MainForm.RefreshMenuItems()
            End If


            ' If app defaults to auto collapse the filter panel, prevent it from expanding if it is minimised
            If Me.IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
                WinForms.Base.App.MainForm.CollapseFilterPanel(Me.IsContentShowing)
            Else
                WinForms.Base.App.MainForm.ExpandFilterPanel(Me.IsContentShowing)

            End If


            Me.Fields.Tabs.ResumeDrawing()

        Catch ex As Structures.ScreenDataException
            SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception
            SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)

        Finally
            If Me.IsAbortAndClose Then MainForm.ScreenCriticalError(Me, Nothing)
        End Try

    End Sub

    ''' <summary>
    ''' Relies on Initialise having created _view.
    ''' </summary>
    Public Overrides Function GetScreenView() As WinForms.Layout.Panels.LayoutPanel
        Return _view.CreateScreen()
    End Function

#End Region

    Public Overrides Sub KeyDown(key As KeyEventArgs)
        _businessLogic.KeyDown(key)
    End Sub

#Region "Panel Methods"

    ''' <summary>
    ''' Guards allow calls before Initialise has built Fields.
    ''' </summary>
    Public Overrides Sub SelectNext()
        If (Not Me.Fields Is Nothing AndAlso Not Me.Fields.Tabs Is Nothing) Then
            Me.Fields.Tabs.SelectNext()
        End If
    End Sub

    Public Overrides Sub SelectPrevious()
        If (Not Me.Fields Is Nothing AndAlso Not Me.Fields.Tabs Is Nothing) Then
            Me.Fields.Tabs.SelectPrevious()
        End If
    End Sub

    ''' <summary>
    ''' Falls back to the first filter control when no InitialControl is set.
    ''' </summary>
    Public Overrides Sub SelectInitialControl()
        If InitialControl IsNot Nothing Then
            Me.InitialControl.Focus()
            Me.InitialControl.Select()

        Else
            'NOTE: no NEW button needed in this screen
            Me.SelectFirstFilter()
        End If
    End Sub

    ''' <summary>
    ''' The WinForms arguments after the direction are tabStopOnly, nested and wrap, all True.
    ''' </summary>
    Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
        Screen.SelectNextControl(currentControl, isForward, True, True, True)
    End Sub

    ''' <summary>
    ''' Starts from the collapse button, so focus lands on the next tab stop after it in the
    ''' expanded filter panel.
    ''' </summary>
    Friend Sub SelectFirstFilter()
        CType(Me.ScreenWindow.ScreenPanel.FindPanelById(WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing),
              WinForms.Layout.Panels.LayoutPanel).SelectNextControl(Me.Fields.FilterPanelCollapseButton, True, True, True, True)
    End Sub

    ''' <summary>
    ''' Looks up the content panel through MainForm.ScreenDock, not ScreenWindow. If it is absent,
    ''' the method returns early and leaves the collapse button's permission unchanged.
    ''' </summary>
    Friend Sub SetContentPanelVisibility(isVisible As Boolean)

        With Me.Fields
            Dim layoutPanel As WinForms.Layout.Panels.LayoutPanel = WinForms.Base.App.MainForm.ScreenDock.GetLayoutPanel(WinForms.Constants.View.CONTENT_PANEL)

            If layoutPanel Is Nothing Then
                Exit Sub
            End If

            layoutPanel.Visible = isVisible

            If isVisible Then
                ' The collapse button gets Write while content is visible and Open while it is
                ' hidden.
                .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Write
            Else
                .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Open
            End If

        End With

    End Sub

#End Region


End Class
End Namespace
