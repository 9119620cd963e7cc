' Attaches the save, cancel, job selection and start date events to their business logic handlers
' once, when the configuration constructs the controller.
Imports RalnoRo.WinForms.Controls.Enums

Namespace QuoteToJob.Editor

Public Class Controller
	
	
#Region "ASSIGN CONTROL EVENTS THAT CAUSE BUSINESS CODE"
	
	Public Sub New(config As Configuration)
	
		With config
	

			'BASE CONTROLS
			'MainControlsPanel and MainCancelPanel
			AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
			AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

			AddHandler .Fields.JobByUIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.JobByUIDComboBox_SelectedValueChanged
			AddHandler .Fields.StartDateDatePicker.ValueChanged, AddressOf .BusinessLogic.StartDateDatePicker_ValueChanged
        End With
		
	End Sub
	
#End Region
	
End Class

End Namespace
