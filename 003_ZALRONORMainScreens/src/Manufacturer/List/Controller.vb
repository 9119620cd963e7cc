' Connects the Save and Cancel buttons and the grid's button, change, leave and row-click events
' to the matching BusinessLogic handlers. It must be created after BusinessLogic, as
' Configuration.Initialise does.
Namespace Manufacturer.List
Public Class Controller
    Public Sub New(ByVal config As Configuration)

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
