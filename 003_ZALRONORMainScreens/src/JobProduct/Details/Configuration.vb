' Coordinates a "Bill of Materials" screen. Initialise builds the screen's collaborators (fields,
' custom methods, data binder, business logic, controller and view), each given this instance, and
' selects the default tab. ShowScreen then clears cached filter selections and grids and calls
' Refresh. Refresh rebinds controls and filters when needed, decides from filter validity whether
' content shows, and loads only the grids or report for the selected tab. Errors from these steps
' set the abort flag and are reported to MainForm as a critical screen error. State is an
' immutable set of flags built in one constructor call.
Imports ZALRONOR.Common.CommonValueComboCacheItems
Imports ZALRONOR.Common.CustomerContactComboCacheItems
Imports ZALRONOR.Common.DiscountsComboCacheItems
Imports ZALRONOR.Common.Structures
Imports ZALRONOR.Common.Helpers
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.ComponentModel
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.Extensions
Imports RalnoRo.WinForms.Interfaces
Imports System.Windows.Forms
Imports RalnoRo.WinForms.Extensions
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Interfaces
Imports RalnoRo.WinForms.Controls.Constants
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Settings
Imports System
Imports System.ComponentModel
Imports ZALRONOR.Common.Interfaces
Imports System.Drawing
Imports RalnoRo.WinForms.Security

Namespace JobProduct.Details
    ''' <summary>
    ''' Holds the screen's collaborators, and exposes some of them through Friend properties so that
    ''' collaborators created with Me can reach one another through this class.
    ''' </summary>
    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

#Region "Fields"
        ''' <summary>
        ''' Each field is set only in Initialise, and only while it is Nothing, so a repeated
        ''' Initialise keeps the existing instances and only resets the flags.
        ''' </summary>
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
        Private _customMethods As CustomMethods
#End Region

#Region "Properties"
        ''' <summary>
        ''' Stays False until ShowScreen finishes; while False, Refresh always rebinds controls and
        ''' main filters.
        ''' </summary>
        Public Property IsInitialised As Boolean = False
        ''' <summary>
        ''' True only while Refresh rebuilds the filters of the JobProduct_Total or StockAllocation
        ''' tab.
        ''' </summary>
        Public Property IsScreenTabFilterRefreshInProgress As Boolean = False
        ''' <summary>
        ''' Reset by Initialise and set by Refresh after the tab's first visit, so the tab's filters
        ''' are rebuilt on the first visit or when invalid, not on every refresh.
        ''' </summary>
        Public Property JobProduct_TotalTab_IsInitialised As Boolean = False
        Public Property StockAllocationTab_IsInitialised As Boolean = False
        ''' <summary>
        ''' Starts True; when the filters are valid, Refresh shows content only if this is True.
        ''' </summary>
        Public Property IsFilterButtonClicked As Boolean = True
        Public Property SpawnParameters As SpawnParameters
        Friend Property CustomMethodResult As ICustomMethodResult

        ''' <summary>
        ''' Looks up the content panel on every call. Because it is typed Object, calls made on it,
        ''' such as the one in SelectNextControl, are bound late at run time.
        ''' </summary>
        Friend ReadOnly Property Screen As Object
            Get
                Return MyBase.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing)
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
        ''' Shadows the base member to expose the base's _fields as this screen's own Fields type.
        ''' </summary>
        Friend Shadows ReadOnly Property Fields As Fields
            Get
                Return MyBase._fields
            End Get
        End Property

        Friend ReadOnly Property CustomMethods As CustomMethods
            Get
                Return _customMethods
            End Get
        End Property
#End Region

#Region "Methods - Public"

        ''' <summary>
        ''' The cast sits before the Try, so an argument that is not a SpawnParameters throws to the
        ''' caller instead of reaching SetAbortAndClose. ClearAbortAndClose stops an abort from an
        ''' earlier run from triggering the Finally block.
        ''' </summary>
        Public Overrides Sub Initialise(ByVal spawnParams As ISpawnParameters)
            _SpawnParameters = CType(spawnParams, SpawnParameters)
            IsInitialised = False
            JobProduct_TotalTab_IsInitialised = False
            StockAllocationTab_IsInitialised = False
            ClearAbortAndClose()

            ScreenTitle = "Bill of Materials"

            Try

                If (MyBase._fields Is Nothing) Then MyBase._fields = New Fields(Me)
                If (_customMethods Is Nothing) Then _customMethods = New CustomMethods(Me)
                If (_dataBinder Is Nothing) Then _dataBinder = New DataBinder(Me)
                If (_businessLogic Is Nothing) Then _businessLogic = New BusinessLogic(Me)
                If (_controller Is Nothing) Then _controller = New Controller(Me)
                If (_view Is Nothing) Then _view = New View(Me)

                ' Custom methods are initialised before the default tab is selected and before the
                ' view is initialised.
                _customMethods.Initialise()

                Fields.Tabs.SelectDefaultTab(True)
                _view.Initialise()

            Catch ex As ScreenDataException
                SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As System.Exception
                SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
            Finally
                ' Runs whether or not a handler fired, but reports only when one of them set the
                ' abort flag.
                If IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me, Nothing)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Applies the configured permission type to each control listed; a control left off this
        ''' list is not touched here.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()

            With Fields
                'Apply initial control permissions.
                .EditJobButton.ControlPermissions.ApplyPermissionType()
                .ViewProductionListButton.ControlPermissions.ApplyPermissionType()
                .EditProductionListButton.ControlPermissions.ApplyPermissionType()
                .Main_AddJobProductButton.ControlPermissions.ApplyPermissionType()
                .Main_AddProductSelection_CreateFromJobButton.ControlPermissions.ApplyPermissionType()
                .Main_AddProductButton.ControlPermissions.ApplyPermissionType()
                .JobProduct_Total_EditReturnToStockListButton.ControlPermissions.ApplyPermissionType()
                .MainTab.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
                .JobProduct_TotalTab.ControlPermissions.ApplyPermissionType()
                .StockAllocationTab.ControlPermissions.ApplyPermissionType()
                .BOMCostingReportTab.ControlPermissions.ApplyPermissionType()
                .BOMSignOutSheetTab.ControlPermissions.ApplyPermissionType()
                .BOMCostingTab.ControlPermissions.ApplyPermissionType()
                .BOMSignOutTab.ControlPermissions.ApplyPermissionType()
                .ClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .JobIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .ProductTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .DBSearchTextFilterTextBox.ControlPermissions.ApplyPermissionType()
                .IsNotConsumableFilterCheckBox.ControlPermissions.ApplyPermissionType()
                .JobProduct_Total_IsPurchaseReqFilterCheckBox.ControlPermissions.ApplyPermissionType()
                .JobProduct_Total_IsOnOrderFilterCheckBox.ControlPermissions.ApplyPermissionType()
                .JobProduct_Total_IsInstockFilterCheckBox.ControlPermissions.ApplyPermissionType()
                .StockAllocation_PurchaseOrderIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            End With
        End Sub

        ''' <summary>
        ''' Drawing is suspended and events are suppressed while cached selections are cleared and
        ''' grids are emptied, so the clears do not run change handlers.
        ''' </summary>
        Public Overrides Sub ShowScreen()
            'Initialise controls.
            Fields.Tabs.SuspendDrawing()
            WFSV.IsSuppressEvents = True

            FILTER_PANEL_DATA.ClientID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.JobID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.ProductTypeID_CACHEITEM = Nothing

            ' The tri-state checkboxes are set to an explicit False rather than Nothing.
            Fields.JobProduct_Total_IsPurchaseReqFilterCheckBox.IsChecked = New Nullable(Of Boolean)(False) 'False
            Fields.JobProduct_Total_IsOnOrderFilterCheckBox.IsChecked = New Nullable(Of Boolean)(False) 'False
            Fields.JobProduct_Total_IsInstockFilterCheckBox.IsChecked = New Nullable(Of Boolean)(False) 'False

            TAB_STOCKALLOCATION_FILTER_DATA.PurchaseOrderID_CACHEITEM = Nothing
            Fields.StockAllocation_PurchaseOrderIDFilterComboBox.SelectedValue = Nothing

            Grid_DATA.CacheItem = Nothing
            Grid_DATA.ChildCacheItem = Nothing
            Grid_DATA.ProductOptionID_CACHEITEM = Nothing
            Fields.Grid.Clear()

            JobProduct_TotalGrid_DATA.CacheItem = Nothing
            JobProduct_TotalGrid_DATA.ChildCacheItem = Nothing
            Fields.JobProduct_TotalGrid.Clear()

            StockAllocationGrid_DATA.CacheItem = Nothing
            Fields.StockAllocationGrid.Clear()

            BOMCostingGrid_DATA.CacheItem = Nothing
            Fields.BOMCostingGrid.Clear()

            BOMSignOutGrid_DATA.CacheItem = Nothing
            Fields.BOMSignOutGrid.Clear()

            ' Events are turned back on before Refresh. Because IsInitialised is still False at
            ' this point, Refresh rebinds everything.
            WFSV.IsSuppressEvents = False
            Refresh()

            ' Initial values are applied after Refresh has bound the controls. Only then is
            ' IsInitialised set, so later refreshes skip rebinding unless the binder is dirty.
            _dataBinder.SetControlInitialValues()

            'Set flag.
            IsInitialised = True
        End Sub

        ''' <summary>
        ''' Order matters: bind controls, then filters, then decide visibility, then load the
        ''' selected tab, then refresh state, focus, menu counts and the filter panel.
        ''' </summary>
        Public Overrides Sub Refresh()
            Try
                Fields.Tabs.SuspendDrawing()

                'Refresh applicable controls.
                If (Not IsInitialised OrElse _dataBinder.IsDirty) Then
                    ' Runs before the first show, or when the binder reports unsaved changes.
                    _dataBinder.RefreshControls()
                End If

                ' The first clause reduces to "not initialised or dirty". Traced: with
                ' IsInitialised True, IsDirty False and valid filter data, the main filters are
                ' not rebuilt; with invalid filter data they are.
                If (Not (IsInitialised AndAlso Not (_dataBinder.IsDirty)) OrElse (Not FILTER_PANEL_DATA.IsValid(Fields))) Then
                    _dataBinder.RefreshMainFilters()
                End If

                'Check filters.
                If Not (_dataBinder.Filters_IsValid()) Then
                    ' Invalid filters hide the content and move back to the default tab.
                    MyBase.IsContentShowing = False
                    Fields.Tabs.SelectDefaultTab(False)
                    'Refresh.
                Else
                    ' With valid filters, content appears only after the filter button has been
                    ' clicked.
                    MyBase.IsContentShowing = Me.IsFilterButtonClicked
                End If

                'Show correct panels.
                SetContentPanelVisibility(MyBase.IsContentShowing)

                ' Tabs are matched by name; a name not listed here only gets the shared steps
                ' after the Select.
                Select Case Fields.Tabs.SelectedTab

                    Case "Main"
                        ' Main-tab permissions are refreshed even when content is hidden.
                        If (MyBase.IsContentShowing) Then _businessLogic.RefreshGrids_MainTab(Nothing, Nothing)
                        _businessLogic.Main_RefreshControlPermissions()

                    Case "JobProduct_Total"
                        'a. Check filters.
                        IsScreenTabFilterRefreshInProgress = True

                        ' Tab filters are rebuilt on the first visit since Initialise, or when the
                        ' stored tab filter data is invalid. The initialised flag is then set even
                        ' if content is hidden.
                        If (Not JobProduct_TotalTab_IsInitialised OrElse Not TAB_JOBPRODUCT_TOTAL_FILTER_DATA.IsValid(Fields)) Then
                            _dataBinder.RefreshTabFilters_JobProduct_TotalTab()
                        End If

                        IsScreenTabFilterRefreshInProgress = False

                        'c. Refresh.
                        If (MyBase.IsContentShowing) Then _businessLogic.RefreshGrids_JobProduct_TotalTab(Nothing, Nothing)
                        ' Set after the grids load, so an exception in the grid refresh leaves the
                        ' tab uninitialised for the next Refresh.
                        JobProduct_TotalTab_IsInitialised = True

                    Case "StockAllocation"
                        'a. Check filters.
                        IsScreenTabFilterRefreshInProgress = True

                        If (Not StockAllocationTab_IsInitialised OrElse Not TAB_STOCKALLOCATION_FILTER_DATA.IsValid(Fields)) Then
                            _dataBinder.RefreshTabFilters_StockAllocationTab()
                        End If

                        IsScreenTabFilterRefreshInProgress = False

                        'Refresh.
                        If (MyBase.IsContentShowing) Then _businessLogic.RefreshGrids_StockAllocationTab(Nothing, Nothing)
                        StockAllocationTab_IsInitialised = True

                    Case "BOMCostingReport"

                        ' Report tabs bind and display their report only when content is showing;
                        ' otherwise nothing is drawn.
                        If (MyBase.IsContentShowing) Then
                            _dataBinder.BOMCostingReportTab_BindReport()
                            _view.DisplayBOMCostingReportReportPanel()
                        End If

                    Case "BOMSignOutSheet"

                        If (MyBase.IsContentShowing) Then
                            _dataBinder.BOMSignOutSheetTab_BindReport()
                            _view.DisplayBOMSignOutSheetReportPanel()
                        End If

                    Case "BOMCosting"

                        ' The costing and sign-out grids load only when content is showing.
                        If (MyBase.IsContentShowing) Then _businessLogic.RefreshGrids_BOMCostingTab(Nothing, Nothing)

                    Case "BOMSignOut"

                        If (MyBase.IsContentShowing) Then _businessLogic.RefreshGrids_BOMSignOutTab(Nothing, Nothing)

                End Select

                'Reset scrollbars for filter panel.
                MyBase.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL, Nothing).ResetScrollbars()

                'Refresh state.
                ' The state reads the bill of materials grid's data, which Filter clears, so another
                ' tab loads it too; without it the Main tab stays disabled.
                If MyBase.IsContentShowing AndAlso Fields.Tabs.SelectedTab <> "Main" Then _businessLogic.RefreshGrids_MainTab(Nothing, Nothing)
                ' Runs after this pass has loaded the grids, so the state is worked out from the
                ' current data.
                _businessLogic.RefreshState()

                'Set focus if applicable.
                SelectInitialControl()

                'Update menu item counts.
                If (RENNONOR.IsRefreshMenuCount) Then MainForm.RefreshMenuItems()

                'Expand / Collapse Filter Panel
                If MyBase.IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
                    ' Collapses only when content is showing and the auto-collapse setting is on;
                    ' otherwise the filter panel is expanded.
                    App.MainForm.CollapseFilterPanel(MyBase.IsContentShowing)
                Else
                    App.MainForm.ExpandFilterPanel(MyBase.IsContentShowing)
                End If

                Fields.Tabs.ResumeDrawing()
            Catch ex As ScreenDataException
                SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As System.Exception
                SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
            Finally
                If (IsAbortAndClose) Then
                    ' On abort, the dirty flag is cleared and Main-tab permissions are reapplied
                    ' before the error is reported.
                    _dataBinder.IsDirty = False
                    _businessLogic.Main_RefreshControlPermissions()
                    MainForm.ScreenCriticalError(Me, Nothing)
                End If
            End Try
        End Sub

        Public Overrides Function GetScreenView() As LayoutPanel
            Return _view.CreateScreen()
        End Function

        Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)
            ' Key handling is passed entirely to the business logic.
            _businessLogic.KeyDown(key)
        End Sub

        Public Overrides Sub SelectNext()
            ' Guards against calls made before Initialise has created Fields.
            If (Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing) Then
                Fields.Tabs.SelectNext()
            End If
        End Sub

        Public Overrides Sub SelectPrevious()
            If (Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing) Then
                Fields.Tabs.SelectPrevious()
            End If
        End Sub

        Public Overrides Sub SelectInitialControl()
            ' A control set explicitly takes priority; it is given focus and then selected.
            If (MyBase.InitialControl IsNot Nothing) Then
                MyBase.InitialControl.Focus()
                MyBase.InitialControl.Select()
            Else
                'If no initial control has been explicitly set, then by default select the first control (on the selected tab).
                SelectFirstFilter()
            End If
        End Sub

#End Region

#Region "Methods - Internal"

        ''' <summary>Selects the next focusable control within current tab.</summary>
        Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
            ' With wrap on, moving past the last tab stop goes back to the first; nested lets it
            ' reach controls inside child containers.
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

        ''' <summary>Selects the first filter.</summary>
        Friend Sub SelectFirstFilter()
            ' Starts from the collapse button, so the first tab-stop control after it in the
            ' expanded filter panel is selected.
            CType(MyBase.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing), Control).SelectNextControl(ctl:=Fields.FilterPanelCollapseButton, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

        Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)
            With Fields
                ' Looks up the content panel through the main form's dock rather than
                ' ScreenWindow, and does nothing if the panel is absent.
                Dim mainPanel As LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
                If (mainPanel Is Nothing) Then Exit Sub
                mainPanel.Visible = isVisible

                If (isVisible) Then
                    ' The collapse button is editable only while content is visible; otherwise it
                    ' is set to Ignored.
                    .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable
                Else
                    .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Ignored
                End If
            End With
        End Sub
#End Region

    End Class

    ''' <summary>
    ''' All flags are False in a default instance; they are set only through the constructor.
    ''' </summary>
    Public Structure State
        Public ReadOnly Property HasNoJobIDFilterOrHasNoGridDataCacheItem As Boolean
        Public ReadOnly Property JobIDFilter_HasNoOpenProductionList As Boolean
        Public ReadOnly Property JobIDFilter_HasOpenProductionList As Boolean
        Public ReadOnly Property JobIDFilter_IsNotCurrent As Boolean
        Public ReadOnly Property JobIDFilter_IsNotReadyToPurchase As Boolean

        Public Sub New(ByVal HasNoJobIDFilterOrHasNoGridDataCacheItem As Boolean, ByVal JobIDFilter_HasNoOpenProductionList As Boolean, ByVal JobIDFilter_HasOpenProductionList As Boolean, ByVal JobIDFilter_IsNotCurrent As Boolean, ByVal JobIDFilter_IsNotReadyToPurchase As Boolean)
            ' VB names are case-insensitive, so each parameter hides its property, and the
            ' underscore-prefixed backing fields of the ReadOnly auto-properties are assigned
            ' instead.
            _HasNoJobIDFilterOrHasNoGridDataCacheItem = HasNoJobIDFilterOrHasNoGridDataCacheItem
            _JobIDFilter_HasNoOpenProductionList = JobIDFilter_HasNoOpenProductionList
            _JobIDFilter_HasOpenProductionList = JobIDFilter_HasOpenProductionList
            _JobIDFilter_IsNotCurrent = JobIDFilter_IsNotCurrent
            _JobIDFilter_IsNotReadyToPurchase = JobIDFilter_IsNotReadyToPurchase
        End Sub
    End Structure
End Namespace
