' Connects the screen's save, cancel, grid and filter panel events to the matching BusinessLogic
' handlers, all within the constructor. The constructor reads Fields and BusinessLogic from the
' Configuration, so it must run after both exist. Configuration creates it only once, so each
' handler is attached once.
Namespace StockLocation.List
Public Class Controller

    Public Sub New(config As Configuration)


        With config

#Region "Buttons"

            AddHandler .Fields.GridSaveButton.Click, AddressOf .BusinessLogic.GridSaveButton_Click
            AddHandler .Fields.GridCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

#End Region

#Region "Grids"

            ' Grid_ButtonClick receives the button name and acts only on "GRID_DELETEBUTTON".
            AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
            AddHandler .Fields.Grid.GridChanged, AddressOf .BusinessLogic.Grid_GridChanged
            AddHandler .Fields.Grid.Leave, AddressOf .BusinessLogic.Grid_Leave
            AddHandler .Fields.Grid.CellEditorInitialised, AddressOf .BusinessLogic.Grid_CellEditorInitialised
            AddHandler .Fields.Grid.RowClick, AddressOf .BusinessLogic.Grid_RowClick

#End Region

#Region "Filter Panel"

            AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
            AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
            AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

#End Region

        End With

    End Sub

End Class
End Namespace
