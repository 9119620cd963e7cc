#Region " Imports "

Imports ZALRONOR.Common
Imports ZALRONOR.Common.Helpers
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Settings
Imports WFC = RalnoRo.WinForms.Constants
Imports WFL = RalnoRo.WinForms.Layout
Imports WFS = RalnoRo.WinForms.Security

#End Region


Namespace PurchaseOrderAnalysis.List

    ''' <summary>
    ''' Screen configuration for the purchase order analysis list. It owns the fields, data binder,
    ''' business logic, controller and view, and drives initialising, showing and refreshing the
    ''' screen.
    ''' </summary>
    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

#Region " Methods "

#Region " Public "

        ''' <summary>
        ''' This can run more than once for the same instance, so the flags and abort state are
        ''' reset here and each part is built only when it is still Nothing.
        ''' </summary>
        Public Overrides Sub Initialise(ByVal spawnParameters As ISpawnParameters)

            Me.SpawnParameters = CType(spawnParameters, SpawnParameters)

            ' Reset flags.
            Me.IsInitialised = False

            ' Reset any errors / warnings.
            Me.ClearAbortAndClose()

            ' Set screen title.
            Me.ScreenTitle = "PO Analysis"

            Try
                ' ONLY create the fields & controls ONCE! (NOTE: This may execute multiple times e.g. if a screen is restored from a workspace.)
                If _fields Is Nothing Then _fields = New Fields(Me)
                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                ' The Controller must be created after Fields and BusinessLogic because its
                ' constructor attaches handlers from both. Building it only once also keeps the
                ' handlers from being attached twice.
                If _controller Is Nothing Then _controller = New Controller(Me)
                If _view Is Nothing Then _view = New View(Me)

                ' Set default tab (prior to view initialise call).
                Me.Fields.Tabs.SelectDefaultTab(True)

                ' Initialise required fields, etc.
                _view.Initialise()

            Catch ex As Structures.ScreenDataException

                ' A ScreenDataException carries its own error type and the message shown to the
                ' user.
                Me.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                ' Any other failure is recorded as an INITIALISE abort, with the stack trace as
                ' the parameter text.
                Me.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)

            Finally

                ' Abort state was cleared before the Try, so this reports only a failure raised
                ' during this call.
                If Me.IsAbortAndClose Then MainForm.ScreenCriticalError(Me)

            End Try

        End Sub

        ''' <summary>
        ''' Every filter control needs a line here, or its permissions are never applied.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()

            With Me.Fields

                ' Tabs
                .GridTab.ControlPermissions.ApplyPermissionType()
                .ReportTab.ControlPermissions.ApplyPermissionType()

                ' Filter controls
                .PurchaseOrderNoFilterTextBox.ControlPermissions.ApplyPermissionType()
                .SupplierIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .ProductTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .ProductIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .OrderFromDateFilterDatePicker.ControlPermissions.ApplyPermissionType()
                .OrderToDateFilterDatePicker.ControlPermissions.ApplyPermissionType()
                .DeliveryFromDateFilterDatePicker.ControlPermissions.ApplyPermissionType()
                .DeliveryToDateFilterDatePicker.ControlPermissions.ApplyPermissionType()
                .OrderStatusIDFilterComboBox.ControlPermissions.ApplyPermissionType()

            End With

        End Sub

        ''' <summary>
        ''' IsInitialised is still False during the Refresh call below. That makes Refresh rebuild
        ''' the filter panel and keep content hidden unless the screen was spawned with a value.
        ''' </summary>
        Public Overrides Sub ShowScreen()

            ' Suppress control draw.
            Me.Fields.Tabs.SuspendDrawing()

            ' Suppress events.
            WFSV.IsSuppressEvents = True

            ' Clear cache items.
            FILTER_PANEL_DATA.SupplierID_CACHEITEM = Nothing
            ' Clearing these lets the next filter panel refresh reload its own lists.
            FILTER_PANEL_DATA.ProductTypeID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.ProductID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.OrderStatusID_CACHEITEM = Nothing
            Grid_DATA.CacheItem = Nothing

            ' Clear fields.
            Me.Fields.Grid.Clear()

            ' Re-enable event handlers.
            WFSV.IsSuppressEvents = False

            ' Refresh screen.
            Me.Refresh()

            ' Set flags.
            Me.IsInitialised = True

        End Sub

        Public Overrides Sub Refresh()

            Try
                ' Suppress control draw.
                Me.Fields.Tabs.SuspendDrawing()

                ' The filter panel is rebuilt on first show, when the binder is dirty, or when the
                ' stored filter panel data no longer fits the fields.
                If Not (Me.IsInitialised AndAlso Not _dataBinder.IsDirty) OrElse
                    Not FILTER_PANEL_DATA.IsValid(Me.Fields) Then

                    ' Refresh the filter panel.
                    _dataBinder.RefreshMainFilters()

                End If

                ' Content stays hidden while the filters are invalid, and on first show when no
                ' spawn value was given.
                If Not _dataBinder.Filters_IsValid() OrElse
                    ((Not Me.SpawnParameters.HasSpawnCallValue) AndAlso Not Me.IsInitialised) Then

                    ' Fields are appropriately enabled or disabled in filter panel configuration class.
                    Me.IsContentShowing = False

                    ' Ensure grid tab is selected by default.
                    Me.Fields.Tabs.SelectDefaultTab(False)

                Else

                    ' Auto-refresh content if called from spawn so that the filters are checked against data for validity / data integrity checks, then display the content.
                    If Me.SpawnParameters.HasSpawnCallValue Then
                        ' A spawn call acts like a Filter button click, so its filters are checked
                        ' against the data and results appear at once.
                        Me.IsFilterButtonClicked = True
                    End If
                    Me.IsContentShowing = Me.IsFilterButtonClicked

                End If

                Me.SetContentPanelVisibility(Me.IsContentShowing)

                ' Only the selected tab is loaded here.
                Select Case Me.Fields.Tabs.SelectedTab
                    Case "Grid"

                        If Me.IsContentShowing Then _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)

                    Case "Report"

                        If Me.IsContentShowing Then

                            ' Set source and bind report.
                            _dataBinder.ReportTab_BindReport()

                            ' Display report panel.
                            _view.DisplayReportReportPanel()

                        End If

                End Select

                ' Resets the ScrollV and ScrollH values of the FilterPanel to 0, because the stored filter panel data also holds the ScrollV and ScrollH values.
                Me.ScreenWindow.ScreenPanel.FindPanelById(WFC.View.FILTER_PANEL, Nothing).ResetScrollbars()

                ' Set initial selected control.
                Me.SelectInitialControl()

                ' Refresh any alerts (left hand side of the main page) if required.
                If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

                ' Collapse filter panel if any records were returned by the query.
                If Me.IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then

                    ' The filter panel collapses only when results are showing and the
                    ' auto-collapse setting is on.
                    App.MainForm.CollapseFilterPanel(Me.IsContentShowing)

                Else

                    App.MainForm.ExpandFilterPanel(Me.IsContentShowing)

                End If

                ' Enable control draw.
                Me.Fields.Tabs.ResumeDrawing()
            Catch ex As Structures.ScreenDataException

                Me.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                ' Refresh failures are also recorded as INITIALISE aborts.
                Me.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)

            Finally

                If Me.IsAbortAndClose Then MainForm.ScreenCriticalError(Me)

            End Try

        End Sub

        Public Overrides Function GetScreenView() As WFL.Panels.LayoutPanel

            Return _view.CreateScreen()

        End Function

        Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)

            ' Handle shortcut keys.
            _businessLogic.KeyDown(key)

        End Sub

        ''' <summary>
        ''' Fields or Tabs may still be Nothing if this runs before Initialise has built them.
        ''' </summary>
        Public Overrides Sub SelectNext()

            ' Select next tab
            If (Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing) Then Me.Fields.Tabs.SelectNext()

        End Sub

        Public Overrides Sub SelectPrevious()

            ' Select prev tab
            If (Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing) Then Me.Fields.Tabs.SelectPrevious()

        End Sub

        Public Overrides Sub SelectInitialControl()

            If Me.InitialControl IsNot Nothing Then

                ' Set the filter to receive focus.
                Me.InitialControl.Focus()
                Me.InitialControl.Select()

            Else

                ' Select first filter.
                Me.SelectFirstFilter()

            End If

        End Sub

#End Region

#Region " Private/Internal "

        Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)

            ' With wrap on, moving past the last tab stop in the content panel returns to the
            ' first.
            Me.Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)

        End Sub

        Friend Sub SelectFirstFilter()

            ' Select the first filter with the filter panel (i.e collapse panel button will be used by default).
            CType(Me.ScreenWindow.ScreenPanel.FindPanelById(WFC.View.EXPANDED_FILTER_PANEL, Nothing), Control).SelectNextControl(Me.Fields.FilterPanelCollapseButton, True, True, True, True)

        End Sub

        Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)

            With Me.Fields

                Dim contentPanel As WFL.Panels.LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(WFC.View.CONTENT_PANEL)

                ' If the content panel does not exist yet, the collapse button permission is left
                ' unchanged as well.
                If (contentPanel Is Nothing) Then

                    Exit Sub

                Else

                    contentPanel.Visible = isVisible

                    ' The collapse button gets Modal permission only while content is visible, and
                    ' NoClearance otherwise.
                    If isVisible Then

                        ' Content Visible.
                        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = WFS.PermissionType.Modal

                    Else

                        ' Content Invisible.
                        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = WFS.PermissionType.NoClearance

                    End If

                End If

            End With

        End Sub

#End Region

#End Region

#Region " Constructors "

        Public Sub New()

            MyBase.New()

            IsInitialised = False
            IsFilterButtonClicked = False

        End Sub

#End Region

#Region " Properties "

#Region " Public "

        Public Property IsInitialised() As Boolean

        Public Property IsFilterButtonClicked() As Boolean

        Public Property SpawnParameters() As SpawnParameters

#End Region

#Region " Private/Internal "

        ''' <summary>
        ''' The result is typed as Object, so SelectNextControl on it is late bound.
        ''' </summary>
        Friend ReadOnly Property Screen() As Object
            Get
                Return Me.ScreenWindow.ScreenPanel.FindPanelById(WFC.View.CONTENT_PANEL, Nothing)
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

#End Region

#Region " Fields "

        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller

#End Region

    End Class

End Namespace
