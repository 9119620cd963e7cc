' Wires the VAT type list controls to BusinessLogic when constructed: the save and cancel button
' clicks, and the grid's button-click, change, leave and row-click events. Each new Controller
' adds these handlers again, so Configuration creates only one.
Imports ZALRONOR.Main.Screens.VATType.List

Namespace VATType.List
Public Class Controller
    Public Sub New(config As Configuration)
        With config
            AddHandler .Fields.GridSaveButton.Click, AddressOf .BusinessLogic.GridSaveButton_Click
            AddHandler .Fields.GridCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
            AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
            AddHandler .Fields.Grid.GridChanged, AddressOf .BusinessLogic.Grid_GridChanged
            AddHandler .Fields.Grid.Leave, AddressOf .BusinessLogic.Grid_Leave
            AddHandler .Fields.Grid.RowClick, AddressOf .BusinessLogic.Grid_RowClick
        End With
    End Sub
End Class
End Namespace
