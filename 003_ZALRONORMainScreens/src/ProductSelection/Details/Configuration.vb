' Runs the product kit details screen. Initialise builds the fields, data binder, business logic,
' controller and view, each given this configuration, then picks the default tab and initialises
' the view. ShowScreen clears cached screen, filter and grid data, then calls Refresh, sets
' initial control values and marks the screen initialised. Refresh rebinds data only when needed,
' refreshes the selected tab, subtitle, state, focus and tab counts. Exceptions in Initialise or
' Refresh go to SetAbortAndClose, and the Finally block then reports a critical error to MainForm.
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Settings
Imports ZALRONOR.Common.Helpers

Namespace ProductSelection.Details

Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

    ''' <summary>
    ''' Collaborators are created lazily in Initialise and then kept, so later Initialise calls
    ''' reuse the same objects.
    ''' </summary>
    Private _view As View
    Private _dataBinder As DataBinder 
    Private _businessLogic As BusinessLogic
    Private _controller As Controller


    ''' <summary>
    ''' Stays False until ShowScreen finishes; while False, Refresh always rebinds the controls.
    ''' </summary>
    Public Property IsInitialised As Boolean = False
    ''' <summary>
    ''' Raised only while Refresh is deciding on and rebinding the ProductSelectionItem tab filters.
    ''' </summary>
    Public Property IsScreenTabFilterRefreshInProgress As Boolean = False
    ''' <summary>
    ''' False until the ProductSelectionItem tab has been refreshed once; while False, the first
    ''' refresh of that tab rebinds its filters.
    ''' </summary>
    Public Property ProductSelectionItemTab_IsInitialised As Boolean = False
    Public Property SpawnParameters() As SpawnParameters

    Public Overrides Sub Initialise(ByVal spawnParameters As ISpawnParameters)

        Me.SpawnParameters = spawnParameters
        Me.IsInitialised = False
        Me.ProductSelectionItemTab_IsInitialised = False

        ' Abort state is cleared first, so the Finally block below reacts only to failures from
        ' this run.
        ClearAbortAndClose()
        Me.ScreenTitle = "Product Kit Details"
        Try

            ' Each object is built only when still Nothing, so a second Initialise does not make a
            ' new Controller and register its event handlers twice.
            If _fields Is Nothing Then _fields = New Details.Fields(Me)
            If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
            If _businessLogic Is Nothing Then _businessLogic = New Details.BusinessLogic(Me)
            ' Order matters: the Controller constructor reads Fields and BusinessLogic to attach
            ' handlers, so both must exist before it is created.
            If _controller Is Nothing Then _controller = New Details.Controller(Me)
            If _view Is Nothing Then _view = New Details.View(Me)

            Fields.Tabs.SelectDefaultTab(True)

            ' this does some screen wide stuff and sets size.
            _view.Initialise()

        Catch ex As ZALRONOR.Common.Structures.ScreenDataException
            ' A ScreenDataException supplies its own error type, parameter text and user message;
            ' any other exception becomes ScreenUnhandledError, with the stack trace passed as the
            ' parameter text.
            SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
        Finally
            ' Runs on success or failure; the critical error is reported only when one of the
            ' handlers above set the abort flag.
            If IsAbortAndClose Then
            MainForm.ScreenCriticalError(Me)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Applies each control's configured permission type to the edit controls and their labels, the
    ''' action buttons, both tabs, both save buttons and the product type filter.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()
        With Me.Fields
            .ClientIDComboBox.ControlPermissions.ApplyPermissionType()
            .ClientIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .EndClientIDComboBox.ControlPermissions.ApplyPermissionType()
            .EndClientIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .IsActiveCheckBox.ControlPermissions.ApplyPermissionType()
            .IsActiveCheckBox_Label.ControlPermissions.ApplyPermissionType()
            .NotesTextBox.ControlPermissions.ApplyPermissionType()
            .NotesTextBox_Label.ControlPermissions.ApplyPermissionType()
            .ProductNameTextBox.ControlPermissions.ApplyPermissionType()
            .ProductNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .AddProductSelectionButton.ControlPermissions.ApplyPermissionType()
            .EditProductSelectionCopyButton.ControlPermissions.ApplyPermissionType()
            .DeleteButton.ControlPermissions.ApplyPermissionType()
            .MainTab.ControlPermissions.ApplyPermissionType()
            .MainSaveButton.ControlPermissions.ApplyPermissionType()
            .ProductSelectionItemTab.ControlPermissions.ApplyPermissionType()
            .ProductSelectionItemSaveButton.ControlPermissions.ApplyPermissionType()
            .ProductSelectionItem_ProductTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
       End With
    End Sub

    ''' <summary>
    ''' Tab drawing is suspended here; Refresh, called below, resumes it at its end.
    ''' </summary>
    Public Overrides Sub ShowScreen()
        Me.Fields.Tabs.SuspendDrawing()

        ' Event suppression is on while the filter combo box and grid are reset, and it is turned
        ' off again before Refresh runs.
        WFSV.IsSuppressEvents = True

        ' Main Tab 
        SCREENDATA.CacheItem = Nothing

        ' Product Selection Item Tab
        TAB_PRODUCTSELECTIONITEM_FILTER_DATA.ProductTypeID_CACHEITEM = Nothing
        ' Nulling the cache items, the filter selection and the grid contents discards anything
        ' left from an earlier showing of the screen.
        Me.Fields.ProductSelectionItem_ProductTypeIDFilterComboBox.SelectedValue = Nothing
        SCREENDATA.ClientIDComboBox_CACHEITEM = Nothing
        SCREENDATA.EndClientIDComboBox_CACHEITEM = Nothing
        ProductSelectionItemGrid_DATA.CacheItem = Nothing
        ProductSelectionItemGrid_DATA.ProductTypeID_CACHEITEM = Nothing
        ProductSelectionItemGrid_DATA.ProductID_CACHEITEM = Nothing
        ProductSelectionItemGrid_DATA.ProductOptionID_CACHEITEM = Nothing
        Me.Fields.ProductSelectionItemGrid.Clear()


        WFSV.IsSuppressEvents = False

        ' IsInitialised is still False here, so Refresh rebinds the controls; the flag is set only
        ' after initial values are applied.
        Me.Refresh()
        Me.DataBinder.SetControlInitialValues()
        Me.IsInitialised = True
    End Sub

    Public Overrides Sub Refresh()
        Try
            Fields.Tabs.SuspendDrawing()

            ' 1. Refresh the screen data item.
            If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then
                _dataBinder.RefreshControls()
            End If

            IsContentShowing = True

            ' Only the "Main" and "ProductSelectionItem" tab keys get tab-specific work; any other
            ' selection skips straight to the subtitle and state updates.
            Select Case Fields.Tabs.SelectedTab
                Case "Main"
                    _businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Refresh, Nothing)

                Case "ProductSelectionItem"

                    ' 1 Copy to Tab Filter DATA
                    Me.IsScreenTabFilterRefreshInProgress = True
                    ' 2 refresh tab filter data object and ProductTypeInstanceComboBox_VALUELIST
                    If Not Me.ProductSelectionItemTab_IsInitialised OrElse Not TAB_PRODUCTSELECTIONITEM_FILTER_DATA.IsValid(Me.Fields) Then
                        _dataBinder.RefreshTabFilters_ProductSelectionItemTab()
                    End If
                    Me.IsScreenTabFilterRefreshInProgress = False

                    ' 3 refresh grids on tab
                    If IsContentShowing Then
                        _businessLogic.RefreshGrids_ProductSelectionItemTab(Nothing, Nothing)
                    End If

                    ' 4 refresh control permissions for tab
                    _businessLogic.ProductSelectionItem_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Refresh, Nothing)

                    ' After this, later refreshes of the tab keep the current filters unless they
                    ' become invalid.
                    Me.ProductSelectionItemTab_IsInitialised = True

            End Select

            ' set screen Title
            Fields.HeaderPanelSubTitleLabel.Caption = _dataBinder.GetScreenSubTitle()

            _businessLogic.RefreshState()

            ' 5. Set the focus
            SelectInitialControl()

            ' 6. Place correct numbers on tabs.
            _businessLogic.ApplyTabCount()

            ' Menu item counts are refreshed only when the RENNONOR flag asks for it.
            If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

            Fields.Tabs.ResumeDrawing()


        Catch ex As ZALRONOR.Common.Structures.ScreenDataException
            SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
        Finally
            If IsAbortAndClose Then
                ' Clearing the dirty flag means a later Refresh is not forced to rebind by
                ' leftover edits from the failed pass.
                _dataBinder.IsDirty = False

                _businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Refresh, Nothing)
                MainForm.ScreenCriticalError(Me)
            End If
        End Try
    End Sub

    Public Overrides Function GetScreenView() As LayoutPanel
        ' Returns the layout produced by the view.
        Return _view.CreateScreen
    End Function

    Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)
        _businessLogic.KeyDown(key)
    End Sub

    Public Overrides Sub SelectNext()
        If Not Fields Is Nothing AndAlso Not Fields.Tabs Is Nothing Then
            Fields.Tabs.SelectNext()
        End If
    End Sub

    Public Overrides Sub SelectPrevious()
        If Not Fields Is Nothing AndAlso Not Fields.Tabs Is Nothing Then
            Fields.Tabs.SelectPrevious()
        End If
    End Sub

    ''' <summary>
    ''' Focuses the base class InitialControl when one is set; otherwise falls back to the first
    ''' tab-stop control in the content panel.
    ''' </summary>
    Public Overrides Sub SelectInitialControl()
        If Not MyBase.InitialControl Is Nothing Then
            MyBase.InitialControl.Focus()
            MyBase.InitialControl.Select()
        Else
            SelectFirstControl()
        End If
    End Sub

    Friend Sub SelectNextControl(ByVal currentControl As System.Windows.Forms.Control, ByVal isForward As Boolean)
        ' With wrap set, moving past the last tab stop returns to the first, and nested controls
        ' are included.
        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    Friend Sub SelectFirstControl()
        ' Starting from the panel itself and moving forward selects the first tab-stop control
        ' inside it.
        Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    ''' <summary>
    ''' Returned as Object, so the SelectNextControl calls above are resolved at run time on
    ''' whatever FindPanelById returns for the content panel.
    ''' </summary>
    Friend ReadOnly Property Screen() As Object
        Get
            Return ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing)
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

    Friend ReadOnly Property Fields() As Details.Fields
        Get
            Return _fields
        End Get
    End Property

End Class

End Namespace
