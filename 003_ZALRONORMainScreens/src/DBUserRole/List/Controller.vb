Imports RalnoRo.WinForms

Namespace DBUserRole.List
''' <summary>
''' Connects the toolbar, grid and filter controls to BusinessLogic handlers. Configuration creates
''' it once, after Fields and BusinessLogic, so each handler is attached once and bound to that
''' BusinessLogic instance. No handler is removed here.
''' </summary>
Public Class Controller

    ''' <summary>
    ''' Config.Fields and config.BusinessLogic must already be set when this runs, because every
    ''' control and handler is read here and nowhere else.
    ''' </summary>
    Public Sub New(
      ByVal config As Configuration)
        ' The With block evaluates config once, so each delegate below is bound to the
        ' BusinessLogic object config holds at this moment; assigning a new BusinessLogic to
        ' config later does not redirect these events.
        With config

            'toolbar
            AddHandler .Fields.GridSaveButton.Click, New Controls.Buttons.Button.ClickEventHandler(AddressOf .BusinessLogic.GridSaveButton_Click)
            ' The grid's cancel button goes to the general CancelButton_Click handler, not a
            ' grid-specific one.
            AddHandler .Fields.GridCancelButton.Click, New Controls.Buttons.Button.ClickEventHandler(AddressOf .BusinessLogic.CancelButton_Click)
            AddHandler .Fields.Grid.ButtonClick, New Controls.Grids.Grid.ButtonClickEventHandler(AddressOf .BusinessLogic.Grid_ButtonClick)
            AddHandler .Fields.Grid.GridChanged, New Controls.Grids.Grid.GridChangedEventHandler(AddressOf .BusinessLogic.Grid_GridChanged)
            ' Leave is the standard control event, so Grid_Leave must match the plain (sender,
            ' EventArgs) signature.
            AddHandler .Fields.Grid.Leave, New EventHandler(AddressOf .BusinessLogic.Grid_Leave)
            AddHandler .Fields.Grid.CellEditorInitialised, New Controls.Grids.Grid.CellEditorInitialisedEventHandler(AddressOf .BusinessLogic.Grid_CellEditorInitialised)

            AddHandler .Fields.Grid.RowClick, New Controls.Grids.Grid.RowClickEventHandler(AddressOf .BusinessLogic.Grid_RowClick)
            AddHandler .Fields.Grid.RowDoubleClick, New Controls.Grids.Grid.RowDoubleClickEventHandler(AddressOf .BusinessLogic.Grid_RowDoubleClick)

            ' Collapse and expand are separate buttons, each wired to its own handler.
            AddHandler .Fields.FilterPanelFilterButton.Click, New Controls.Buttons.Button.ClickEventHandler(AddressOf .BusinessLogic.FilterButton_Click)
            AddHandler .Fields.FilterPanelClearButton.Click, New Controls.Buttons.Button.ClickEventHandler(AddressOf .BusinessLogic.ClearFilterButton_Click)
            AddHandler .Fields.FilterPanelCollapseButton.Click, New Controls.Buttons.Button.ClickEventHandler(AddressOf .BusinessLogic.CollapseFilterButton_Click)
            AddHandler .Fields.FilterPanelExpandButton.Click, New Controls.Buttons.Button.ClickEventHandler(AddressOf .BusinessLogic.ExpandFilterButton_Click)

        End With
    End Sub

End Class
End Namespace
