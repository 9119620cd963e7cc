' Routes the stocktake list screen's control events to handlers on the configuration's business
' logic object; the controller keeps no state once constructed.
Namespace Stocktake.List
    Public Class Controller

        ''' <summary>
        ''' Each construction attaches another set of handlers, so two controllers over one
        ''' configuration would run every handler twice.
        ''' </summary>
        Public Sub New(config As Configuration)
            With config
                ' Set event handlers for main screen
                AddHandler .Fields.AddStockTakeButton.Click, AddressOf .BusinessLogic.ADDSTOCKTAKEBUTTON_Click
                ' What a grid button click or a double-clicked row does is decided entirely by the
                ' business logic handlers, not here.
                AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
                AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

                ' Set event handlers for filter fields
                AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
                AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
                AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click
                ' Each date picker reports both value changes and focus loss, each to its own
                ' handler.
                AddHandler .Fields.DateFromFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.DateFromFilterDatePicker_ValueChanged
                AddHandler .Fields.DateFromFilterDatePicker.Leave, AddressOf .BusinessLogic.DateFromFilterDatePicker_Leave
                ' Pressing Enter in either date picker runs the filter button's handler, so
                ' filtering needs no click.
                AddHandler .Fields.DateFromFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.DateToFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.DateToFilterDatePicker_ValueChanged
                AddHandler .Fields.DateToFilterDatePicker.Leave, AddressOf .BusinessLogic.DateToFilterDatePicker_Leave
                AddHandler .Fields.DateToFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.IsUnconfirmedFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsUnconfirmedFilterCheckBox_ToggleStateChanged
            End With
        End Sub

    End Class
End Namespace
