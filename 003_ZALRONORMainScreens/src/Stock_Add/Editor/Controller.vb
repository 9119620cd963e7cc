' Routes the editor's events to their handlers: in the constructor, the save and close button
' clicks, the value changes of the four combo boxes and the quantity box's text change go to
' methods on the configuration's BusinessLogic object. Fields and BusinessLogic must already be
' populated on the configuration before this runs.
Imports System.Math
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings

Namespace Stock_Add.Editor
    Public Class Controller
        ''' <summary>
        ''' Each construction adds another subscription, so building a second Controller on the same
        ''' configuration makes every handler run twice per event.
        ''' </summary>
        Public Sub New(ByVal config As Configuration)
            With config
                'Button Handlers
                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

                'Combo Handlers
                AddHandler .Fields.LocationIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.LocationIDComboBox_SelectedValueChanged
                AddHandler .Fields.ProductTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProductTypeIDComboBox_SelectedValueChanged
                AddHandler .Fields.StockLocationIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.StockLocationIDComboBox_SelectedValueChanged

                'TextBox Handlers
                AddHandler .Fields.StockQtyTextBox.TextChanged, AddressOf .BusinessLogic.StockQtyTextBox_TextChanged

                'Grid Combo Handlers
                AddHandler .Fields.ProductIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProductIDComboBox_SelectedValueChanged
            End With
        End Sub

    End Class
End Namespace
