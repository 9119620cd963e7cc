Option Explicit On
Namespace Stock_Manage.List

    ''' <summary>
    ''' Wires the controls in Fields to the BusinessLogic handlers. It is built once per
    ''' Configuration, after BusinessLogic.
    ''' </summary>
    Public Class Controller

        ''' <summary>
        ''' Every subscription below binds to the BusinessLogic instance that config holds at this
        ''' moment, so replacing config.BusinessLogic later leaves these controls calling the old
        ''' instance.
        ''' </summary>
        Public Sub New(ByVal config As Configuration)

            ' Both Fields and BusinessLogic must already be set, or the first AddHandler throws
            ' and nothing is wired. No handler is ever removed here, so a second Controller on the
            ' same config would make each handler run twice per event.
            With config

                ' TabChanged goes to BusinessLogic, not to Refresh.
                AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged

                ' The add button has a handler of its own that no other control here shares.
                AddHandler .Fields.AddStock_AddButton.Click, New RalnoRo.WinForms.Controls.Buttons.Button.ClickEventHandler(AddressOf .BusinessLogic.ADDSTOCK_ADDBUTTON_Click)

                ' Every grid ButtonClick lands in the one Grid_ButtonClick handler, and nothing
                ' here tells the grid's buttons apart.
                AddHandler .Fields.Grid.ButtonClick, New RalnoRo.WinForms.Controls.Grids.Grid.ButtonClickEventHandler(AddressOf .BusinessLogic.Grid_ButtonClick)

                ' FilterButton_Click is the shared handler: the Enter-key events of all four
                ' filter controls below also call it, so its signature must suit both the Click
                ' and EnterKeyPressed delegates.
                AddHandler .Fields.FilterPanelFilterButton.Click, New RalnoRo.WinForms.Controls.Buttons.Button.ClickEventHandler(AddressOf .BusinessLogic.FilterButton_Click)

                AddHandler .Fields.FilterPanelClearButton.Click, New RalnoRo.WinForms.Controls.Buttons.Button.ClickEventHandler(AddressOf .BusinessLogic.ClearFilterButton_Click)
                ' Collapse and expand are separate buttons with separate handlers rather than one
                ' toggle.
                AddHandler .Fields.FilterPanelCollapseButton.Click, New RalnoRo.WinForms.Controls.Buttons.Button.ClickEventHandler(AddressOf .BusinessLogic.CollapseFilterButton_Click)
                AddHandler .Fields.FilterPanelExpandButton.Click, New RalnoRo.WinForms.Controls.Buttons.Button.ClickEventHandler(AddressOf .BusinessLogic.ExpandFilterButton_Click)

                ' Each filter control's value change goes to its own handler, while its Enter key
                ' goes to the shared FilterButton_Click.
                AddHandler .Fields.StockLocationIDFilterComboBox.SelectedValueChanged, New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox.SelectedValueChangedEventHandler(AddressOf .BusinessLogic.StockLocationIDFilterComboBox_SelectedValueChanged)
                ' Pressing Enter in any filter control runs the same handler as the Filter button.
                AddHandler .Fields.StockLocationIDFilterComboBox.EnterKeyPressed, New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox.EnterKeyPressedEventHandler(AddressOf .BusinessLogic.FilterButton_Click)

                AddHandler .Fields.ProductTypeIDFilterComboBox.SelectedValueChanged, New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox.SelectedValueChangedEventHandler(AddressOf .BusinessLogic.ProductTypeIDFilterComboBox_SelectedValueChanged)
                AddHandler .Fields.ProductTypeIDFilterComboBox.EnterKeyPressed, New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox.EnterKeyPressedEventHandler(AddressOf .BusinessLogic.FilterButton_Click)

                AddHandler .Fields.ProductIDFilterComboBox.SelectedValueChanged, New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox.SelectedValueChangedEventHandler(AddressOf .BusinessLogic.ProductIDFilterComboBox_SelectedValueChanged)
                AddHandler .Fields.ProductIDFilterComboBox.EnterKeyPressed, New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox.EnterKeyPressedEventHandler(AddressOf .BusinessLogic.FilterButton_Click)

                ' The text box's TextChanged also has its own handler, as the combo boxes' value
                ' changes do.
                AddHandler .Fields.DBSearchTextFilterTextBox.TextChanged, New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox.TextChangedEventHandler(AddressOf .BusinessLogic.DBSearchTextFilterTextBox_TextChanged)
                ' This line relies on VB delegate conversion to the event's type instead of naming
                ' the delegate explicitly.
                AddHandler .Fields.DBSearchTextFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            End With

        End Sub

    End Class

End Namespace
