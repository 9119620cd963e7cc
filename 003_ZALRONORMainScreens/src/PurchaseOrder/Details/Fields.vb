' Holds references to the controls of a purchase order detail screen: header labels, a tab strip
' and its tabs, action buttons, grid filter combo boxes, caption labels paired with value boxes,
' and four grids. Alongside them sit nullable values that describe the order being shown. Only the
' three header labels and AppScreenID implement IFields, so code that sees this object only as
' IFields reaches just those four. Every property is a plain auto-property with no checks, so
' whatever code assigns and reads them decides when each one is filled.
Imports RalnoRo.WinForms.Common.Enumerations
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Configuration

Namespace PurchaseOrder.Details
    Partial Public Class Fields
        Implements IFields

        ''' <summary>
        ''' ReadOnly means this can be assigned only in its declaration or in a constructor of this
        ''' class; after construction the reference cannot be replaced.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelTitleLabel

        Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelSubTitleLabel

        Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelUserInfoLabel

        ''' <summary>
        ''' Declared Integer? so that Nothing means no screen id has been set, which stays distinct
        ''' from a real id of 0.
        ''' </summary>
        Public Property AppScreenID As Integer? Implements IFields.AppScreenID

        ''' <summary>
        ''' The tab properties below are separate references, and this class does not tie them to
        ''' this strip; each tab's name prefix matches the buttons, filters and grid that share it.
        ''' </summary>
        Public Property Tabs As RalnoRo.WinForms.Layout.Tabs.TabStrip
        Public Property MainTab As RalnoRo.WinForms.Layout.Tabs.Tab
        Public Property PurchaseOrderLineTab As RalnoRo.WinForms.Layout.Tabs.Tab
        Public Property StockAllocationTab As RalnoRo.WinForms.Layout.Tabs.Tab
        Public Property PurchaseOrderLine_DeliveryTab As RalnoRo.WinForms.Layout.Tabs.Tab
        Public Property PurchaseOrderCreditLineTab As RalnoRo.WinForms.Layout.Tabs.Tab

        Public Property ReportTab As RalnoRo.WinForms.Layout.Tabs.Tab
        Public Property MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property PurchaseOrderLineSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property PurchaseOrderLineCancelButton As RalnoRo.WinForms.Controls.Buttons.Button
        ''' <summary>
        ''' The Global. prefix makes the ZALRONOR namespace resolve from the root rather than
        ''' relative to the enclosing PurchaseOrder.Details namespace.
        ''' </summary>
        Public Property Report_TabReport As Global.ZALRONOR.Common.Reports.PurchaseOrder.Custom.Report
        Public Property AddPurchaseOrderButton As RalnoRo.WinForms.Controls.Buttons.Button

        Public Property CancelPurchaseOrderButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property PendingPurchaseOrderButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property EditPurchaseOrder_ProcessButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property PurchaseOrderLine_AddPurchaseOrderLineButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property PurchaseOrderLine_AddProductButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property PurchaseOrderLine_UpdateSupplierPricesButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property PurchaseOrderLine_ViewSupplierProductButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property PurchaseOrderLine_Delivery_ViewStock_MovementButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property PurchaseOrderCreditLine_AddPurchaseOrderCreditLineButton As RalnoRo.WinForms.Controls.Buttons.Button
        ''' <summary>
        ''' Each filter combo box has its own _Label property, and the StockAllocation_ and
        ''' PurchaseOrderLine_Delivery_ prefixes match the tab and grid of the same name.
        ''' </summary>
        Public Property StockAllocation_JobIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Public Property StockAllocation_JobIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property StockAllocation_ProductIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Public Property StockAllocation_ProductIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property PurchaseOrderLine_Delivery_DeliveryStatusIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Public Property PurchaseOrderLine_Delivery_DeliveryStatusIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label

        ''' <summary>
        ''' These nullable values start as Nothing, which lets callers tell a value that has not
        ''' been loaded yet apart from 0 or False.
        ''' </summary>
        Public Property DeliveryLocationID As Integer?
        Public Property HasLineItems As Boolean?
        ''' <summary>
        ''' IsNotPending and IsPending are stored independently, and nothing here keeps them
        ''' opposite, so both can be Nothing or both True unless the code that sets them keeps them
        ''' in step.
        ''' </summary>
        Public Property IsNotPending As Boolean?
        Public Property IsPending As Boolean?
        Public Property OrderStatusID As Integer?
        Public Property PurchaseByUID As Integer?
        Public Property PurchaseOrderID As Integer?
        ''' <summary>
        ''' PurchaseOrderNo is numeric and separate from PurchaseOrderID, while
        ''' PurchaseOrderNoTextTextBox holds a text form, so the two must be kept in step by whoever
        ''' fills them.
        ''' </summary>
        Public Property PurchaseOrderNo As Integer?
        ''' <summary>
        ''' This is a plain String that may be Nothing, and it is not linked here to
        ''' HeaderPanelSubTitleLabel.
        ''' </summary>
        Public Property SubtitleText As String
        Public Property SupplierID As Integer?

        ''' <summary>
        ''' Tri-state like the other flags, so Nothing, False and True are three distinct cases.
        ''' </summary>
        Public Property IsAutoPopulate As Boolean?

        ''' <summary>
        ''' This is the only caption label in this group without a matching value box.
        ''' </summary>
        Public Property ExcVAT_Label As RalnoRo.WinForms.Controls.Labels.Label

        Public Property CreditExcVATTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' Money boxes are typed Decimal so sums stay exact in base ten: 0.1 plus 0.2 gives exactly
        ''' 0.3, where Double would not.
        ''' </summary>
        Public Property CreditExcVATTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)

        Public Property DeliveryExcVATTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property DeliveryExcVATTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
        Public Property DeliveryLocationNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property DeliveryLocationNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property GoodsExcVATTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property GoodsExcVATTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
        Public Property LastDeliveryDateTimeTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' The Date? type lets an empty box map to Nothing, for example an order that has had no
        ''' delivery yet.
        ''' </summary>
        Public Property LastDeliveryDateTimeTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedDateTimeTextBox(Of Date?)

        Public Property OrderDateTimeTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property OrderDateTimeTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedDateTimeTextBox(Of Date?)
        Public Property OrderStatusNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property OrderStatusNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property PrivateNotesTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property PrivateNotesTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property PublicNotesTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property PublicNotesTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property PurchaseByUserDisplayNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property PurchaseByUserDisplayNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property PurchaseOrderNoTextTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property PurchaseOrderNoTextTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property ScheduledDeliveryDateTimeDateTimePicker_Label As RalnoRo.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' This date is held in a DateTimePicker rather than the masked Date? boxes used for the
        ''' order date and the last delivery date.
        ''' </summary>
        Public Property ScheduledDeliveryDateTimeDateTimePicker As RalnoRo.WinForms.Controls.DateTimePickers.DateTimePicker
        Public Property SupplierNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property SupplierNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

        Public Property TotalCreditItemQtyTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' Quantities are also Decimal, so fractional amounts such as 2.5 can be shown without
        ''' rounding.
        ''' </summary>
        Public Property TotalCreditItemQtyTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
        Public Property TotalDeliveryItemQtyTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property TotalDeliveryItemQtyTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
        Public Property TotalExcVATTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property TotalExcVATTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
        Public Property TotalItemQtyTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property TotalItemQtyTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)

        ''' <summary>
        ''' Each grid matches a tab by its name prefix; the StockAllocation_ and
        ''' PurchaseOrderLine_Delivery_ filter combo boxes share prefixes with two of these grids,
        ''' but no link is set up here.
        ''' </summary>
        Public Property PurchaseOrderLineGrid As Grid

        Public Property StockAllocationGrid As Grid

        Public Property PurchaseOrderLine_DeliveryGrid As Grid

        Public Property PurchaseOrderCreditLineGrid As Grid

    End Class
End Namespace
