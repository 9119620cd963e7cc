Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Settings
Imports ZALRONOR.Common.Helpers

Namespace SupplierProduct.List

    ''' <summary>
    ''' Owns the screen's blocks and flags. Fields, CustomMethods, DataBinder, BusinessLogic,
    ''' Controller and View are built once in Initialise and reused on later calls.
    ''' </summary>
    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

        ' to store CB genarated code
        Dim _view As View
        Dim _dataBinder As DataBinder
        Dim _businessLogic As BusinessLogic
        Dim _controller As Controller
        Dim _customMethods As CustomMethods

        ' to store CB screen properties
        Public Property [IsInitialised] As Boolean = False
        ''' <summary>
        ''' Starts True, so the first Refresh with valid main filters shows the content without the
        ''' Filter button being pressed.
        ''' </summary>
        Public Property [IsFilterButtonClicked] As Boolean = True
        Public Property [SpawnParameters] As SpawnParameters
        Friend Property [CustomMethodResult] As ZALRONOR.Common.Structures.ICustomMethodResult

        ' properties
        Friend ReadOnly Property [Screen]
            Get
                ' Tab navigation in SelectNextControl is limited to this content panel.
                Return Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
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
        ''' Shadows the base Fields with the typed set. It is Nothing until Initialise has run.
        ''' </summary>
        Friend Shadows ReadOnly Property Fields As Fields
            Get
                Return _fields
            End Get
        End Property
        Friend ReadOnly Property CustomMethods As CustomMethods
            Get
                Return _customMethods
            End Get
        End Property

        Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
            ' cached spawn parameters
            '------------------------
            Me.SpawnParameters = spawnParameters

            ' set screen properties
            '----------------------
            Me.IsInitialised = False
            ' Clears any earlier abort so the Finally block below reacts only to errors from this
            ' run.
            Me.ClearAbortAndClose()
            Me.ScreenTitle = "Supplier Prices"

            ' build blocks
            '-------------
            Try
                ' initialise fields if necessary (needs to be done before customMethods to set field events)
                If _fields Is Nothing Then _fields = New Fields(Me)

                ' initialise customMethods if necessary (needs to be done after fields and before anything else)
                If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)

                ' initialise databinder if necessary
                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)

                ' initialise businessLogic if necessary
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)

                ' initialise controller if necessary
                If _controller Is Nothing Then _controller = New Controller(Me)

                ' initialise view if necessary
                If _view Is Nothing Then _view = New View(Me)

                ' run custom initialise steps
                _customMethods.Initialise()

                ' select default tab
                Me.Fields.Tabs.SelectDefaultTab(True)

                ' initialise the view
                _view.Initialise()

            Catch ex As ZALRONOR.Common.Structures.ScreenDataException
                ' Screen data errors keep their own error type and user message; any other
                ' exception is reported as a GUI error with its stack trace.
                Me.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                Me.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
            Finally
                If Me.IsAbortAndClose Then
                    ' Any abort during building hands the screen to the main form as a critical
                    ' error.
                    My.Forms.MainForm.ScreenCriticalError(Me)
                End If
            End Try
        End Sub

        Public Overrides Sub ApplyInitialPermissions()
            ' tab permissions applied in TabChanged event

            With Me.Fields
                ' tabs
                .GridTab.ControlPermissions.ApplyPermissionType() ' change if needed for "Sub Screen Tab" permission request (should be Access/Hidden/Disable)
                .GridSaveButton.ControlPermissions.ApplyPermissionType()
                .ReportTab.ControlPermissions.ApplyPermissionType() ' change if needed for "Sub Screen Tab" permission request (should be Access/Hidden/Disable)

                ' filters
                .SupplierIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .ProductTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .ProductIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .DBSearchTextFilterTextBox.ControlPermissions.ApplyPermissionType()
                .IsActiveFilterCheckBox.ControlPermissions.ApplyPermissionType()


            End With
        End Sub

        ''' <summary>
        ''' Calls Refresh while IsInitialised is still False, so the main filters are always rebound
        ''' when the screen is shown. Drawing suspended here is resumed at the end of Refresh.
        ''' </summary>
        Public Overrides Sub ShowScreen()
            ' prepare to resume drawing
            '--------------------------
            Me.Fields.Tabs.SuspendDrawing()

            ' clear Main Filter Values (different from Main Query Parameters)
            ' (usually needed when coming back to the screen when there are changes on the parent screen
            '-----------------------------------------------------------------------------------------------------------
            WFSV.IsSuppressEvents = True
            ' Cache items are cleared while events are suppressed so the filter and grid change
            ' handlers do not fire during the reset.
            FILTER_PANEL_DATA.SupplierID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.ProductTypeID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.ProductID_CACHEITEM = Nothing
            Grid_DATA.CacheItem = Nothing ' do not use the clear method here as it also removes the sorting (and possibly not required to do so)
            Grid_DATA.SupplierID_CACHEITEM = Nothing
            Grid_DATA.ProductTypeID_CACHEITEM = Nothing
            Grid_DATA.ProductID_CACHEITEM = Nothing
            Me.Fields.Grid.Clear()
            WFSV.IsSuppressEvents = False

            ' refresh screen
            '---------------
            Me.Refresh()

            ' set initialised flag
            '---------------------
            Me.IsInitialised = True
        End Sub

        Public Overrides Sub Refresh()
            ' The condition below rebinds the main filters when the screen is not yet initialised,
            ' when the data binder is dirty, or when the shared filter cache no longer matches the
            ' fields. Otherwise the current filter values are kept.
            Try
                ' prepare to resume drawing
                '--------------------------
                Me.Fields.Tabs.SuspendDrawing()

                ' bind main filters IF (not already initialised AND not Dirty) OR Shared Filter Cache Item IS NOT VALID
                ' (filter panel isDirty flag cannot be used in here as it is always false)
                '----------------------------------------------------------------------------------------------------------
                If (Not (Me.IsInitialised AndAlso Not _dataBinder.IsDirty)) OrElse Not FILTER_PANEL_DATA.IsValid(Me.Fields) Then _dataBinder.RefreshMainFilters()

                ' handle isContentShowing and IsFilterButtonClicked
                '--------------------------------------------------
                If _dataBinder.Filters_IsValid Then
                    ' main filters are valid so leave IsFilterButtonClicked alone
                    Me.IsContentShowing = Me.IsFilterButtonClicked
                Else
                    ' Invalid main filters always hide the content, whatever the Filter button
                    ' state.
                    Me.IsContentShowing = False
                    Me.Fields.Tabs.SelectDefaultTab(False)
                End If
                ' Keeps the content panel and the collapse button state in step with
                ' IsContentShowing.
                SetContentPanelVisibility(Me.IsContentShowing) ' ensure consistency

                ' call TabChanged event for the selected tab to refresh the correct tab
                '----------------------------------------------------------------------
                Select Case Me.Fields.Tabs.SelectedTab
                    Case "Grid"
                        ' The grid reloads only while the content is showing, but its control
                        ' permissions are refreshed either way.
                        If Me.IsContentShowing Then _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
                        _businessLogic.Grid_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Refresh)
                    Case "Report"
                        If Me.IsContentShowing Then
                            ' The report is bound before its panel is displayed.
                            _dataBinder.ReportTab_BindReport()
                            _view.DisplayReportReportPanel()
                        End If
                End Select

                ' apply horizontal/vertical scrollbar size and shift for screens
                Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL).ResetScrollbars()

                ' set focus on the correct panel and control
                '-------------------------------------------
                Me.SelectInitialControl()

                ' refresh the main menu counts
                '-----------------------------
                If RENNONOR.IsRefreshMenuCount Then My.Forms.MainForm.RefreshMenuItems()

                ' expand/collapse the filter panel
                '---------------------------------
                If Me.IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
                    ' collapse filter panel
                    App.MainForm.CollapseFilterPanel(Me.IsContentShowing)
                Else
                    ' expand filter panel
                    App.MainForm.ExpandFilterPanel(Me.IsContentShowing)
                End If

                ' resume drawing
                '---------------
                Me.Fields.Tabs.ResumeDrawing()

                ' Error handling cached item exceptions
            Catch ex As ZALRONOR.Common.Structures.ScreenDataException
                Me.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                Me.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
            Finally
                If Me.IsAbortAndClose Then
                    ' ensure the main filters are bound the next time
                    '------------------------------------------------
                    Me.DataBinder.IsDirty = False
                    Me.Fields.Grid.IsDirty = False

                    ' ensure grid control permissions are removed since some things are not refreshed
                    '---------------------------------------------------------------------------------
                    Me.BusinessLogic.Grid_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Refresh)

                    ' Same critical error path as in Initialise.
                    My.Forms.MainForm.ScreenCriticalError(Me)
                End If
            End Try
        End Sub

        Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
            ' Needs _view, which exists only after Initialise.
            Return _view.CreateScreen()
        End Function

        Public Overrides Sub KeyDown(key As KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub

        Public Overrides Sub SelectNext()
            ' Fields and Tabs are Nothing before Initialise, so navigation does nothing then.
            If Not Me.Fields Is Nothing AndAlso Not Me.Fields.Tabs Is Nothing Then
                Me.Fields.Tabs.SelectNext()
            End If
        End Sub

        Public Overrides Sub SelectPrevious()
            If Not Me.Fields Is Nothing AndAlso Not Me.Fields.Tabs Is Nothing Then
                Me.Fields.Tabs.SelectPrevious()
            End If
        End Sub

        Public Overrides Sub SelectInitialControl()
            If Not Me.InitialControl Is Nothing Then
                ' set focus to the initial control once and only once
                Me.InitialControl.Focus() 'focus highlight
                Me.InitialControl.Select() ' both needed as needs to - Focus to visually indicate and Select so THAT tabs/KeyDown events will work)
            Else
                ' With no initial control set, focus falls back to the first filter.
                Me.SelectFirstFilter()
            End If
        End Sub

        Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
            ' wrap makes tabbing past the last control return to the first. tabStopOnly skips
            ' controls without a tab stop, and nested includes controls inside containers.
            Me.Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

        Friend Sub SelectFirstFilter()
            ' Relies on the collapse button coming just before the first filter in the tab order.
            Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).SelectNextControl(Me.Fields.FilterPanelCollapseButton, True, True, True, True) ' select collapse button so the cursor will be in the first filter
        End Sub

        Friend Sub SetContentPanelVisibility(isVisible As Boolean)
            With Me.Fields
                ' Looked up from the main form's dock. If the panel is not docked yet, this
                ' returns and leaves the collapse button unchanged.
                Dim panel = App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
                If panel Is Nothing Then Return

                ' show/hide the content panel
                panel.Visible = isVisible

                ' show/hide the collapse button (ZALRONOR only)
                If isVisible Then
                    ' The collapse button is usable only while the content panel is visible.
                    .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                Else
                    .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                End If
            End With
        End Sub

    End Class

End Namespace
