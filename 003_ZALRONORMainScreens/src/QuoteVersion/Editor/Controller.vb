' Wires the editor's save, cancel, combo and date-picker events to BusinessLogic handlers at
' construction and holds no state of its own. It must be constructed after Fields and
' BusinessLogic exist, which Configuration.Initialise ensures.
Imports ZALRONOR.Common
Imports ZALRONOR.Main.Controls
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels


Namespace QuoteVersion.Editor

	Public Class Controller

		''' <summary>
		''' Wire up of the various events that the fields expose
		''' </summary>
		Public Sub New(config As Configuration)

			With config

				AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
				AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

				AddHandler .Fields.QuoteByUIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.QuoteByUIDComboBox_SelectedValueChanged
				AddHandler .Fields.QuoteDateDatePicker.ValueChanged, AddressOf .BusinessLogic.QuoteDateDatePicker_ValueChanged

			End With
		End Sub

	End Class

End Namespace
