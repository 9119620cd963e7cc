' Wires the list screen's save and cancel buttons and grid events to handlers on BusinessLogic. It
' keeps no state, so Configuration must create Fields and BusinessLogic before constructing it.
Imports System.Windows.Forms
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Grids
Imports ZALRONOR.Main.Support

Namespace ClientType.List
    Public Class Controller
#Region " Properties "


#End Region

#Region " Controller Wiring "

        ''' <summary>
        ''' Every construction adds another set of handlers, so building it twice would run each
        ''' handler twice.
        ''' </summary>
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

#End Region

    End Class
End Namespace
