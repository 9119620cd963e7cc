' Connects the grid's button-click and row double-click events to their BusinessLogic handlers
' when it is constructed.
Imports RalnoRo.WinForms.Base

Namespace Location.List

	Public Class Controller

		Public Sub New(config As Configuration)
			With config
				AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
				AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick
			End With
		End Sub

	End Class

End Namespace
