Namespace VATRate.List

    ''' <summary>
    ''' The Controller handles the event bindings on Screen.
    ''' </summary>
    Public Class Controller

#Region " Initialisation "

        ''' <summary>
        ''' Initialises an instance of an instance of the Controller class.
        ''' </summary>
        Public Sub New(ByVal config As Configuration)

            ' Handlers are bound once, at construction. Configuration creates this class after
            ' Fields and BusinessLogic, so both exist here.
            With config

                'Event bindings between BusinessLogic and Fields/Controls on Screen.

#Region " Events My Tab "

                ' Save and cancel are handled by BusinessLogic.
                AddHandler .Fields.GridSaveButton.Click, AddressOf .BusinessLogic.GridSaveButton_Click
                AddHandler .Fields.GridCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

#End Region

#Region " Events Grid Tab"

                ' All grid interaction is routed to BusinessLogic.
                AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
                AddHandler .Fields.Grid.GridChanged, AddressOf .BusinessLogic.Grid_GridChanged
                AddHandler .Fields.Grid.Leave, AddressOf .BusinessLogic.Grid_Leave
                AddHandler .Fields.Grid.CellEditorInitialised, AddressOf .BusinessLogic.Grid_CellEditorInitialised
                AddHandler .Fields.Grid.RowClick, AddressOf .BusinessLogic.Grid_RowClick

#End Region

            End With

        End Sub

#End Region

    End Class


End Namespace
