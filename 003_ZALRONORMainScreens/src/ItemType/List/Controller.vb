' Connects the grid's button, change, leave and row-click events and the save and cancel buttons
' to BusinessLogic handlers.
Namespace ItemType.List
Public Class Controller
    ''' <summary>
    ''' Configuration.Initialise builds this after Fields and BusinessLogic exist.
    ''' </summary>
    Sub New(config As Configuration)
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
