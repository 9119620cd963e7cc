' Runs the Job Details screen. It creates the screen's fields, custom methods, data binder,
' business logic, controller and view, hands each of them a reference back to this configuration,
' and then drives the screen through its lifecycle. The required order is Initialise, then
' ShowScreen, then Refresh. ShowScreen clears cached combo and grid data, then calls Refresh, then
' stores the controls' initial values. Refresh rebinds the controls when needed and updates the
' selected tab, the header, the state, the tab counts and the traffic light. Exceptions in
' Initialise and Refresh become an abort-and-close that is reported to
' MainForm.ScreenCriticalError.
Imports RalnoRo.WinForms.Constants
Imports ZALRONOR.Common.Structures
Imports ZALRONOR.Common.Helpers
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Settings

Namespace Job.Details

    ''' <summary>
    ''' Holds the screen's collaborator objects and overrides the base configuration's lifecycle
    ''' hooks. Other code reaches those objects through the Friend accessors below.
    ''' </summary>
    Public Class Configuration : Inherits [RalnoRo].WinForms.Base.Configuration

#Region "Properties"
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
        Private _customMethods As CustomMethods
        ''' <summary>
        ''' Is reset to False at the start of every Initialise and set to True only as the last step
        ''' of ShowScreen. Refresh combines it with DataBinder.IsDirty to decide whether the
        ''' controls are rebound.
        ''' </summary>
        Private _IsInitialised As Boolean = False
        ''' <summary>
        ''' Is set from the Initialise argument on every call, before anything else in the screen is
        ''' built.
        ''' </summary>
        Private _SpawnParameters As SpawnParameters
        Private _CustomMethodResult As ICustomMethodResult

#End Region

#Region "Properties - Public Accessor"
        Public Property IsInitialised As Boolean
            Get
                Return _IsInitialised
            End Get
            Set(value As Boolean)
                _IsInitialised = value
            End Set
        End Property
        Public Property SpawnParameters As SpawnParameters
            Get
                Return _SpawnParameters
            End Get
            Set(value As SpawnParameters)
                _SpawnParameters = value
            End Set
        End Property
#End Region

#Region "Properties - Internal Accessor"
        Friend Property CustomMethodResult As ICustomMethodResult
            Get
                Return _CustomMethodResult
            End Get
            Set(value As ICustomMethodResult)
                _CustomMethodResult = value
            End Set
        End Property
        ''' <summary>
        ''' Looks up the content panel by its id each time it is read, so it always returns the
        ''' panel currently in ScreenWindow. The result is typed Object, so the SelectNextControl
        ''' calls made on it are resolved at run time.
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
                Return _fields
            End Get
        End Property
        Friend ReadOnly Property CustomMethods() As CustomMethods
            Get
                Return _customMethods
            End Get
        End Property
#End Region

#Region "Initialise"
        ''' <summary>
        ''' Each collaborator is created only if its field is still Nothing. Calling Initialise
        ''' again on the same instance therefore keeps the existing objects, but it still re-runs
        ''' custom-method initialisation, default tab selection and view initialisation.
        ''' </summary>
        Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)
            Me.SpawnParameters = spawnParameters

            IsInitialised = False
            ' Clears any abort state left by an earlier run, so the check in Finally reflects only
            ' this call.
            ClearAbortAndClose()
            ScreenTitle = "Job Details"

            Try
                With Me
                    ' Fields is created first and the View last, and each constructor is passed
                    ' this configuration.
                    If _fields Is Nothing Then _fields = New Fields(Me)
                    If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
                    If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                    If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                    If _controller Is Nothing Then _controller = New Controller(Me)
                    If _view Is Nothing Then _view = New View(Me)

                    ' The custom methods are initialised and the default tab is selected before
                    ' the view initialises.
                    _customMethods.Initialise()
                    Fields.Tabs.SelectDefaultTab(True)
                    _view.Initialise()
                End With
            Catch ex As ScreenDataException
                ' A ScreenDataException passes its own error type, parameter text and user message
                ' straight through to the abort.
                SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch exception As Exception
                ' Any other exception is recorded as ScreenUnhandledError, with the stack trace
                ' used as the parameter text.
                SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, exception.Message, exception.StackTrace)
            Finally
                ' Finally runs after either Catch, so a failed Initialise is reported to the main
                ' form exactly once. A successful one reports nothing.
                If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
            End Try


        End Sub

        ''' <summary>
        ''' Applies the configured permission type to every field control and to its label, then to
        ''' the action buttons and the tabs, which have no labels. A control added to Fields but not
        ''' listed here gets no initial permission applied.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()
            With Fields
                .AddedByUserDisplayNameTextBox.ControlPermissions.ApplyPermissionType()
                .AddedByUserDisplayNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .AddedDateTimeTextBox.ControlPermissions.ApplyPermissionType()
                .AddedDateTimeTextBox_Label.ControlPermissions.ApplyPermissionType()
                .BuildTypeIDComboBox.ControlPermissions.ApplyPermissionType()
                .BuildTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .CabTypeIDComboBox.ControlPermissions.ApplyPermissionType()
                .CabTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .ChassisColourTextBox.ControlPermissions.ApplyPermissionType()
                .ChassisColourTextBox_Label.ControlPermissions.ApplyPermissionType()
                .ChassisNoTextBox.ControlPermissions.ApplyPermissionType()
                .ChassisNoTextBox_Label.ControlPermissions.ApplyPermissionType()
                .ClientIDComboBox.ControlPermissions.ApplyPermissionType()
                .ClientIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .CompletionDateTextBox.ControlPermissions.ApplyPermissionType()
                .CompletionDateTextBox_Label.ControlPermissions.ApplyPermissionType()
                .EndClientIDComboBox.ControlPermissions.ApplyPermissionType()
                .EndClientIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .FileLocationTextBox.ControlPermissions.ApplyPermissionType()
                .FileLocationTextBox_Label.ControlPermissions.ApplyPermissionType()
                .GVWTextBox.ControlPermissions.ApplyPermissionType()
                .GVWTextBox_Label.ControlPermissions.ApplyPermissionType()
                .HeightDimensionTypeIDComboBox.ControlPermissions.ApplyPermissionType()
                .HeightDimensionTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .IsNextJobBatchCheckBox.ControlPermissions.ApplyPermissionType()
                .IsNextJobBatchCheckBox_Label.ControlPermissions.ApplyPermissionType()
                .IsReadyToPurchaseCheckBox.ControlPermissions.ApplyPermissionType()
                .IsReadyToPurchaseCheckBox_Label.ControlPermissions.ApplyPermissionType()
                .IsVehicleOnSiteCheckBox.ControlPermissions.ApplyPermissionType()
                .IsVehicleOnSiteCheckBox_Label.ControlPermissions.ApplyPermissionType()
                .JobByUIDComboBox.ControlPermissions.ApplyPermissionType()
                .JobByUIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .JobNoTextBox.ControlPermissions.ApplyPermissionType()
                .JobNoTextBox_Label.ControlPermissions.ApplyPermissionType()
                .JobPriceTextBox.ControlPermissions.ApplyPermissionType()
                .JobPriceTextBox_Label.ControlPermissions.ApplyPermissionType()
                .JobStatusNameTextBox.ControlPermissions.ApplyPermissionType()
                .JobStatusNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .LengthDimensionTypeIDComboBox.ControlPermissions.ApplyPermissionType()
                .LengthDimensionTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .ManufacturerIDComboBox.ControlPermissions.ApplyPermissionType()
                .ManufacturerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .NoOfAxlesTextBox.ControlPermissions.ApplyPermissionType()
                .NoOfAxlesTextBox_Label.ControlPermissions.ApplyPermissionType()
                .NotesTextBox.ControlPermissions.ApplyPermissionType()
                .NotesTextBox_Label.ControlPermissions.ApplyPermissionType()
                .PORefTextBox.ControlPermissions.ApplyPermissionType()
                .PORefTextBox_Label.ControlPermissions.ApplyPermissionType()
                .ProductionYearTextBox.ControlPermissions.ApplyPermissionType()
                .ProductionYearTextBox_Label.ControlPermissions.ApplyPermissionType()
                .QuoteNoTextTextBox.ControlPermissions.ApplyPermissionType()
                .QuoteNoTextTextBox_Label.ControlPermissions.ApplyPermissionType()
                .QuotePriceTextBox.ControlPermissions.ApplyPermissionType()
                .QuotePriceTextBox_Label.ControlPermissions.ApplyPermissionType()
                .StartDateDatePicker.ControlPermissions.ApplyPermissionType()
                .StartDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
                .TargetCompletionDateDatePicker.ControlPermissions.ApplyPermissionType()
                .TargetCompletionDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
                .TotalOptionPriceExcVATTextBox.ControlPermissions.ApplyPermissionType()
                .TotalOptionPriceExcVATTextBox_Label.ControlPermissions.ApplyPermissionType()
                .VehicleHeightTextBox.ControlPermissions.ApplyPermissionType()
                .VehicleHeightTextBox_Label.ControlPermissions.ApplyPermissionType()
                .VehicleLengthTextBox.ControlPermissions.ApplyPermissionType()
                .VehicleLengthTextBox_Label.ControlPermissions.ApplyPermissionType()
                .VehicleWidthTextBox.ControlPermissions.ApplyPermissionType()
                .VehicleWidthTextBox_Label.ControlPermissions.ApplyPermissionType()
                .WidthDimensionTypeIDComboBox.ControlPermissions.ApplyPermissionType()
                .WidthDimensionTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .ClientContactIDComboBox.ControlPermissions.ApplyPermissionType()
                .ClientContactIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .VehicleModelIDComboBox.ControlPermissions.ApplyPermissionType()
                .VehicleModelIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .AdditionalNotesTextBox.ControlPermissions.ApplyPermissionType()
                .AdditionalNotesTextBox_Label.ControlPermissions.ApplyPermissionType()
                .MarkAsCompleteButton.ControlPermissions.ApplyPermissionType()
                .CancelJobButton.ControlPermissions.ApplyPermissionType()
                .DeleteButton.ControlPermissions.ApplyPermissionType()
                .EditJob_CopyButton.ControlPermissions.ApplyPermissionType()
                .Main_EditQuoteButton.ControlPermissions.ApplyPermissionType()
                .Main_FileLocationSelectorButton.ControlPermissions.ApplyPermissionType()
                .Main_ExtViewFileFolderButton.ControlPermissions.ApplyPermissionType()
                .Main_ViewJobProductButton.ControlPermissions.ApplyPermissionType()
                .MainTab.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
                .JobItemTab.ControlPermissions.ApplyPermissionType()
                .JobItemSaveButton.ControlPermissions.ApplyPermissionType()
                .JobOptionTab.ControlPermissions.ApplyPermissionType()
                .JobOptionSaveButton.ControlPermissions.ApplyPermissionType()
                .JobCardTab.ControlPermissions.ApplyPermissionType()

            End With
        End Sub
#End Region

#Region "Show Screen"
        ''' <summary>
        ''' Drawing on the tabs is suspended here and resumed at the end of the Refresh call below.
        ''' </summary>
        Public Overrides Sub ShowScreen()

            With Fields
                .Tabs.SuspendDrawing()

                ' Events are suppressed while the caches are cleared and the grids emptied. They
                ' are switched back on before Refresh, so events raised while rebinding still run.
                WFSV.IsSuppressEvents = True

                ' Sets the screen-level cache item and every combo box cache item to Nothing, so
                ' no cached item from an earlier showing remains when Refresh rebinds.
                SCREENDATA.CacheItem = Nothing
                SCREENDATA.BuildTypeIDComboBox_CACHEITEM = Nothing
                SCREENDATA.CabTypeIDComboBox_CACHEITEM = Nothing
                SCREENDATA.ClientIDComboBox_CACHEITEM = Nothing
                SCREENDATA.EndClientIDComboBox_CACHEITEM = Nothing
                SCREENDATA.HeightDimensionTypeIDComboBox_CACHEITEM = Nothing
                SCREENDATA.JobByUIDComboBox_CACHEITEM = Nothing
                SCREENDATA.LengthDimensionTypeIDComboBox_CACHEITEM = Nothing
                SCREENDATA.ManufacturerIDComboBox_CACHEITEM = Nothing
                SCREENDATA.WidthDimensionTypeIDComboBox_CACHEITEM = Nothing
                SCREENDATA.ClientContactIDComboBox_CACHEITEM = Nothing
                SCREENDATA.VehicleModelIDComboBox_CACHEITEM = Nothing

                ' Each grid has both its cache entries cleared and its rows removed.
                JobItemGrid_DATA.CacheItem = Nothing
                JobItemGrid_DATA.ItemTypeID_CACHEITEM = Nothing
                .JobItemGrid.Clear()

                JobOptionGrid_DATA.CacheItem = Nothing
                .JobOptionGrid.Clear()

                WFSV.IsSuppressEvents = False
            End With

            ' After Initialise, IsInitialised is still False at this point, so this Refresh always
            ' rebinds the controls.
            Refresh()
            ' Initial values are captured only after the refresh, so they match the freshly bound
            ' data.
            DataBinder.SetControlInitialValues()

            IsInitialised = True
        End Sub
#End Region

#Region "Refresh"
        Public Overrides Sub Refresh()
            Try
                With Me
                    Fields.Tabs.SuspendDrawing()

                    ' Rebinds unless the screen is initialised and clean and SCREENDATA is valid.
                    ' For example, initialised, not dirty and valid gives False OrElse False, so
                    ' the rebind is skipped. If IsDirty is True, Not(True AndAlso False) is True,
                    ' so it rebinds. An uninitialised screen or invalid SCREENDATA also forces a
                    ' rebind.
                    If Not (IsInitialised AndAlso Not _dataBinder.IsDirty) OrElse Not SCREENDATA.IsValid Then _dataBinder.RefreshControls()

                    ' IsContentShowing is set just before the tab cases below test it.
                    IsContentShowing = True

                    ' The caption is reset on every refresh and switches to "Un-Mark as Complete"
                    ' only while Fields.IsComplete is true, so it follows the current record.
                    Fields.MarkAsCompleteButton.Caption = "Mark As Invoiced"
                    If Fields.IsComplete Then
                        Fields.MarkAsCompleteButton.Caption = "Un-Mark as Complete"
                    End If

                    ' Only the selected tab, matched by its name, has its grids and permissions
                    ' refreshed. A tab name not listed here gets no tab-specific refresh.
                    Select Case Fields.Tabs.SelectedTab
                        Case "Main"
                            .BusinessLogic.Main_RefreshControlPermissions()
                        Case "JobItem"
                            ' The grid refresh is called with Nothing for both arguments, matching
                            ' an event-handler signature.
                            If IsContentShowing Then .BusinessLogic.RefreshGrids_JobItemTab(Nothing, Nothing)
                            .BusinessLogic.JobItem_RefreshControlPermissions()
                        Case "JobOption"
                            If IsContentShowing Then .BusinessLogic.RefreshGrids_JobOptionTab(Nothing, Nothing)
                            .BusinessLogic.JobOption_RefreshControlPermissions()
                        ' For the JobCard tab, the report is bound first, then the grids are
                        ' refreshed, then the report panel is displayed.
                        Case "JobCard"
                            If IsContentShowing Then
                                .DataBinder.JobCardTab_BindReport()
                                .BusinessLogic.RefreshGrids_JobCardTab()
                                _view.DisplayJobCardReportPanel()
                            End If
                    End Select

                    ' The header subtitle is recomputed from the data binder on every refresh.
                    Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle

                    ' These steps run after the tab-specific work: the state is refreshed, focus
                    ' moves to the initial control, and the tab count and traffic light are
                    ' applied.
                    .BusinessLogic.RefreshState()
                    SelectInitialControl()
                    .BusinessLogic.ApplyTabCount()
                    .BusinessLogic.ApplyTrafficLight()
                    ' Menu items are refreshed only when the RENNONOR setting asks for it.
                    If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

                    ' Drawing resumes only when everything above completes without an exception.
                    Fields.Tabs.ResumeDrawing()
                End With

            Catch ex As ScreenDataException
                SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch exception As Exception
                SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, exception.Message, exception.StackTrace)
            Finally
                ' On abort, the dirty flag is cleared and the Main tab permissions are recomputed
                ' before the main form is told of the critical error.
                If IsAbortAndClose Then
                    DataBinder.IsDirty = False
                    BusinessLogic.Main_RefreshControlPermissions()
                    MainForm.ScreenCriticalError(Me)
                End If

            End Try
        End Sub

#End Region

#Region "GetScreenView"
        ''' <summary>
        ''' Builds the layout from the view, so Initialise must already have created _view.
        ''' </summary>
        Public Overrides Function GetScreenView() As LayoutPanel
            Return _view.CreateScreen()
        End Function

#End Region

#Region "KeyDown"
        ''' <summary>
        ''' Forwards the key to the business logic, which must already exist from Initialise.
        ''' </summary>
        Public Overrides Sub KeyDown(key As KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub
#End Region

#Region "Screen Helpers"
        ''' <summary>
        ''' The null checks make tab navigation do nothing when Fields or its tabs do not exist yet.
        ''' </summary>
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
        ''' Gives focus to the base InitialControl when one is set; otherwise it falls back to the
        ''' first tab stop on the content panel.
        ''' </summary>
        Public Overrides Sub SelectInitialControl()
            If InitialControl IsNot Nothing Then
                InitialControl.Focus()
                InitialControl.Select()
            Else
                SelectFirstControl()
            End If
        End Sub

        Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
            ' Moves among tab-stop controls, including nested ones, and wraps from the last
            ' control back to the first (or the reverse when going backwards).
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

        Friend Sub SelectFirstControl()
            ' Starting the search from the panel itself lands on its first tab-stop control.
            Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub
#End Region

    End Class

    ''' <summary>
    ''' An immutable snapshot of six record flags that can be set only through the constructor. A
    ''' default State has every flag False.
    ''' </summary>
    Public Structure State
        Public ReadOnly Property Add As Boolean
        Public ReadOnly Property Edit As Boolean
        Public ReadOnly Property HasNoFileLocation As Boolean
        Public ReadOnly Property HasNoQuoteID As Boolean
        Public ReadOnly Property IsCancelled As Boolean
        Public ReadOnly Property IsComplete As Boolean

        Public Sub New(Add As Boolean, Edit As Boolean, HasNoFileLocation As Boolean, HasNoQuoteID As Boolean, IsCancelled As Boolean, IsComplete As Boolean)
            Me.Add = Add
            Me.Edit = Edit
            Me.HasNoFileLocation = HasNoFileLocation
            Me.HasNoQuoteID = HasNoQuoteID
            Me.IsCancelled = IsCancelled
            Me.IsComplete = IsComplete
        End Sub
    End Structure
End Namespace
