Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Interfaces

Namespace Location.Editor

    ''' <summary>
    ''' What this screen's Fields class exposes to the shared screen code.
    ''' </summary>
    Public Interface IFields
        Inherits RalnoRo.WinForms.Interfaces.IFields

        Property AppScreenID As Integer?

    End Interface

End Namespace
