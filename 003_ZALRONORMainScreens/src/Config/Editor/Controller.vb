' Connects the editor's controls to BusinessLogic. The save and cancel button clicks and the
' TextChanged event of each of the eight text boxes go to the matching BusinessLogic handler. All
' wiring happens once in the constructor, and nothing here removes it.
Imports ZALRONOR.Common
Imports ZALRONOR.Common.DAL
Imports RalnoRo.WinForms

Namespace Config.Editor

Public Class Controller
#Region "Constructor"
		''' <summary>
		''' Needs config.Fields and config.BusinessLogic already created, as
		''' Configuration.Initialise ensures before building the Controller. The handlers are bound
		''' to that particular BusinessLogic instance.
		''' </summary>
		Public Sub New(config As Configuration)

         With config

            'Control Events
            AddHandler .Fields.MainSaveButton.Click, New RalnoRo.WinForms.Controls.Buttons.Button.ClickEventHandler(AddressOf .BusinessLogic.MainSaveButton_Click)
            AddHandler .Fields.MainCancelButton.Click, New RalnoRo.WinForms.Controls.Buttons.Button.ClickEventHandler(AddressOf .BusinessLogic.CancelButton_Click)

            ' Each text box gets its own handler, so which BusinessLogic method runs identifies
            ' the box that changed.
            AddHandler .Fields.CCEmailAddressTextBox.TextChanged, New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox.TextChangedEventHandler(AddressOf .BusinessLogic.CCEmailAddressTextBox_TextChanged)
            AddHandler .Fields.CompanyAddressDetailsTextBox.TextChanged, New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox.TextChangedEventHandler(AddressOf .BusinessLogic.CompanyAddressDetailsTextBox_TextChanged)
            AddHandler .Fields.CompanyContactDetailsTextBox.TextChanged, New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox.TextChangedEventHandler(AddressOf .BusinessLogic.CompanyContactDetailsTextBox_TextChanged)
            AddHandler .Fields.CompanyFooterTextBox.TextChanged, New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox.TextChangedEventHandler(AddressOf .BusinessLogic.CompanyFooterTextBox_TextChanged)
            AddHandler .Fields.DefaultSignatureTextBox.TextChanged, New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox.TextChangedEventHandler(AddressOf .BusinessLogic.DefaultSignatureTextBox_TextChanged)
            AddHandler .Fields.JobFooterTextTextBox.TextChanged, New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox.TextChangedEventHandler(AddressOf .BusinessLogic.JobFooterTextTextBox_TextChanged)
            AddHandler .Fields.QuoteFooterTextTextBox.TextChanged, New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox.TextChangedEventHandler(AddressOf .BusinessLogic.QuoteFooterTextTextBox_TextChanged)
            AddHandler .Fields.TestEmailAddressTextBox.TextChanged, New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox.TextChangedEventHandler(AddressOf .BusinessLogic.TestEmailAddressTextBox_TextChanged)


         End With
      End Sub

#End Region

   End Class


End Namespace
