Imports Telerik.WinControls.UI
Imports RalnoRo.WinForms.Controls.Base.Events
Imports RalnoRo.WinForms.Controls

Namespace Stock_Total.List
''' <summary>
''' Connects the screen's controls to the business logic handlers. The location filter is not a
''' control and gets no handler here.
''' </summary>
Public Class Controller
    ''' <summary>
    ''' Wires every handler once, here, with AddHandler and never removes any, so building a second
    ''' Controller from the same configuration would attach each handler again and run it twice per
    ''' event.
    ''' </summary>
    Sub New(ByVal config As Configuration)

        ' Fields and BusinessLogic are both read from the one configuration and must already be
        ' set, or the first AddHandler line fails on Nothing.
        With config
            AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged
            AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick

            ' FilterButton_Click is also the Enter-key target below, so its signature must fit
            ' both Click and EnterKeyPressed.
            AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
            AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
            AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

            AddHandler .Fields.ProductTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProductTypeIDFilterComboBox_SelectedValueChanged
            ' Pressing Enter in a filter field runs the same handler as the Filter button.
            AddHandler .Fields.ProductTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.ProductIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProductIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.ProductIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            ' TextChanged is raised for each edit of the text, not just when the filter is
            ' applied.
            AddHandler .Fields.DBSearchTextFilterTextBox.TextChanged, AddressOf .BusinessLogic.DBSearchTextFilterTextBox_TextChanged
            AddHandler .Fields.DBSearchTextFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            ' Unlike the three filter fields above, the checkbox gets no Enter-key wiring.
            AddHandler .Fields.HasUnAllocatedStockFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.HasUnAllocatedStockFilterCheckBox_ToggleStateChanged
        End With

    End Sub


End Class
End Namespace
