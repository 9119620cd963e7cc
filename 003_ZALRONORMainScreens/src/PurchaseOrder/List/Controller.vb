Option Explicit On 

Imports ZALRONOR.Common.Objects
Imports ZALRONOR.Common.DataAccess

Namespace PurchaseOrder.List
''' <summary>
''' Only wires control events to BusinessLogic handlers. Handlers are never removed, so a second
''' instance for the same Configuration would run each handler twice.
''' </summary>
Public Class Controller

  ''' <summary>
  ''' Expects config.Fields and config.BusinessLogic to be set already, because a Nothing value
  ''' fails on the first AddHandler.
  ''' </summary>
  Public Sub New(config As Configuration)

    ' The With block evaluates config once, but each AddressOf binds to whatever object
    ' config.BusinessLogic holds at that moment, so replacing BusinessLogic afterwards leaves
    ' these handlers calling the old instance.
    With config

    ' The controller keeps no state of its own, so everything that happens on a tab switch lives
    ' in BusinessLogic.TabChanged.
    AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged

    ' Visual Basic name lookup ignores case, so the upper-case handler name resolves like the
    ' others.
    AddHandler .Fields.AddPurchaseOrderButton.Click, AddressOf .BusinessLogic.ADDPURCHASEORDERBUTTON_Click
    ' Grid cell buttons and row double-clicks go to two separate handlers, so they can react
    ' differently.
    AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
    AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

    ' The Filter and Clear buttons each have their own handler; Filter's handler is also reused
    ' for Enter presses in the filter controls below.
    AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
    AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click

    ' Collapse and Expand are separate buttons with separate handlers, and nothing here shows or
    ' hides the panel.
    AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
    AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click
      ' Text and date filters also handle Leave, but combo box filters react only to
      ' SelectedValueChanged.
      AddHandler .Fields.PurchaseorderNoFilterTextBox.TextChanged, AddressOf .BusinessLogic.PurchaseorderNoFilterTextBox_TextChanged
      ' Leave fires when focus moves off the text box, in addition to the TextChanged handler
      ' above.
      AddHandler .Fields.PurchaseorderNoFilterTextBox.Leave, AddressOf .BusinessLogic.PurchaseorderNoFilterTextBox_Leave
      ' Pressing Enter in any filter control runs the same handler as the Filter button.
      AddHandler .Fields.PurchaseorderNoFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
    ' Each combo box has a SelectedValueChanged handler of its own, so no combo shares change
    ' handling with another.
    AddHandler .Fields.SupplierIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.SupplierIDFilterComboBox_SelectedValueChanged
    AddHandler .Fields.SupplierIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
    AddHandler .Fields.PurchaseByUIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.PurchaseByUIDFilterComboBox_SelectedValueChanged
    AddHandler .Fields.PurchaseByUIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
    AddHandler .Fields.OrderStatusIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.OrderStatusIDFilterComboBox_SelectedValueChanged
    AddHandler .Fields.OrderStatusIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
      ' Each date picker gets ValueChanged, Leave and Enter bindings, and each bound of a range
      ' has its own handler, so nothing here relates a From value to its To value.
      AddHandler .Fields.OrderFromDateFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.OrderFromDateFilterDatePicker_ValueChanged
      AddHandler .Fields.OrderFromDateFilterDatePicker.Leave, AddressOf .BusinessLogic.OrderFromDateFilterDatePicker_Leave
      AddHandler .Fields.OrderFromDateFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
      AddHandler .Fields.OrderToDateFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.OrderToDateFilterDatePicker_ValueChanged
      AddHandler .Fields.OrderToDateFilterDatePicker.Leave, AddressOf .BusinessLogic.OrderToDateFilterDatePicker_Leave
      AddHandler .Fields.OrderToDateFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
      AddHandler .Fields.DeliveryFromDateFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.DeliveryFromDateFilterDatePicker_ValueChanged
      AddHandler .Fields.DeliveryFromDateFilterDatePicker.Leave, AddressOf .BusinessLogic.DeliveryFromDateFilterDatePicker_Leave
      AddHandler .Fields.DeliveryFromDateFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
      AddHandler .Fields.DeliveryToDateFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.DeliveryToDateFilterDatePicker_ValueChanged
      AddHandler .Fields.DeliveryToDateFilterDatePicker.Leave, AddressOf .BusinessLogic.DeliveryToDateFilterDatePicker_Leave
      ' A new filter control needs its bindings added here as well as its handlers in
      ' BusinessLogic.
      AddHandler .Fields.DeliveryToDateFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

   End With

  End Sub

End Class
End Namespace
