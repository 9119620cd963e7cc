' Connects the Production Pick List Items screen's controls to their event handlers on the
' configuration's BusinessLogic, so every click, grid edit, tab change and filter input ends up in
' that one object. All wiring happens in the constructor and the class keeps no state of its own.
' Configuration.Initialise creates this controller only while its _controller field is Nothing, so
' each handler is attached once per configuration.
Imports ZALRONOR.Common.Enums
Imports ZALRONOR.Common.Structures
Imports ZALRONOR.Common.Collections
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Base
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Objects
Imports RalnoRo.WinForms.Structures
Imports RalnoRo.WinForms.Events
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Calendars
Imports RalnoRo.WinForms.Properties
Imports RalnoRo.WinForms.Utilities
Imports RalnoRo.WinForms.Collections
Imports RalnoRo.WinForms.Settings

Namespace ProductionList.Details

Public Class Controller


#Region " Constructor "

    ''' <summary>
    ''' Initialises a new instance of the class with a configuration class.
    ''' </summary>
    ''' <param name="config">The configuration class.</param>
    Sub New(ByVal config As Configuration)

        ' This needs Fields and BusinessLogic to exist already, because the handlers are bound to
        ' that BusinessLogic instance. Configuration.Initialise creates both before the
        ' controller; if either were Nothing, the exception would be caught there and the screen
        ' would abort and close.
        With config

            ' A tab change goes to BusinessLogic, while Configuration.Refresh separately picks
            ' what to reload from Fields.Tabs.SelectedTab ("Main" or "Report").
            AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged
            AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
            AddHandler .Fields.ConfirmProductionListButton.Click, AddressOf .BusinessLogic.ConfirmProductionListButton_Click
            AddHandler .Fields.DiscardProductionListButton.Click, AddressOf .BusinessLogic.DiscardProductionListButton_Click
            AddHandler .Fields.ViewStock_MovementButton.Click, AddressOf .BusinessLogic.VIEWSTOCK_MOVEMENTBUTTON_Click
            AddHandler .Fields.ViewJobProductButton.Click, AddressOf .BusinessLogic.VIEWJOBPRODUCTBUTTON_Click
            AddHandler .Fields.ProductionListItemGrid.ButtonClick, AddressOf .BusinessLogic.ProductionListItemGrid_ButtonClick
            AddHandler .Fields.ProductionListItemGrid.GridChanged, AddressOf .BusinessLogic.ProductionListItemGrid_GridChanged
            AddHandler .Fields.ProductionListItemGrid.Leave, AddressOf .BusinessLogic.ProductionListItemGrid_Leave
            AddHandler .Fields.ProductionListItemGrid.CellValueChanged, AddressOf .BusinessLogic.ProductionListItemGrid_CellValueChanged
            AddHandler .Fields.ProductionListItemGrid.CellEditorInitialised, AddressOf .BusinessLogic.ProductionListItemGrid_CellEditorInitialised
            AddHandler .Fields.ProductionListItemGrid.RowClick, AddressOf .BusinessLogic.ProductionListItemGrid_RowClick

            ' The four filter panel buttons are handled by BusinessLogic rather than by
            ' Configuration, even though Configuration sets the collapse button's permission in
            ' SetContentPanelVisibility.
            AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
            AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
            AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

            'Attach events handlers to all Tab Controls
            AddHandler .Fields.ProductTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProductTypeIDFilterComboBox_SelectedValueChanged
            ' Pressing Enter in a filter control calls the same handler as the filter button, so
            ' both ways apply the filters identically.
            AddHandler .Fields.ProductTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.DBSearchTextFilterTextBox.TextChanged, AddressOf .BusinessLogic.DBSearchTextFilterTextBox_TextChanged
            AddHandler .Fields.DBSearchTextFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

        End With

    End Sub

#End Region

End Class

End Namespace
