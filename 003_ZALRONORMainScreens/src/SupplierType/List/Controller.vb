' Connects the grid and its Save and Cancel buttons to BusinessLogic handlers once, when
' Configuration creates this object.
Namespace SupplierType.List
Public Class Controller

#Region "Controller Buttons and Events"

    ''' <summary>
    ''' Needs config.Fields and config.BusinessLogic already built; Configuration.Initialise creates
    ''' both before this.
    ''' </summary>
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

#End Region

End Class
End Namespace
