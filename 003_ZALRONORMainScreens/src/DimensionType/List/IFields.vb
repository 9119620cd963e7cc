Imports System.Drawing.ContentAlignment
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports Telerik.WinControls.UI

Namespace DimensionType.List

    ''' <summary>
    ''' What this screen's Fields class exposes to the shared screen code.
    ''' </summary>
    Public Interface IFields
        Inherits RalnoRo.WinForms.Interfaces.IFields

        ''' <summary>
        ''' There are no filter panel members here, unlike the DBUser and DBUserRole list
        ''' interfaces.
        ''' </summary>
        Property HeaderPanelTitleLabel As Label
        Property HeaderPanelSubTitleLabel As Label
        Property HeaderPanelUserInfoLabel As Label
        Property AppScreenID As Integer?
        ''' <summary>
        ''' Tabs and GridTab come as a pair, as in DBUserRoleSecurity's list.
        ''' </summary>
        Property Tabs As TabStrip
        Property GridTab As Tab
        ''' <summary>
        ''' Save and Cancel are named for the grid, matching the Grid and GridTab declared with
        ''' them.
        ''' </summary>
        Property GridSaveButton As Button
        Property GridCancelButton As Button
        Property Grid As Grid

    End Interface

End Namespace
