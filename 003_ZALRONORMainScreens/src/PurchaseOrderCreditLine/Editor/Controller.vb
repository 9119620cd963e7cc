Namespace PurchaseOrderCreditLine.Editor

''' <summary>
''' Connects the purchase-order credit-line editor's controls to handler methods on the
''' configuration's BusinessLogic object, so user actions on Fields are routed into BusinessLogic.
''' All wiring happens once, in the constructor, and the class keeps no fields of its own
''' afterwards.
''' </summary>
Public Class Controller

    ''' <summary>
    ''' Wires each control event to its BusinessLogic handler. Fields and BusinessLogic must already
    ''' exist on config.
    ''' </summary>
    Public Sub New(config As PurchaseOrderCreditLine.Editor.Configuration)

        ' AddressOf binds each handler to the BusinessLogic instance present at this moment, so
        ' replacing config.BusinessLogic later does not move these subscriptions.
        With config

            ' Building a second Controller with the same config attaches every handler again, so
            ' each event would then run its handler twice.
            AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
            AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

            AddHandler .Fields.NotesTextBox.TextChanged, AddressOf .BusinessLogic.NotesTextBox_TextChanged

            AddHandler .Fields.CreditTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CreditTypeIDComboBox_SelectedValueChanged

            ' The selector's text box and its separate button are wired independently, so typed
            ' input and button clicks reach different handlers.
            AddHandler .Fields.PurchaseOrderLineIDSelector.TextChanged, AddressOf .BusinessLogic.PurchaseOrderLineIDSelector_TextChanged
			AddHandler .Fields.PurchaseOrderLineIDSelector_Button.Click, AddressOf .BusinessLogic.PurchaseOrderLineIDSelectorButton_Click
            AddHandler .Fields.CreditItemPriceTextBox.TextChanged, AddressOf .BusinessLogic.CreditItemPriceTextBox_TextChanged
            ' Price, quantity and line price each get two handlers. TextChanged fires on every
            ' edit, Validated once focus leaves and validation passes.
            AddHandler .Fields.CreditItemPriceTextBox.Validated, AddressOf .BusinessLogic.CreditItemPriceTextBox_Validated
            AddHandler .Fields.CreditItemQtyTextBox.TextChanged, AddressOf .BusinessLogic.CreditItemQtyTextBox_TextChanged
            AddHandler .Fields.CreditItemQtyTextBox.Validated, AddressOf .BusinessLogic.CreditItemQtyTextBox_Validated
            AddHandler .Fields.CreditLinePriceTextBox.TextChanged, AddressOf .BusinessLogic.CreditLinePriceTextBox_TextChanged
            AddHandler .Fields.CreditLinePriceTextBox.Validated, AddressOf .BusinessLogic.CreditLinePriceTextBox_Validated
			' Like the credit type box, the product option box reports changes through
			' SelectedValueChanged.
			AddHandler .Fields.ProductOptionIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProductOptionIDComboBox_SelectedValueChanged
        End With

    End Sub

End Class

End Namespace
