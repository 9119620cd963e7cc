' Keeps one GridColumn reference per column for two grids, in two structures nested in the partial
' Fields class so that other parts of that class can reach a column by name. Every property is
' Shared, so each reference is a single value for the whole application domain rather than one per
' grid instance, and it reads as Nothing until something assigns it. Both sets start with the same
' six COLUMN_ entries and the same identity and name columns. The costing set then adds quantity
' and cost columns, while the sign-out set keeps only AvailableQty and adds two BlankText columns.
Option Explicit On
Option Strict On

Imports ZALRONOR.Common
Imports ZALRONOR.Common.DAL
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Main.Core
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Defaults
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Dialogs
Imports RalnoRo.WinForms.Core
Imports RalnoRo.WinForms.Commands
Imports ZALRONOR.Common.Library

Namespace JobProduct.Details

    Partial Public Class Fields

        ''' <summary>
        ''' The structure has no instance members, so it acts only as a named container for shared
        ''' column references, and Friend limits it to this assembly.
        ''' </summary>
        Friend Structure BOMCostingGrid_Columns

            ''' <summary>
            ''' These six COLUMN_ entries are the same in both structures, so code that handles them
            ''' can be written once per structure in the same form.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn

            ''' <summary>
            ''' The entries from here on are the grid's data columns, beginning with the identity
            ''' and name columns that the sign-out set repeats.
            ''' </summary>
            Public Shared Property ClientID As GridColumn
            Public Shared Property IsCurrent As GridColumn
            Public Shared Property IsNotConsumable As GridColumn
            Public Shared Property JobID As GridColumn
            Public Shared Property ProductTypeID As GridColumn
            Public Shared Property RowNo As GridColumn
            Public Shared Property TrafficLightID As GridColumn
            Public Shared Property ProductTypeName As GridColumn
            Public Shared Property ProductName As GridColumn
            Public Shared Property ProductOptionName As GridColumn
            Public Shared Property BOMQty As GridColumn
            Public Shared Property TotalCost As GridColumn
            Public Shared Property UsedQty As GridColumn
            Public Shared Property AvailableQty As GridColumn
            Public Shared Property PurchaseQty As GridColumn
            Public Shared Property AllocatedCost As GridColumn
            Public Shared Property RequiredQty As GridColumn
            Public Shared Property RequiredCost As GridColumn


        End Structure

        ''' <summary>
        ''' This set is separate from the costing set's shared values, so assigning a costing column
        ''' never changes a sign-out column that has the same name.
        ''' </summary>
        Friend Structure BOMSignOutGrid_Columns

            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn

            Public Shared Property ClientID As GridColumn
            Public Shared Property IsCurrent As GridColumn
            Public Shared Property IsNotConsumable As GridColumn
            Public Shared Property JobID As GridColumn
            Public Shared Property ProductTypeID As GridColumn
            Public Shared Property RowNo As GridColumn
            Public Shared Property TrafficLightID As GridColumn
            Public Shared Property ProductTypeName As GridColumn
            Public Shared Property ProductName As GridColumn
            Public Shared Property ProductOptionName As GridColumn
            ''' <summary>
            ''' AvailableQty is the only quantity column this set shares with the costing set, and
            ''' it has none of that set's cost columns.
            ''' </summary>
            Public Shared Property AvailableQty As GridColumn

            ''' <summary>
            ''' These two columns appear only in the sign-out set.
            ''' </summary>
            Public Shared Property QtyTakenBlankText As GridColumn
            Public Shared Property TakenByBlankText As GridColumn

        End Structure

    End Class

End Namespace
