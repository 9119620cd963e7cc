' Connects the supplier price list screen's controls to their handlers. The constructor subscribes
' each tab, button, grid, filter and keyboard event on the Fields controls to a method on
' BusinessLogic, so the rest of the screen reacts only through those handlers.
' Configuration.Initialise builds Fields and BusinessLogic before creating the Controller, and
' creates it only once per Configuration, so each handler is attached a single time.
Namespace SupplierProduct.List

    Public Class Controller

        ' subscribe to events
        '--------------------
        Public Sub New(config As Configuration)
            ' Both config.Fields and config.BusinessLogic must already exist here, because
            ' AddressOf binds to the BusinessLogic instance present at this moment; a later
            ' replacement of that instance would not receive these events.
            With config
                ' Form
                '-----

                ' Tab selection
                AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged

                ' Grid Tab
                '---------

                ' buttons
                AddHandler .Fields.GridSaveButton.Click, AddressOf .BusinessLogic.GridSaveButton_Click
                ' The grid's cancel button goes to the shared CancelButton_Click handler rather
                ' than a grid-specific one.
                AddHandler .Fields.GridCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

                ' grid
                AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
                ' The grid has seven event subscriptions, covering edits, editor setup, leaving
                ' the grid and row clicks, all handled by the same BusinessLogic instance.
                AddHandler .Fields.Grid.GridChanged, AddressOf .BusinessLogic.Grid_GridChanged
                AddHandler .Fields.Grid.Leave, AddressOf .BusinessLogic.Grid_Leave
                AddHandler .Fields.Grid.CellValueChanged, AddressOf .BusinessLogic.Grid_CellValueChanged
                AddHandler .Fields.Grid.CellEditorInitialised, AddressOf .BusinessLogic.Grid_CellEditorInitialised
                AddHandler .Fields.Grid.RowClick, AddressOf .BusinessLogic.Grid_RowClick
                AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

                ' Report Tab
                '-----------

                ' Filters
                '--------

                ' filter panel
                AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
                AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
                AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

                ' filter drop downs
                AddHandler .Fields.SupplierIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.SupplierIDFilterComboBox_SelectedValueChanged
                ' Pressing Enter in any filter combo box or in the search text box runs
                ' FilterButton_Click, so it has the same effect as clicking the Filter button.
                AddHandler .Fields.SupplierIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.ProductTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProductTypeIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.ProductTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.ProductIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProductIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.ProductIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                ' filter fields
                AddHandler .Fields.DBSearchTextFilterTextBox.TextChanged, AddressOf .BusinessLogic.DBSearchTextFilterTextBox_TextChanged
                AddHandler .Fields.DBSearchTextFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                ' The active checkbox responds to ToggleStateChanged and has no Enter shortcut to
                ' filtering.
                AddHandler .Fields.IsActiveFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsActiveFilterCheckBox_ToggleStateChanged

            End With
        End Sub

    End Class

End Namespace
