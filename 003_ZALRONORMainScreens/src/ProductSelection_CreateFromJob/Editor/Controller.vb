' Wires the editor's controls to BusinessLogic handlers when it is constructed, and keeps no state
' of its own.
Option Explicit On
Option Infer Off

Imports RalnoRo.WinForms.Controls.Enums

Namespace ProductSelection_CreateFromJob.Editor
	''' <summary>
	''' Where we create the event handlers that determine the action from a given user interaction
	''' </summary>
	Public Class Controller
#Region " Constructors "

		''' <summary>
		''' Fields and BusinessLogic must already exist when this runs; Configuration.Initialise
		''' creates both before the Controller.
		''' </summary>
		Public Sub New(ByVal config As Configuration)
			With config
				AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
				AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
				AddHandler .Fields.ClientIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ClientIDComboBox_SelectedValueChanged
				AddHandler .Fields.EndClientIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.EndClientIDComboBox_SelectedValueChanged
				AddHandler .Fields.NewProductNameTextBox.TextChanged, AddressOf .BusinessLogic.NewProductNameTextBox_TextChanged
			End With
		End Sub

#End Region

	End Class
End Namespace
