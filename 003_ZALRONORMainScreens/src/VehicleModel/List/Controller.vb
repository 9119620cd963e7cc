' Connects the grid and button events to their BusinessLogic handlers when it is constructed. It
' needs config.Fields and config.BusinessLogic to be set already, and no handler is removed here.
Option Explicit On
Option Strict On

Namespace VehicleModel.List

  Public Class Controller

    Public Sub New(config As Configuration)

      With config
        AddHandler .Fields.GridSaveButton.Click, AddressOf .BusinessLogic.GridSaveButton_Click
        AddHandler .Fields.GridCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
        AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
        AddHandler .Fields.Grid.GridChanged, AddressOf .BusinessLogic.Grid_GridChanged
        AddHandler .Fields.Grid.Leave, AddressOf .BusinessLogic.Grid_Leave
        AddHandler .Fields.Grid.CellEditorInitialised, AddressOf .BusinessLogic.Grid_CellEditorInitialised
        AddHandler .Fields.Grid.RowClick, AddressOf .BusinessLogic.Grid_RowClick
      End With

    End Sub

  End Class

End Namespace
