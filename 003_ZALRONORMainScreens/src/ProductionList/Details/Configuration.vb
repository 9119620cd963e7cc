Imports ZALRONOR.Common
Imports ZALRONOR.Common.Enums
Imports ZALRONOR.Common.Structures
Imports ZALRONOR.Common.Transfer
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Text
Imports ZALRONOR.Common.Collections
Imports ZALRONOR.Common.Dates
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Properties
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Objects
Imports RalnoRo.WinForms.Structures
Imports RalnoRo.WinForms.Utilities
Imports RalnoRo.WinForms.Collections
Imports RalnoRo.WinForms.Events

Namespace ProductionList.Details

''' <summary>
''' Owns the screen's helpers and routes the framework's lifecycle calls (Initialise, ShowScreen,
''' Refresh) to them. Each helper is created once and reused when the screen is initialised again.
''' </summary>
Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

    Dim _view As View
    Dim _dataBinder As DataBinder
    Dim _businessLogic As BusinessLogic
    Dim _controller As Controller
    Dim _customMethods As CustomMethods

    ''' <summary>
    ''' Stays False until ShowScreen has finished. While False, Refresh reloads controls and filters
    ''' without checking whether the cached data is still valid.
    ''' </summary>
    Public Property IsInitialised As Boolean = False
    ''' <summary>
    ''' Defaults to True, so content appears on the first refresh whose filters are valid.
    ''' </summary>
    Public Property IsFilterButtonClicked As Boolean = True
    Public Property SpawnParameters As SpawnParameters
    Friend Property CustomMethodResult As ZALRONOR.Common.Structures.ICustomMethodResult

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
            Return _fields
        End Get
    End Property

    Friend ReadOnly Property CustomMethods As CustomMethods
        Get
            Return _customMethods
        End Get
    End Property

    Public Overrides Sub Initialise(ByVal spawnParameters As ISpawnParameters)
        Me.SpawnParameters = spawnParameters
        ' Reset so that any Refresh during re-initialisation performs a full reload.
        IsInitialised = False
        ClearAbortAndClose()
        ScreenTitle = "Production Pick List Items"

        Try

            ' Creating helpers only when they are Nothing keeps the same instances across
            ' re-initialisation.
            If _fields Is Nothing Then
                _fields = New Fields(Me)
            End If

            If _customMethods Is Nothing Then
                _customMethods = New CustomMethods(Me)
            End If

            If _dataBinder Is Nothing Then
                _dataBinder = New DataBinder(Me)
            End If

            If _businessLogic Is Nothing Then
                _businessLogic = New BusinessLogic(Me)
            End If

            ' The Controller constructor attaches handlers to Fields and BusinessLogic, so both
            ' must exist first. Because it is built only once, the handlers are never attached
            ' twice.
            If _controller Is Nothing Then
                _controller = New Controller(Me)
            End If

            If _view Is Nothing Then
                _view = New View(Me)
            End If

            _customMethods.Initialise()
            Me.Fields.Tabs.SelectDefaultTab(True)
            _view.Initialise()

        Catch ex As ScreenDataException
            SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
        Finally
            ' Runs after either catch, so any abort during setup closes the screen.
            If IsAbortAndClose Then
                MainForm.ScreenCriticalError(Me, Nothing)
            End If
        End Try

    End Sub

    ''' <summary>
    '''  Apply the initial permission levels for all controls on the screent 
    ''' </summary>
    ''' <remarks>This generated method cannot be modified.</remarks>
    Public Overrides Sub ApplyInitialPermissions()
        With Fields
            .ConfirmProductionListButton.ControlPermissions.ApplyPermissionType()
            .DiscardProductionListButton.ControlPermissions.ApplyPermissionType()
            .ViewStock_MovementButton.ControlPermissions.ApplyPermissionType()
            .ViewJobProductButton.ControlPermissions.ApplyPermissionType()

            .MainTab.ControlPermissions.ApplyPermissionType()
            .MainSaveButton.ControlPermissions.ApplyPermissionType()

            .ReportTab.ControlPermissions.ApplyPermissionType()
            .ProductTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .DBSearchTextFilterTextBox.ControlPermissions.ApplyPermissionType()

        End With
    End Sub

    ''' <summary>
    ''' Show the screen for the first time
    ''' </summary>
    ''' <remarks>
    ''' This method will be called on startup and when the screen requires a full reset after
    ''' having previously being shown.
    ''' </remarks>
    Public Overrides Sub ShowScreen()

        ' Drawing is resumed at the end of the Refresh call below.
        Fields.Tabs.SuspendDrawing()

        'Suppress Control Events
        WFSV.IsSuppressEvents = True

        'Cleared Cached DataBinder Items
        SCREENDATA.CacheItem = Nothing
        FILTER_PANEL_DATA.ProductTypeID_CACHEITEM = Nothing
        ProductionListItemGrid_DATA.CacheItem = Nothing
        ProductionListItemGrid_DATA.ProductTypeID_CACHEITEM = Nothing
        ProductionListItemGrid_DATA.ProductID_CACHEITEM = Nothing
        ProductionListItemGrid_DATA.ProductOptionID_CACHEITEM = Nothing
        ProductionListItemGrid_DATA.StockLocationID_CACHEITEM = Nothing

        'Perform a complete reset on any controls that require it.
        Fields.ProductionListItemGrid.Clear()

        'Reenable Control Events
        WFSV.IsSuppressEvents = False

        'Refresh Screen
        Refresh()

        'Initialise the control values
        DataBinder.SetControlInitialValues()

        ' Set only after the refresh and initial values, so the refresh above always reloads
        ' controls and filters.
        IsInitialised = True

    End Sub

    ''' <summary>
    ''' Refresh the screen with the latest values from the database and the current
    ''' environment, routing to the correct datalayer and processing steps.
    ''' </summary>
    ''' <remarks>
    ''' This method will be called when a custom refresh is required by any control on the screen.
    ''' </remarks>
    Public Overrides Sub Refresh()
        Try

            Fields.Tabs.SuspendDrawing()

            ' Reloads unless the screen is initialised, has no unsaved changes and its cached data
            ' is valid. For example, a screen that is initialised but dirty is reloaded.
            If Not (IsInitialised AndAlso Not _dataBinder.IsDirty) OrElse Not SCREENDATA.IsValid() Then
                _dataBinder.RefreshControls()
            End If

            If Not (IsInitialised AndAlso Not _dataBinder.IsDirty) OrElse Not FILTER_PANEL_DATA.IsValid(Fields) Then
                _dataBinder.RefreshMainFilters()
            End If

            ' Invalid filters hide the content even after the Filter button has been clicked.
            If Not _dataBinder.Filters_IsValid Then
                IsContentShowing = False

                'Tabs must be hidden if the filter criteria is invalid.
                Fields.Tabs.SelectDefaultTab(False)
            Else
                IsContentShowing = IsFilterButtonClicked
            End If

            SetContentPanelVisibility(IsContentShowing)

            'Refresh the currently selected content
            Select Case Fields.Tabs.SelectedTab
                ' Grids are loaded only when content is visible, but permissions are refreshed in
                ' either case.
                Case "Main"
                    If IsContentShowing Then
                        _businessLogic.RefreshGrids_MainTab(Nothing, Nothing)
                    End If
                    _businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Refresh, Nothing)
                Case "Report"
                    ' The report is bound only when content is showing, which avoids running it
                    ' with invalid filters.
                    If IsContentShowing Then
                        _dataBinder.ReportTab_BindReport()
                        _view.DisplayReportReportPanel()
                    End If
            End Select

            'Refresh the Screen Header SubTitle
            Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle()

            'Force the filter panel to resize itself in order to update its scrollbar visibility.
            ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL, Nothing).ResetScrollbars()

            _businessLogic.RefreshState()
            SelectInitialControl()

            If RENNONOR.IsRefreshMenuCount Then
                MainForm.RefreshMenuItems()
            End If

            'Collapse the filters panel if requested from the settings
            If IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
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
            ' Clearing IsDirty first means the permission refresh below sees a screen with no
            ' unsaved changes before it closes.
            If IsAbortAndClose Then
                DataBinder.IsDirty = False
                BusinessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Refresh, Nothing)
                MainForm.ScreenCriticalError(Me, Nothing)
            End If
        End Try


    End Sub

    ''' <summary>
    ''' Generates the view of the screen.
    ''' </summary>
    ''' <returns>Returns the top level panel of the generated screen.</returns>
    ''' <remarks></remarks>
    Public Overrides Function GetScreenView() As LayoutPanel
        Return _view.CreateScreen
    End Function


    ''' <summary>
    ''' Handles the global keydown event of the screen.
    ''' </summary>
    ''' <param name="key">The keyboard event object.</param>
    ''' <remarks></remarks>
    Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)
        _businessLogic.KeyDown(key)
    End Sub

    ''' <summary>
    ''' Select the Next tab or gridtab
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub SelectNext()
        If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then
            Fields.Tabs.SelectNext()
        End If
    End Sub

    ''' <summary>
    ''' Selects the Previous tab or gridtab
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub SelectPrevious()
        If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then
            Fields.Tabs.SelectPrevious()
        End If
    End Sub

    ''' <summary>
    ''' Generated method, DO NOT CHANGE
    ''' Selects the initial control on the screen.
    ''' </summary>
    ''' <remarks>This generated method cannot be modified.
    ''' Override SelectInitialControl to modify.</remarks>
    Public Overrides Sub SelectInitialControl()
        ' An explicitly set InitialControl takes precedence over the first filter.
        If InitialControl IsNot Nothing Then
            InitialControl.Focus()
            InitialControl.Select()
        Else
            SelectFirstFilter()
        End If
    End Sub

    ''' <summary>
    ''' Selects the next control on the screen based on a current control.
    ''' </summary>
    ''' <param name="currentControl">The current control.</param>
    ''' <param name="isForward">Whether to select next or previous.</param>
    ''' <remarks></remarks>
    Friend Sub SelectNextControl(ByVal currentControl As System.Windows.Forms.Control, ByVal isForward As Boolean)
        ' Screen is typed Object, so this call is late-bound. The arguments mean tab stops only,
        ' nested controls included, wrapping at the end.
        Screen.SelectNextControl(currentControl, isForward, True, True, True)
    End Sub

    Friend Sub SelectFirstFilter()
        ' Moving forward from the collapse button lands on the first tab stop after it, which is
        ' the first filter.
        ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
    End Sub

    ''' <summary>
    ''' Returns without changes when the content panel is not docked, which also leaves the collapse
    ''' button's permission as it was.
    ''' </summary>
    Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)
        With Fields
            Dim contentPanel As LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)

            If contentPanel Is Nothing Then
                Exit Sub
            End If

            contentPanel.Visible = isVisible

            If isVisible Then
                ' The filter panel may be collapsed only while content is showing, so it cannot be
                ' hidden with nothing shown beneath it.
                .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.FullControl
            Else
                .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.NoAccess
            End If
        End With
    End Sub

End Class
End Namespace

Namespace ProductionList.Details

''' <summary>
''' IsNotUnconfirmed and IsUnconfirmed are stored separately. Nothing here keeps them opposite to
''' each other.
''' </summary>
Public Structure State

    Public ReadOnly Property Add As Boolean
    Public ReadOnly Property Edit As Boolean
    Public ReadOnly Property IsNotUnconfirmed As Boolean
    Public ReadOnly Property IsUnconfirmed As Boolean

    Sub New(ByVal Add As Boolean, ByVal [Edit] As Boolean, ByVal IsNotUnconfirmed As Boolean, ByVal IsUnconfirmed As Boolean)
        Me.Add = Add
        Me.Edit = [Edit]
        Me.IsNotUnconfirmed = IsNotUnconfirmed
        Me.IsUnconfirmed = IsUnconfirmed
    End Sub

End Structure
End Namespace
