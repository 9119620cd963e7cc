Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Images
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.DataModels
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Security

Namespace PurchaseOrderLine.Editor

    ''' <summary>
    ''' What this screen's Fields class exposes to the shared screen code.
    ''' </summary>
    Public Interface IFields
        Inherits RalnoRo.WinForms.Interfaces.IFields

        ''' <summary>
        ''' The line editor's Fields builds the title in 14-point white with the caption "Purchase
        ''' Order Line", and the subtitle in 12-point yellow.
        ''' </summary>
        Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
        Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
        Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' The line editor's Fields gives this property the initial value 2341.
        ''' </summary>
        Property AppScreenID As Integer?
        ''' <summary>
        ''' In Fields, Save and Delete are data actions limited to the "Purchasing" security group.
        ''' Cancel is captioned "&amp;Close" and gets no group.
        ''' </summary>
        Property MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
        Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button
        Property MainDeleteButton As RalnoRo.WinForms.Controls.Buttons.Button

    End Interface

End Namespace
