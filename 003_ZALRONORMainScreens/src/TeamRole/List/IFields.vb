Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports ZALRONOR.Common
Imports ZALRONOR.Common.Silos
Imports ZALRONOR.Common.Silos.Grid
Imports ZALRONOR.Common.Silos.Framework
Imports ZALRONOR.Common.DAL
Imports ZALRONOR.Common.DAL.Framework
Imports Telerik.WinControls.UI

Namespace TeamRole.List

    ''' <summary>
    ''' What this screen's Fields class exposes to the shared screen code.
    ''' </summary>
    Public Interface IFields
        Inherits RalnoRo.WinForms.Interfaces.IFields

        ''' <summary>
        ''' The interface fixes only the type of each member, here the Label and Button types
        ''' reached through the Imports, so every implementing Fields class must return all nine
        ''' members.
        ''' </summary>
        Property HeaderPanelTitleLabel As Label
        Property HeaderPanelSubTitleLabel As Label
        Property HeaderPanelUserInfoLabel As Label
        ''' <summary>
        ''' Nullable, so an implementation may leave the screen's ID unset, and any code that reads
        ''' it must handle Nothing.
        ''' </summary>
        Property AppScreenID As Integer?
        Property Tabs As TabStrip
        ''' <summary>
        ''' Tab and Grid are written with their full namespaces, which pins the intended types
        ''' whatever other namespaces the Imports bring in.
        ''' </summary>
        Property GridTab As RalnoRo.WinForms.Layout.Tabs.Tab
        Property GridSaveButton As Button
        Property GridCancelButton As Button
        Property Grid As RalnoRo.WinForms.Controls.Grids.Grid

    End Interface

End Namespace
