Imports RalnoRo.WinForms.Helpers
Imports Grids = RalnoRo.WinForms.Controls.Grids

Namespace DimensionType.List

Public Class Controller


    Public Sub New(config As Configuration)

        With config
            AddHandler .Fields.GridSaveButton.Click, AddressOf .BusinessLogic.GridSaveButton_Click

            AddHandler .Fields.GridCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

            AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
            AddHandler .Fields.Grid.GridChanged, AddressOf .BusinessLogic.Grid_GridChanged

            ' Leaving the grid lets BusinessLogic drop a new row that fails validation.
            AddHandler .Fields.Grid.Leave, AddressOf .BusinessLogic.Grid_Leave
            AddHandler .Fields.Grid.RowClick, AddressOf .BusinessLogic.Grid_RowClick
        End With

    End Sub

End Class

End Namespace
