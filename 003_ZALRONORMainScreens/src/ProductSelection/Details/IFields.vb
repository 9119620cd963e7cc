Imports ZALRONOR.Common
Imports ZALRONOR.Common.DAL.Silos
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Bootstrapping
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Menu
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports Telerik.WinControls.UI

Namespace ProductSelection.Details

    ''' <summary>
    ''' What this screen's Fields class exposes to the shared screen code.
    ''' </summary>
    Public Interface IFields
        Inherits RalnoRo.WinForms.Interfaces.IFields

        ''' <summary>
        ''' Only the members the shared code reads beyond the base RalnoRo IFields are declared
        ''' here.
        ''' </summary>
        Property HeaderPanelTitleLabel As Label
        Property HeaderPanelSubTitleLabel As Label
        Property HeaderPanelUserInfoLabel As Label
        ''' <summary>
        ''' Nullable, so an implementer may leave it Nothing.
        ''' </summary>
        Property AppScreenID As Integer?
        ''' <summary>
        ''' The TabStrip holds the screen's tab pages; MainTab is declared separately so that code
        ''' can reach that tab directly.
        ''' </summary>
        Property Tabs As TabStrip
        Property MainTab As Tab
        ''' <summary>
        ''' MainSaveButton and MainCancelButton are the screen's save and cancel actions, as in the
        ''' other editor and details interfaces.
        ''' </summary>
        Property MainSaveButton As Button
        Property MainCancelButton As Button
        ''' <summary>
        ''' The label and the combo box it captions are paired by name, with the label taking the
        ''' _Label suffix.
        ''' </summary>
        Property ClientIDComboBox_Label As Label
        Property ClientIDComboBox As ComboBox

    End Interface

End Namespace
