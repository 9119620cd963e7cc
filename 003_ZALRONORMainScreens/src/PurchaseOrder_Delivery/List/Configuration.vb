' Sets up and drives a delivery check-in list screen. Initialise builds the Fields, DataBinder,
' BusinessLogic, Controller and View helpers, passing each this configuration, then selects the
' default tab and initialises the view. ShowScreen clears cached filter and grid data with events
' suppressed, then calls Refresh. Refresh re-binds the filters when needed, decides whether the
' content panel shows, and refreshes only the selected tab. IsInitialised and
' IsFilterButtonClicked carry state between these calls, and any error sets the abort flag, which
' makes the main form report a critical screen error.
Imports ZALRONOR.Common
Imports ZALRONOR.Common.Structures
Imports RalnoRo
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base


Namespace PurchaseOrder_Delivery.List
Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

#Region "  Variables  "

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

#End Region

#Region "  Constructors  "

    ''' <summary>
    ''' IsFilterButtonClicked starts True, so the first Refresh shows content as soon as the filters
    ''' are valid.
    ''' </summary>
    Public Sub New()
        IsInitialised = False
        IsFilterButtonClicked = True
    End Sub

#End Region

#Region "  Properties  "

    Public Property IsInitialised() As Boolean
    Public Property IsFilterButtonClicked() As Boolean
    Public Property SpawnParameters() As SpawnParameters

#End Region

#Region "   Internal Properties  "

    ''' <summary>
    ''' Looks the content panel up again on every read; SelectNextControl uses it for tab-order
    ''' navigation.
    ''' </summary>
    Friend ReadOnly Property Screen() As Object
        Get
            Return ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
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

    Friend ReadOnly Property Fields() As Fields
        Get
            Return CType(_fields, Fields)
        End Get
    End Property

#End Region

#Region "  Methods  "

    Public Overrides Sub Initialise(ByVal parameters As WinForms.Interfaces.ISpawnParameters)
        Me.SpawnParameters = CType(parameters, SpawnParameters)
        ' Reset so that the next Refresh re-binds the main filters, since its condition tests Not
        ' IsInitialised.
        IsInitialised = False
        ' Clears any earlier abort state so the Finally check reflects only this run.
        Me.ClearAbortAndClose()

        ScreenTitle = "Delivery Check-In"

        Try
            ' Each helper is created only when still Nothing, so a repeated Initialise reuses
            ' them. The order matters: the Controller constructor wires Fields events to
            ' BusinessLogic handlers, so both must exist before it.
            If _fields Is Nothing Then _fields = New Fields(Me)
            If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
            If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
            If _controller Is Nothing Then _controller = New Controller(Me)
            If _view Is Nothing Then _view = New View(Me)

            Me.Fields.Tabs.SelectDefaultTab()

            _view.Initialise()

        Catch ex As ScreenDataException
            ' ScreenDataException supplies its own error type, parameter text and user message;
            ' any other exception is reported as an unhandled screen error with its stack trace.
            SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
        Finally
            If Me.IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
        End Try
    End Sub


    ''' <summary>
    ''' Only the two tabs and the four filter controls get their permission types applied here.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()
        With Fields
            .GridTab.ControlPermissions.ApplyPermissionType()
            .CheckInSheetTab.ControlPermissions.ApplyPermissionType()
            .SupplierIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .PurchaseOrderNoFilterTextBox.ControlPermissions.ApplyPermissionType()
            .DeliveryFromDateFilterDatePicker.ControlPermissions.ApplyPermissionType()
            .DeliveryToDateFilterDatePicker.ControlPermissions.ApplyPermissionType()
        End With
    End Sub


    Public Overrides Sub ShowScreen()
        Fields.Tabs.SuspendDrawing()

        ' Events are suppressed while caches and the grid are cleared, then re-enabled before
        ' Refresh so that the refresh's own events run.
        WinForms.Settings.WFSV.IsSuppressEvents = True

        'Clear supplier combo cache item so that Supplier combo does not call the database again on the initial filter binding.
        FILTER_PANEL_DATA.SupplierID_CACHEITEM = Nothing

        ' Dropping both grid cache items makes the next grid refresh load fresh parent and child
        ' data.
        Grid_DATA.CacheItem = Nothing
        Grid_DATA.ChildCacheItem = Nothing

        Fields.Grid.Clear()

        WinForms.Settings.WFSV.IsSuppressEvents = False

        Refresh()

        ' Set only after Refresh, so this first Refresh always re-binds the main filters, because
        ' Initialise left the flag False.
        IsInitialised = True
    End Sub


    Public Overrides Sub Refresh()
        Try
            Fields.Tabs.SuspendDrawing()

            'Screen will be re-initialised if isDirty
            If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Fields) Then
                ' Filters are re-bound when the screen is not yet initialised, the binder is
                ' dirty, or the filter panel data is not valid for the current Fields.
                _dataBinder.RefreshMainFilters()
            End If

            ' Invalid filters hide the content and return to the default tab. With valid filters
            ' the content shows only if IsFilterButtonClicked is True, so valid filters with the
            ' flag False still leave it hidden.
            If Not _dataBinder.Filters_IsValid Then
                IsContentShowing = False
                Fields.Tabs.SelectDefaultTab(False)
            Else
                IsContentShowing = IsFilterButtonClicked
            End If

            SetContentPanelVisibility(IsContentShowing)

            ' Only the selected tab is reloaded. Any tab name other than "Grid" or "CheckInSheet"
            ' reloads nothing.
            Select Case Fields.Tabs.SelectedTab
                Case "Grid"
                    If IsContentShowing Then _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)

                Case "CheckInSheet"
                    If IsContentShowing Then
                        ' The report is bound before the view displays its panel.
                        _dataBinder.CheckInSheetTab_BindReport()
                        _view.DisplayCheckInSheetReportPanel()

                    End If
            End Select

            ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL).ResetScrollbars()

            SelectInitialControl()

            ' Menu items are refreshed only when the helper setting asks for it.
            If Helpers.RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

            ' The filter panel is collapsed only when content shows and auto-collapse is on; in
            ' every other case it is expanded.
            If IsContentShowing AndAlso Settings.WFSV.IsAutoCollapseFilterPanel Then
                App.MainForm.CollapseFilterPanel(IsContentShowing)
            Else
                App.MainForm.ExpandFilterPanel(IsContentShowing)
            End If

            Fields.Tabs.ResumeDrawing()

        Catch ex As ScreenDataException
            SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
        Finally
            If Me.IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
        End Try
    End Sub


    Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
        Return _view.CreateScreen
    End Function


    Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)
        _businessLogic.KeyDown(key)
    End Sub

    Public Overrides Sub SelectNext()
        ' Guards against navigation before Initialise has created Fields or its Tabs.
        If Fields Is Nothing OrElse Fields.Tabs Is Nothing Then Exit Sub
        Me.Fields.Tabs.SelectNext()
    End Sub

    Public Overrides Sub SelectPrevious()
        If Fields Is Nothing OrElse Fields.Tabs Is Nothing Then Exit Sub
        Me.Fields.Tabs.SelectPrevious()
    End Sub

    Public Overrides Sub SelectInitialControl()
        ' Falls back to the first filter when no initial control is set.
        If Me.InitialControl IsNot Nothing Then
            Me.InitialControl.Focus()
            Me.InitialControl.Select()
        Else
            SelectFirstFilter()
        End If
    End Sub

    Friend Sub SelectNextControl(ByVal currentControl As Windows.Forms.Control, ByVal isForward As Boolean)

        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)

    End Sub

    Friend Sub SelectFirstFilter()
        ' Starts from the collapse button inside the expanded filter panel and moves forward over
        ' tab stops, into nested controls and wrapping. Focus therefore lands on the first tab
        ' stop after that button.
        CType(ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL), Windows.Forms.Control).SelectNextControl(Me.Fields.FilterPanelCollapseButton, True, True, True, True)
    End Sub

    Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)
        With Fields
            Dim _LayoutPanel As WinForms.Layout.Panels.LayoutPanel

            _LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
            ' If the content panel is not docked, nothing changes, not even the collapse button
            ' permission.
            If _LayoutPanel Is Nothing Then Exit Sub
            _LayoutPanel.Visible = isVisible

            ' The collapse button is enabled only while content is visible, so the filter panel
            ' cannot be collapsed when there is nothing to show.
            If isVisible Then
                .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Enabled
            Else
                .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Disabled

            End If
        End With
    End Sub

#End Region

End Class
End Namespace
