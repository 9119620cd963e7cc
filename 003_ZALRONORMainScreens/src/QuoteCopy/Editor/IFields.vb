Imports ZALRONOR.Common
Imports ZALRONOR.Common.DAL.Silos
Imports ZALRONOR.Common.Helpers
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Structures
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.Containers.NavigationPanel
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.ListViews

Namespace QuoteCopy.Editor

    ''' <summary>
    ''' What this screen's Fields class exposes to the shared screen code.
    ''' </summary>
    Public Interface IFields
        Inherits RalnoRo.WinForms.Interfaces.IFields

        ''' <summary>
        ''' Gives the quote copy editor's shared code the three header labels and the Save and
        ''' Cancel buttons. Every member is typed with its full RalnoRo name. Unlike the
        ''' neighbouring editor interfaces in this document, this one declares no AppScreenID.
        ''' </summary>
        Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
        Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
        Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' Save and Cancel are the only actions exposed here.
        ''' </summary>
        Property MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
        Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button

    End Interface

End Namespace
