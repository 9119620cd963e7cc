' Drives the purchase order details screen: it builds the screen's helper objects, resets and
' refreshes its tabs, and routes focus, navigation and key handling to them. Initialise must run
' first. It creates the Fields, CustomMethods, DataBinder, BusinessLogic, Controller and View
' objects, passes this instance to each one, and leaves IsInitialised False. ShowScreen then
' clears the screen, filter and grid caches, calls Refresh, binds initial control values and only
' then sets IsInitialised. Refresh rebinds the controls when needed and runs the work for
' whichever tab is selected; a failure in Initialise or Refresh becomes an abort-and-close
' reported through MainForm.ScreenCriticalError.
Option Explicit On

Imports ZALRONOR.Common
Imports ZALRONOR.Common.Constants
Imports ZALRONOR.Common.Helpers
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Settings
Imports Telerik.WinControls.UI

Namespace PurchaseOrder.Details

    Public Class Configuration

        Inherits RalnoRo.WinForms.Base.Configuration

        ''' <summary>
        ''' Collaborators are created by Initialise only while they are still Nothing, so a second
        ''' Initialise call reuses the same instances instead of replacing them.
        ''' </summary>
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller

        Private _customMethods As CustomMethods

#Region " State Properties "

        ''' <summary>
        ''' False from Initialise until ShowScreen finishes. While it is False, Refresh always
        ''' rebinds the controls through the data binder.
        ''' </summary>
        Public Property IsInitialised As Boolean = False

#End Region

#Region " Screen Tab Filter Values: Key filter values chosen by the user "

        ''' <summary>
        ''' True only while Refresh rebinds the filters of the StockAllocation or
        ''' PurchaseOrderLine_Delivery tab, and set back to False straight after that rebinding.
        ''' </summary>
        Public Property IsScreenTabFilterRefreshInProgress As Boolean = False

        ''' <summary>
        ''' Per-tab flags that Initialise resets and that are set True after the tab's first
        ''' Refresh. While a flag is False, Refresh rebuilds that tab's filter controls even when
        ''' the filter data is valid.
        ''' </summary>
        Public Property StockAllocationTab_IsInitialised As Boolean = False
        Public Property PurchaseOrderLine_DeliveryTab_IsInitialised As Boolean = False

#End Region


#Region " Screen Parameters "

        Public Property SpawnParameters As SpawnParameters

        ''' <summary>
        ''' Populated by the CustomMethods Parameter_Validation code, and then consumed by 
        ''' the ProcessMethod stage. 
        ''' </summary>
        Friend Property CustomMethodResult As ZALRONOR.Common.Structures.ICustomMethodResult

        ''' <summary>
        ''' Looks up the content panel by its id each time it is read. It is typed as Object, so the
        ''' SelectNextControl calls made on it are bound at run time.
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

        ''' <summary>
        ''' Returns _fields, which stays Nothing until Initialise has run; SelectNext and
        ''' SelectPrevious check for that.
        ''' </summary>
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

#End Region

#Region " Screen Method Overrides "

        Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)

            ' The cast runs before the Try, so an argument that is not a SpawnParameters raises
            ' InvalidCastException to the caller rather than going through abort-and-close.
            Me.SpawnParameters = CType(spawnParameters, SpawnParameters)
            ' All initialisation flags are cleared, so the next Refresh rebinds the controls and
            ' rebuilds both filter tabs from scratch.
            IsInitialised = False
            Me.StockAllocationTab_IsInitialised = False
            Me.PurchaseOrderLine_DeliveryTab_IsInitialised = False

            ' Clears any abort state left from a previous run, because the Finally block reads
            ' IsAbortAndClose to decide whether to report a critical error.
            ClearAbortAndClose()

            ScreenTitle = "Purchase Details"

            Try

                ' Fields and CustomMethods are created before the other four objects; every
                ' constructor receives this instance.
                If _fields Is Nothing Then _fields = New Fields(Me)
                If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)

                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                If _controller Is Nothing Then _controller = New Controller(Me)
                If _view Is Nothing Then _view = New View(Me)

                ' Runs once all six objects exist. The default tab is then selected before the
                ' View initialises.
                _customMethods.Initialise()

                Fields.Tabs.SelectDefaultTab(True)

                _view.Initialise()

            Catch ex As ZALRONOR.Common.Structures.ScreenDataException

                ' A ScreenDataException keeps its own error type, parameter text and user message.
                ' Any other exception is recorded as ScreenUnhandledError, with its stack trace as
                ' the parameter text.
                SetAbortAndClose(CInt(ex.ErrorType), ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)

            Finally

                ' Placed in Finally so the main form is told about an abort flagged by either
                ' catch above.
                If IsAbortAndClose Then MainForm.ScreenCriticalError(Me, Nothing)

            End Try

        End Sub

        Public Overrides Sub ApplyInitialPermissions()

            ' Applies each control's configured permission type: first the text boxes with their
            ' labels, then the action buttons, tabs and save buttons, then the three tab filter
            ' combo boxes.
            With Fields
#Region " Apply for non container control kind "
                .CreditExcVATTextBox.ControlPermissions.ApplyPermissionType()
                .CreditExcVATTextBox_Label.ControlPermissions.ApplyPermissionType()
                .DeliveryExcVATTextBox.ControlPermissions.ApplyPermissionType()
                .DeliveryExcVATTextBox_Label.ControlPermissions.ApplyPermissionType()
                .DeliveryLocationNameTextBox.ControlPermissions.ApplyPermissionType()
                .DeliveryLocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .GoodsExcVATTextBox.ControlPermissions.ApplyPermissionType()
                .GoodsExcVATTextBox_Label.ControlPermissions.ApplyPermissionType()
                .LastDeliveryDateTimeTextBox.ControlPermissions.ApplyPermissionType()
                .LastDeliveryDateTimeTextBox_Label.ControlPermissions.ApplyPermissionType()
                .OrderDateTimeTextBox.ControlPermissions.ApplyPermissionType()
                .OrderDateTimeTextBox_Label.ControlPermissions.ApplyPermissionType()
                .OrderStatusNameTextBox.ControlPermissions.ApplyPermissionType()
                .OrderStatusNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .PrivateNotesTextBox.ControlPermissions.ApplyPermissionType()
                .PrivateNotesTextBox_Label.ControlPermissions.ApplyPermissionType()
                .PublicNotesTextBox.ControlPermissions.ApplyPermissionType()
                .PublicNotesTextBox_Label.ControlPermissions.ApplyPermissionType()
                .PurchaseByUserDisplayNameTextBox.ControlPermissions.ApplyPermissionType()
                .PurchaseByUserDisplayNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .PurchaseOrderNoTextTextBox.ControlPermissions.ApplyPermissionType()
                .PurchaseOrderNoTextTextBox_Label.ControlPermissions.ApplyPermissionType()
                .ScheduledDeliveryDateTimeDateTimePicker.ControlPermissions.ApplyPermissionType()
                .ScheduledDeliveryDateTimeDateTimePicker_Label.ControlPermissions.ApplyPermissionType()
                .SupplierNameTextBox.ControlPermissions.ApplyPermissionType()
                .SupplierNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .TotalCreditItemQtyTextBox.ControlPermissions.ApplyPermissionType()
                .TotalCreditItemQtyTextBox_Label.ControlPermissions.ApplyPermissionType()
                .TotalDeliveryItemQtyTextBox.ControlPermissions.ApplyPermissionType()
                .TotalDeliveryItemQtyTextBox_Label.ControlPermissions.ApplyPermissionType()
                .TotalExcVATTextBox.ControlPermissions.ApplyPermissionType()
                .TotalExcVATTextBox_Label.ControlPermissions.ApplyPermissionType()
                .TotalItemQtyTextBox.ControlPermissions.ApplyPermissionType()
                .TotalItemQtyTextBox_Label.ControlPermissions.ApplyPermissionType()
#End Region
#Region " Apply for non container control kind "
                .AddPurchaseOrderButton.ControlPermissions.ApplyPermissionType()
                .CancelPurchaseOrderButton.ControlPermissions.ApplyPermissionType()
                .PendingPurchaseOrderButton.ControlPermissions.ApplyPermissionType()
                .EditPurchaseOrder_ProcessButton.ControlPermissions.ApplyPermissionType()
                .PurchaseOrderLine_AddPurchaseOrderLineButton.ControlPermissions.ApplyPermissionType()
                .PurchaseOrderLine_AddProductButton.ControlPermissions.ApplyPermissionType()
                .PurchaseOrderLine_UpdateSupplierPricesButton.ControlPermissions.ApplyPermissionType()
                .PurchaseOrderLine_ViewSupplierProductButton.ControlPermissions.ApplyPermissionType()
                .PurchaseOrderLine_Delivery_ViewStock_MovementButton.ControlPermissions.ApplyPermissionType()
                .PurchaseOrderCreditLine_AddPurchaseOrderCreditLineButton.ControlPermissions.ApplyPermissionType()
                .MainTab.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
                .PurchaseOrderLineTab.ControlPermissions.ApplyPermissionType()
                .PurchaseOrderLineSaveButton.ControlPermissions.ApplyPermissionType()
                .StockAllocationTab.ControlPermissions.ApplyPermissionType()
                .PurchaseOrderLine_DeliveryTab.ControlPermissions.ApplyPermissionType()
                .PurchaseOrderCreditLineTab.ControlPermissions.ApplyPermissionType()
                .ReportTab.ControlPermissions.ApplyPermissionType()
#End Region
#Region " Apply for combo box "
                .StockAllocation_JobIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .StockAllocation_ProductIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .PurchaseOrderLine_Delivery_DeliveryStatusIDFilterComboBox.ControlPermissions.ApplyPermissionType()
#End Region
            End With

        End Sub


        Public Overrides Sub ShowScreen()


            Fields.Tabs.SuspendDrawing()

            ' The clearing below runs while WFSV.IsSuppressEvents is True. For each item, its data
            ' holder's cache entry is set to Nothing before its combo box selection or grid is
            ' emptied.
            WFSV.IsSuppressEvents = True

            SCREENDATA.CacheItem = Nothing

            TAB_STOCKALLOCATION_FILTER_DATA.JobID_CACHEITEM = Nothing
            Fields.StockAllocation_JobIDFilterComboBox.SelectedValue = Nothing

            TAB_STOCKALLOCATION_FILTER_DATA.ProductID_CACHEITEM = Nothing
            Fields.StockAllocation_ProductIDFilterComboBox.SelectedValue = Nothing


            TAB_PURCHASEORDERLINE_DELIVERY_FILTER_DATA.DeliveryStatusID_CACHEITEM = Nothing
            Fields.PurchaseOrderLine_Delivery_DeliveryStatusIDFilterComboBox.SelectedValue = Nothing


            PurchaseOrderLineGrid_DATA.CacheItem = Nothing
            Fields.PurchaseOrderLineGrid.Clear()

            StockAllocationGrid_DATA.CacheItem = Nothing
            Fields.StockAllocationGrid.Clear()

            PurchaseOrderLine_DeliveryGrid_DATA.CacheItem = Nothing
            Fields.PurchaseOrderLine_DeliveryGrid.Clear()

            PurchaseOrderCreditLineGrid_DATA.CacheItem = Nothing
            Fields.PurchaseOrderCreditLineGrid.Clear()


            ' Events are switched back on before Refresh, so the refresh and the initial-value
            ' binding run with WFSV.IsSuppressEvents False.
            WFSV.IsSuppressEvents = False

            ' After Initialise, IsInitialised is still False at this point, so this Refresh always
            ' rebinds the controls. IsInitialised becomes True only after the initial values are
            ' set.
            Me.Refresh()

            DataBinder.SetControlInitialValues()


            IsInitialised = True

        End Sub


        Public Overrides Sub Refresh()

            Try

                Fields.Tabs.SuspendDrawing()


                ' Rebinds unless the screen is initialised, clean and valid. For example,
                ' IsInitialised True, IsDirty False and a valid SCREENDATA skip the rebind, while
                ' IsDirty True or an invalid SCREENDATA forces it.
                If Not (Me.IsInitialised AndAlso (Not Me._dataBinder.IsDirty)) OrElse (Not SCREENDATA.IsValid()) Then

                    _dataBinder.RefreshControls()

                End If

                IsContentShowing = True

                ' The caption defaults to Pending and changes to Re-open when IsPending is True;
                ' an IsPending of Nothing counts as False through GetValueOrDefault.
                Fields.PendingPurchaseOrderButton.Caption = "Pending"
                If Fields.IsPending.GetValueOrDefault Then Fields.PendingPurchaseOrderButton.Caption = "&Re-open"


                ' Only the selected tab, matched by its name string, gets tab-specific work. A tab
                ' name not listed here skips straight to the shared steps after the Select.
                Select Case Fields.Tabs.SelectedTab

                    Case "Main"

                        _businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Refresh, Nothing)

                    Case "PurchaseOrderLine"

                        If IsContentShowing Then

                            _businessLogic.RefreshGrids_PurchaseOrderLineTab(Nothing, Nothing)

                        End If

                        _businessLogic.PurchaseOrderLine_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Refresh, Nothing)

                    Case "StockAllocation"

                        ' Set a flag to disable the buttons and their associated menu items for 
                        ' the duration of the rebinding of the Screen's tab filter objects.
                        IsScreenTabFilterRefreshInProgress = True

                        ' Is this an initial build of the filter and their related grids.
                        If (Not StockAllocationTab_IsInitialised) OrElse (Not TAB_STOCKALLOCATION_FILTER_DATA.IsValid(Fields)) Then
                            _dataBinder.RefreshTabFilters_StockAllocationTab()
                        End If

                        IsScreenTabFilterRefreshInProgress = False

                        If IsContentShowing Then
                            ' Grids are refreshed on every visit, but the tab is marked
                            ' initialised only after this. An exception before then leaves the
                            ' flag False, so the filters are rebuilt on the next visit.
                            _businessLogic.RefreshGrids_StockAllocationTab(Nothing, Nothing)
                        End If

                        StockAllocationTab_IsInitialised = True


                    Case "PurchaseOrderLine_Delivery"

                        ' Set a flag to disable the buttons and their associated menu items for 
                        ' the duration of the rebinding of the Screen's tab filter objects.
                        IsScreenTabFilterRefreshInProgress = True

                        ' Is this an initial build of the filter and their related grids.
                        If (Not PurchaseOrderLine_DeliveryTab_IsInitialised) OrElse (Not TAB_PURCHASEORDERLINE_DELIVERY_FILTER_DATA.IsValid(Fields)) Then
                            _dataBinder.RefreshTabFilters_PurchaseOrderLine_DeliveryTab()
                        End If

                        IsScreenTabFilterRefreshInProgress = False

                        If IsContentShowing Then
                            _businessLogic.RefreshGrids_PurchaseOrderLine_DeliveryTab(Nothing, Nothing)
                        End If

                        PurchaseOrderLine_DeliveryTab_IsInitialised = True

                    Case "PurchaseOrderCreditLine"

                        If IsContentShowing Then

                            _businessLogic.RefreshGrids_PurchaseOrderCreditLineTab(Nothing, Nothing)

                        End If


                    Case "Report"

                        If IsContentShowing Then

                            ' The report is bound before its panel is displayed.
                            _dataBinder.ReportTab_BindReport()

                            _view.DisplayReportReportPanel()


                        End If

                End Select

                ' These steps run after the tab-specific work whatever tab is selected, in this
                ' order: subtitle, state, initial focus, tab counts, traffic light, then the
                ' optional menu refresh.
                Me.Fields.HeaderPanelSubTitleLabel.Caption = Me.DataBinder.GetScreenSubTitle()

                _businessLogic.RefreshState()

                SelectInitialControl()

                _businessLogic.ApplyTabCount()

                _businessLogic.ApplyTrafficLight()

                ' Menu counts are refreshed only when RENNONOR.IsRefreshMenuCount is set.
                If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

                Fields.Tabs.ResumeDrawing()

            Catch ex As ZALRONOR.Common.Structures.ScreenDataException

                SetAbortAndClose(CInt(ex.ErrorType), ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)

            Finally

                ' On abort, the binder is marked clean and the Main tab permissions are reapplied
                ' with a Refresh interaction, and only then is the main form told of the critical
                ' error.
                If IsAbortAndClose Then

                    Me.DataBinder.IsDirty = False

                    Me.BusinessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Refresh, Nothing)

                    MainForm.ScreenCriticalError(Me, Nothing)

                End If

            End Try


        End Sub

        ''' <summary>
        ''' Delegates to the View, which exists only after Initialise, so Initialise has to run
        ''' before this is called.
        ''' </summary>
        Public Overrides Function GetScreenView() As LayoutPanel

            GetScreenView = _view.CreateScreen()

        End Function

        ''' <summary>
        ''' Key presses are forwarded unchanged to BusinessLogic.
        ''' </summary>
        Public Overrides Sub KeyDown(key As KeyEventArgs)

            _businessLogic.KeyDown(key)

        End Sub

        Public Overrides Sub SelectNext()

            ' Guarded because Fields is Nothing before Initialise; in that case navigation does
            ' nothing.
            If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectNext()

        End Sub

        Public Overrides Sub SelectPrevious()

            If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectPrevious()

        End Sub

        ''' <summary>
        ''' Focuses and selects InitialControl when one is set. Otherwise it moves focus to the
        ''' first tab-stop control in the content panel.
        ''' </summary>
        Public Overrides Sub SelectInitialControl()

            If InitialControl IsNot Nothing Then

                InitialControl.Focus()
                InitialControl.Select()

            Else

                SelectFirstControl()

            End If

        End Sub

#End Region


#Region " Custom Methods Directly Accessible "

        ''' <summary>
        ''' Moves focus from currentControl to the next or previous tab-stop control in the content
        ''' panel, searching nested containers and wrapping around at either end.
        ''' </summary>
        Friend Sub SelectNextControl(currentControl As Control,
                                     isForward As Boolean)

            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)

        End Sub

        Friend Sub SelectFirstControl()

            ' Starts the search at the content panel itself, so the first tab-stop control inside
            ' it receives focus.
            Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)

        End Sub
#End Region

    End Class

    ''' <summary>
    ''' Read-only snapshot of add and edit mode, whether the order has no line items, and one flag
    ''' per order status. A default State has every flag False.
    ''' </summary>
    Public Structure State

        Sub New(Add As Boolean,
                Edit As Boolean,
                HasNoLineItems As Boolean,
                OrderStatusID_Cancelled As Boolean,
                OrderStatusID_Confirmed As Boolean,
                OrderStatusID_Delivered As Boolean,
                OrderStatusID_Open As Boolean,
                OrderStatusID_OverDelivered As Boolean,
                OrderStatusID_PartiallyDelivered As Boolean,
                OrderStatusID_Pending As Boolean,
                OrderStatusID_Sent As Boolean)

            ' Read-only auto-properties can only be assigned in the constructor, so a State never
            ' changes after it is built. Nothing here checks how many status flags are True.
            Me.Add = Add
            Me.Edit = Edit
            Me.HasNoLineItems = HasNoLineItems
            Me.OrderStatusID_Cancelled = OrderStatusID_Cancelled
            Me.OrderStatusID_Confirmed = OrderStatusID_Confirmed
            Me.OrderStatusID_Delivered = OrderStatusID_Delivered
            Me.OrderStatusID_Open = OrderStatusID_Open
            Me.OrderStatusID_OverDelivered = OrderStatusID_OverDelivered
            Me.OrderStatusID_PartiallyDelivered = OrderStatusID_PartiallyDelivered
            Me.OrderStatusID_Pending = OrderStatusID_Pending
            Me.OrderStatusID_Sent = OrderStatusID_Sent

        End Sub

        Public ReadOnly Property Add As Boolean

        Public ReadOnly Property Edit As Boolean

        Public ReadOnly Property HasNoLineItems As Boolean

        Public ReadOnly Property OrderStatusID_Cancelled As Boolean

        Public ReadOnly Property OrderStatusID_Confirmed As Boolean

        Public ReadOnly Property OrderStatusID_Delivered As Boolean

        Public ReadOnly Property OrderStatusID_Open As Boolean

        Public ReadOnly Property OrderStatusID_OverDelivered As Boolean

        Public ReadOnly Property OrderStatusID_PartiallyDelivered As Boolean

        Public ReadOnly Property OrderStatusID_Pending As Boolean

        Public ReadOnly Property OrderStatusID_Sent As Boolean

    End Structure

End Namespace
