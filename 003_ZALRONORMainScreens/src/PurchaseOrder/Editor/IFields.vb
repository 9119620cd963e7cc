Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Events
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security

Namespace PurchaseOrder.Editor

    ''' <summary>
    ''' What this screen's Fields class exposes to the shared screen code.
    ''' </summary>
    Public Interface IFields
        Inherits RalnoRo.WinForms.Interfaces.IFields

        ''' <summary>
        ''' Title, subtitle and user-info labels make up the header panel. Every screen interface
        ''' here declares all three, so shared header code can rely on them on any of these screens.
        ''' </summary>
        Property HeaderPanelTitleLabel As Label
        Property HeaderPanelSubTitleLabel As Label
        Property HeaderPanelUserInfoLabel As Label
        Property AppScreenID As Integer?
        ''' <summary>
        ''' Save and Cancel are the only members this interface adds beyond the Details interface.
        ''' Unlike the line and credit-line editors, it exposes no Delete button.
        ''' </summary>
        Property MainSaveButton As Button
        Property MainCancelButton As Button

    End Interface

End Namespace
