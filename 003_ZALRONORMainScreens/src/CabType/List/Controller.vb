' Connects the grid's events and the save and cancel buttons to the matching business logic
' handlers.
Namespace CabType.List

Public Class Controller

    ''' <summary>
    ''' Needs config.Fields and config.BusinessLogic to be built already. Initialise creates both of
    ''' them before this constructor runs, and builds the controller only once.
    ''' </summary>
    Sub New(ByVal config As Configuration)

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
