Imports ZALRONOR.Common
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports IDataQuote = ZALRONOR.Common.DAL.Interfaces.IQuote_Search
Imports RalnoRo.WinForms
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition

Namespace Quote.Selector

    ''' <summary>
    ''' What this screen's Fields class exposes to the shared screen code.
    ''' </summary>
    Public Interface IFields
        Inherits RalnoRo.WinForms.Interfaces.IFields

        ''' <summary>
        ''' Exposes the selector screen's title and subtitle labels, a Clear and a Cancel button,
        ''' and a HasFiltersChanged flag. It has no user info label or Save button.
        ''' </summary>
        Property HeaderPanelTitleLabel As Label
        Property HeaderPanelSubTitleLabel As Label
        Property MainClearButton As Button
        Property MainCancelButton As Button
        ''' <summary>
        ''' A plain Boolean flag, not a control, kept so shared code can tell whether the filters
        ''' differ.
        ''' </summary>
        Property HasFiltersChanged As Boolean

    End Interface

End Namespace
