' Holds a purchase order details view's state as auto-implemented properties: filter combo boxes,
' text boxes, one date picker and four grids, most paired with a label property, plus nullable
' scalar values. Nothing here runs logic or links one property to another. Every reference-typed
' property starts as Nothing and each nullable value starts without a value, so whatever code
' assigns them decides when they become usable.
Namespace PurchaseOrder.Details
Partial Public Class Fields
    Implements IFields

    ''' <summary>
    ''' Filter combo boxes, each followed by its own _Label property; no filtering behaviour is
    ''' attached to them here.
    ''' </summary>
    Public Property StockAllocation_JobIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Property StockAllocation_JobIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property StockAllocation_ProductIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Property StockAllocation_ProductIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property PurchaseOrderLine_Delivery_DeliveryStatusIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Property PurchaseOrderLine_Delivery_DeliveryStatusIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label

    ''' <summary>
    ''' These scalars are nullable so that "not set" (Nothing) stays distinct from 0 or False.
    ''' Reading .Value while HasValue is False throws InvalidOperationException, so check HasValue
    ''' or use GetValueOrDefault first.
    ''' </summary>
    Public Property DeliveryLocationID As Integer?
    Public Property HasLineItems As Boolean?
    ''' <summary>
    ''' IsNotPending and IsPending are separate fields with nothing keeping them opposite, so both
    ''' can be True, both False, or either Nothing at the same moment.
    ''' </summary>
    Public Property IsNotPending As Boolean?
    Public Property IsPending As Boolean?
    Public Property OrderStatusID As Integer?
    Public Property PurchaseByUID As Integer?
    Public Property PurchaseOrderID As Integer?
    Public Property PurchaseOrderNo As Integer?
    ''' <summary>
    ''' SubtitleText is a String reference and defaults to Nothing rather than to any text.
    ''' </summary>
    Public Property SubtitleText As String
    Public Property SupplierID As Integer?
    ''' <summary>
    ''' IsAutoPopulate is a tri-state flag like the others: True, False or not yet decided.
    ''' </summary>
    Public Property IsAutoPopulate As Boolean?


    ''' <summary>
    ''' ExcVAT_Label has no control paired with it, unlike the rest of this block, where each
    ''' control follows its _Label property.
    ''' </summary>
    Public Property ExcVAT_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property CreditExcVATTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    ''' <summary>
    ''' The amount and quantity boxes are typed on Decimal, which keeps exact decimal values rather
    ''' than binary floating-point approximations.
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
    ''' Date boxes are typed on Nullable(Of Date), so a blank date can be held as Nothing instead of
    ''' a placeholder date.
    ''' </summary>
    Public Property LastDeliveryDateTimeTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedDateTimeTextBox(Of Nullable(Of Date))
    Public Property OrderDateTimeTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property OrderDateTimeTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedDateTimeTextBox(Of Nullable(Of Date))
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
    ''' Scheduled delivery uses a date picker, unlike the masked text boxes used for the other
    ''' dates.
    ''' </summary>
    Public Property ScheduledDeliveryDateTimeDateTimePicker As RalnoRo.WinForms.Controls.DateTimePickers.DateTimePicker
    Public Property SupplierNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property SupplierNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property TotalCreditItemQtyTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property TotalCreditItemQtyTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
    Public Property TotalDeliveryItemQtyTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property TotalDeliveryItemQtyTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
    Public Property TotalExcVATTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property TotalExcVATTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
    Public Property TotalItemQtyTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property TotalItemQtyTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)

    ''' <summary>
    ''' Grid references have no accompanying labels. Like every control property here, they remain
    ''' Nothing until assigned, so touching one earlier raises NullReferenceException.
    ''' </summary>
    Public Property PurchaseOrderLineGrid As RalnoRo.WinForms.Controls.Grids.Grid
    Public Property StockAllocationGrid As RalnoRo.WinForms.Controls.Grids.Grid
    Public Property PurchaseOrderLine_DeliveryGrid As RalnoRo.WinForms.Controls.Grids.Grid
    Public Property PurchaseOrderCreditLineGrid As RalnoRo.WinForms.Controls.Grids.Grid
End Class
End Namespace
