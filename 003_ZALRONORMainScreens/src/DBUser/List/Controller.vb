Imports ZALRONOR.Main.Screens.DBUser.Editor

Namespace DBUser.List

    ''' <summary>
    ''' Screen Controller - New style: Assign events on Screen Fields to Business Logic
    ''' </summary>
    Public Class Controller
        '
        Public Sub New(config As Configuration)
            '
            With config

                ' TAB selecteD
                AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged

                AddHandler .Fields.AddDBUserButton.Click, AddressOf .BusinessLogic.ADDDBUSERBUTTON_Click

                ' GRIDS BUTTON clicked ... etc
                AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick ' Button clicked in a Grid in the "LookupTab",
                ' A double-click goes through Grid_RowDoubleClick, which checks the Edit button's
                ' permissions before opening the editor.
                AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick ' Row double click in a Grid in the LookupTab...

                ' FILTER PANEL buttons
                AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
                ' FILTER PANEL buttons
                AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
                AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
                AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

                ' SUPERFILTERS - Associated controls off SCREEN
                AddHandler .Fields.UserRoleIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.UserRoleIDFilterComboBox_SelectedValueChanged
                ' Enter in the role combo runs the same path as clicking the Filter button.
                AddHandler .Fields.UserRoleIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                ' FILTERS - Associated controls ON SCREEN
                AddHandler .Fields.IsActiveFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsActiveFilterCheckBox_ToggleStateChanged

                ' Every keystroke clears the cached grid data and hides the content until Filter
                ' is clicked.
                AddHandler .Fields.DBSearchTextFilterTextBox.TextChanged, AddressOf .BusinessLogic.DBSearchTextFilterTextBox_TextChanged
                ' Enter in the search box runs the same path as clicking the Filter button.
                AddHandler .Fields.DBSearchTextFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click


            End With
            '
        End Sub
        '
    End Class
End Namespace
