Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports ZALRONOR.Common
Imports ZALRONOR.Common.DAL.Silos

Namespace PurchaseOrder_Delivery.List

    ''' <summary>
    ''' What this screen's Fields class exposes to the shared screen code.
    ''' </summary>
    Public Interface IFields
        Inherits RalnoRo.WinForms.Interfaces.IFields

        ''' <summary>
        ''' Adds to the shared IFields the controls of a delivery list screen: header labels, filter
        ''' panel buttons and labels, filter inputs, a tab strip and a grid. Shared screen code
        ''' reaches these members through the interface rather than through the concrete Fields
        ''' class. Among them are two plain values, AppScreenID and IsDeliveryCheckinFilter, which
        ''' are state rather than controls.
        ''' </summary>
        Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
        Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
        Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label
        Property FilterPanelClearButton As RalnoRo.WinForms.Controls.Buttons.Button
        Property FilterPanelFilterButton As RalnoRo.WinForms.Controls.Buttons.Button
        ''' <summary>
        ''' These two labels are typed as bare Label and resolve through the file's imports, while
        ''' their neighbours spell out the full RalnoRo type.
        ''' </summary>
        Property FilterPanelExpandedFilterLabel As Label
        Property FilterPanelCollapsedFilterLabel As Label
        Property FilterPanelCollapseButton As RalnoRo.WinForms.Controls.Buttons.Button
        Property FilterPanelExpandButton As RalnoRo.WinForms.Controls.Buttons.Button
        Property Filter_ValidationLabel As RalnoRo.WinForms.Controls.Labels.Label
        Property AppScreenID As Integer?
        Property Tabs As RalnoRo.WinForms.Layout.Tabs.TabStrip
        Property SupplierIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Property SupplierIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' The purchase order number filter is a masked numeric box typed to Integer, so its value
        ''' is read as a whole number rather than as free text.
        ''' </summary>
        Property PurchaseOrderNoFilterTextBox As MaskedNumericTextBox(Of Integer)
        Property PurchaseOrderNoFilterTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' The from and to pickers are a pair that bounds the delivery date filter; each has its
        ''' own caption label.
        ''' </summary>
        Property DeliveryFromDateFilterDatePicker As RalnoRo.WinForms.Controls.DateTimePickers.DatePicker
        Property DeliveryFromDateFilterDatePicker_Label As RalnoRo.WinForms.Controls.Labels.Label
        Property DeliveryToDateFilterDatePicker As RalnoRo.WinForms.Controls.DateTimePickers.DatePicker
        Property DeliveryToDateFilterDatePicker_Label As RalnoRo.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' A Boolean flag rather than a control, so implementations hold it as plain screen state.
        ''' </summary>
        Property IsDeliveryCheckinFilter As Boolean
        Property Grid As RalnoRo.WinForms.Controls.Grids.Grid

    End Interface

End Namespace
