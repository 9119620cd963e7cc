' Attaches the editor's save and cancel buttons, its quantity box and its three product combo
' boxes to handlers on the configuration's BusinessLogic object, so that object receives every
' event wired here.
Imports ZALRONOR.Main.Screens.JobProduct.Editor.LogicHelper

Namespace JobProduct.Editor

Public Class Controller

    Public Sub New(config As Configuration)
        With config

            'add main save and cancel button click handlers
            AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click

            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

            ' Change events are wired here as well as clicks, and DataBinder.RefreshControls turns
            ' on event suppression while it sets these same controls.
            AddHandler .Fields.ItemQtyTextBox.TextChanged, AddressOf .BusinessLogic.ItemQtyTextBox_TextChanged
            AddHandler .Fields.ProductTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProductTypeIDComboBox_SelectedValueChanged
            AddHandler .Fields.ProductIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProductIDComboBox_SelectedValueChanged
            AddHandler .Fields.ProductOptionIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProductOptionIDComboBox_SelectedValueChanged


        End With
    End Sub

End Class

End Namespace
