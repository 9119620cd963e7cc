Imports ZALRONOR.Common.ExtensionMethods
Imports ZALRONOR.Common.DataLayer.Data.MainDS.AppScreensTableAdapters
Imports System.Data.SqlClient
Imports ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Config
Imports RalnoRo.WinForms.Helpers
Imports ZALRONOR.Common.Helpers
Imports RalnoRo.Reporting

Namespace Config.Editor

    ''' <summary>
    ''' What this screen's Fields class exposes to the shared screen code.
    ''' </summary>
    Public Interface IFields
        Inherits RalnoRo.WinForms.Interfaces.IFields

        Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
        Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
        Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' Int32? is the same type as Integer?, so AppScreenID has one type across every screen
        ''' interface here.
        ''' </summary>
        Property AppScreenID As Int32?
        ''' <summary>
        ''' Only save and cancel buttons are declared; unlike the contact editor, this screen has no
        ''' delete button.
        ''' </summary>
        Property MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
        Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button
        ''' <summary>
        ''' This is a nullable ID value rather than a control; read Value only after checking
        ''' HasValue.
        ''' </summary>
        Property ID As Int32?

    End Interface

End Namespace
