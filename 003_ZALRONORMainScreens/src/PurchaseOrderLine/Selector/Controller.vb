' Connects the selector's search box, grid and button events to BusinessLogic handlers once, when
' built from the configuration.
Imports ZALRONOR.Common
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.Grids.Grids.DatabindingArgs
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.SubPanels
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Security


Namespace PurchaseOrderLine.Selector
    Public Class Controller

        Public Sub New(config As Configuration)
            With config
                ' Search Textbox Events
                AddHandler .Fields.SearchTextBox.Validated, AddressOf .BusinessLogic.SearchTextBox_Validated
                ' Enter runs the same handler as leaving the box, so either one triggers the
                ' search.
                AddHandler .Fields.SearchTextBox.EnterKeyPressed, AddressOf .BusinessLogic.SearchTextBox_Validated

                ' Grid Events
                AddHandler .Fields.[Grid].[ButtonClick], AddressOf .BusinessLogic.Grid_ButtonClick
                ' The double-click handler decides for itself whether to act as a select.
                AddHandler .Fields.[Grid].[RowDoubleClick], AddressOf .BusinessLogic.Grid_RowDoubleClick

                ' Button Events
                AddHandler .Fields.[MainClearButton].[Click], AddressOf .BusinessLogic.[ClearButton_Click]
                ' Clear returns OK with an empty selection; Cancel returns Cancel.
                AddHandler .Fields.[MainCancelButton].[Click], AddressOf .BusinessLogic.[CancelButton_Click]
            End With
        End Sub
    End Class
End Namespace
