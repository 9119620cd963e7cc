Imports ZALRONOR.Common
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.GroupBoxes
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.ToolStrip
Imports RalnoRo.WinForms.Helpers

Namespace ContactLog_Client.Editor

    ''' <summary>
    ''' What this screen's Fields class exposes to the shared screen code.
    ''' </summary>
    Public Interface IFields
        Inherits RalnoRo.WinForms.Interfaces.IFields

        ''' <summary>
        ''' Nullable, so an implementer may leave it without a value. ErrorLog's Fields instead
        ''' starts its own at a fixed number.
        ''' </summary>
        Property AppScreenID As Integer?
        ''' <summary>
        ''' The title and subtitle are the labels CriticalError's View places in its header panel,
        ''' and the same names are used here.
        ''' </summary>
        Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
        Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
        Property HeaderPanelUserInfoLabel As Label
        ''' <summary>
        ''' Save, Cancel and Delete all use the framework Button type. CriticalError's interface has
        ''' only Save and Cancel.
        ''' </summary>
        Property MainSaveButton As Button
        Property MainCancelButton As Button
        Property MainDeleteButton As Button

    End Interface

End Namespace
