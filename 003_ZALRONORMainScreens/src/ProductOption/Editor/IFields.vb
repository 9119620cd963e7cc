Imports ZALRONOR.Common
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces

Namespace ProductOption.Editor

    ''' <summary>
    ''' What this screen's Fields class exposes to the shared screen code.
    ''' </summary>
    Public Interface IFields
        Inherits RalnoRo.WinForms.Interfaces.IFields

        ''' <summary>
        ''' Declared members are only those the shared screen code reads beyond the base RalnoRo
        ''' IFields. The View in this namespace places the title and subtitle labels in its header.
        ''' </summary>
        Property HeaderPanelTitleLabel As Label
        Property HeaderPanelSubTitleLabel As Label
        Property HeaderPanelUserInfoLabel As Label
        ''' <summary>
        ''' Nullable, so an implementer may leave it Nothing; nothing in this interface requires a
        ''' value.
        ''' </summary>
        Property AppScreenID As Integer?
        ''' <summary>
        ''' The View in this namespace puts MainCancelButton and MainSaveButton side by side at the
        ''' right of the button row, 100 pixels each.
        ''' </summary>
        Property MainSaveButton As Button
        Property MainCancelButton As Button

    End Interface

End Namespace
