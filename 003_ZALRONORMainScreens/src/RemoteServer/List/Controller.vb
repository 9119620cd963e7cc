' Connects the add button, grid button clicks and grid row double-clicks to their BusinessLogic
' handlers in its constructor. It keeps no state, and it needs Fields and BusinessLogic to already
' exist on the Configuration.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls

Namespace RemoteServer.List

    Public Class Controller

        Public Sub New(config As Configuration)
            With config
                AddHandler .Fields.AddRemoteServerButton.Click, New RalnoRo.WinForms.Controls.Buttons.Button.ClickEventHandler(AddressOf .BusinessLogic.ADDREMOTESERVERBUTTON_Click)
                AddHandler .Fields.Grid.ButtonClick, New RalnoRo.WinForms.Controls.Grids.Grid.ButtonClickEventHandler(AddressOf .BusinessLogic.Grid_ButtonClick)
                AddHandler .Fields.Grid.RowDoubleClick, New RalnoRo.WinForms.Controls.Grids.Grid.RowDoubleClickEventHandler(AddressOf .BusinessLogic.Grid_RowDoubleClick)
            End With
        End Sub

    End Class

End Namespace
