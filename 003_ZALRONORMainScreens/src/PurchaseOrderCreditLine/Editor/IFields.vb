Imports RalnoRo
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Labels

Namespace PurchaseOrderCreditLine.Editor

    ''' <summary>
    ''' What this screen's Fields class exposes to the shared screen code.
    ''' </summary>
    Public Interface IFields
        Inherits RalnoRo.WinForms.Interfaces.IFields

        ''' <summary>
        ''' These are the header labels common to all the screen interfaces, written here with fully
        ''' qualified type names.
        ''' </summary>
        Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
        Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
        Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' Save, Cancel and Delete match the line editor interface. Unlike the other editor
        ''' interfaces, this one declares no AppScreenID. The credit line ID, cancelled, pending and
        ''' order line values that GetState reads are not members of this interface.
        ''' </summary>
        Property MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
        Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button
        Property MainDeleteButton As RalnoRo.WinForms.Controls.Buttons.Button

    End Interface

End Namespace
