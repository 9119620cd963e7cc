' Groups the GridColumn handles for the purchase order detail grids into structures whose members
' are all Shared properties. Each handle is therefore one value per type, not per form instance,
' and any two Fields objects read and write the same column objects. Nothing here creates or
' assigns a column, so every property is Nothing until something assigns it. The line and
' allocation grids share the same six row-state and error columns ahead of their data columns.
Imports ZALRONOR.Common.StaticDatasets

Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Interfaces.Controls.Grids
Imports RalnoRo.WinForms.Enumerators.Controls.Grids

Namespace PurchaseOrder.Details

    Partial Public Class Fields
        Implements IFields

#Region "Grids"

#Region "Job Tab"

        ''' <summary>
        ''' Used only as a container for Shared properties; a variable of this structure holds no
        ''' per-instance state.
        ''' </summary>
        Friend Structure PurchaseOrderLineGrid_Columns

            ''' <summary>
            ''' Row state flags; the same three names recur in each grid structure here, so code
            ''' that handles row state can treat the grids alike.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn

            ''' <summary>
            ''' Error flag, button and text columns appear only in the line and allocation grids.
            ''' </summary>
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn

            Public Shared Property PurchaseOrderID As GridColumn

            Public Shared Property PurchaseOrderLineID As GridColumn
            Public Shared Property TrafficLightID As GridColumn
            Public Shared Property PurchaseOrderLineNoText As GridColumn

            Public Shared Property PostSeparator40698 As GridColumn

            Public Shared Property ProductTypeName As GridColumn
            Public Shared Property ProductName As GridColumn
            Public Shared Property ProductCode As GridColumn
            Public Shared Property ShortProductNotes As GridColumn

            Public Shared Property ProductOptionName As GridColumn

            Public Shared Property BatchSize As GridColumn
            Public Shared Property BatchQty As GridColumn
            Public Shared Property ItemQty As GridColumn
            Public Shared Property BatchPrice As GridColumn
            Public Shared Property DeliveryItemPrice As GridColumn

            ''' <summary>
            ''' PreSeparator40678 and PostSeparator40698 are ordinary GridColumn handles with names
            ''' kept as they stand.
            ''' </summary>
            Public Shared Property PreSeparator40678 As GridColumn

            Public Shared Property LinePrice As GridColumn
            Public Shared Property TotalLinePrice As GridColumn

            Public Shared Property EditPurchaseOrderLineButton As GridColumn
            Public Shared Property DeleteButton As GridColumn

        End Structure

        ''' <summary>
        ''' Carries JobID, ProductID and PurchaseOrderID keys beside its display columns, and has no
        ''' edit or delete button columns, unlike the line grid.
        ''' </summary>
        Friend Structure StockAllocationGrid_Columns

            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn

            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn

            Public Shared Property JobID As GridColumn
            Public Shared Property ProductID As GridColumn
            Public Shared Property PurchaseOrderID As GridColumn

            Public Shared Property StockAllocationID As GridColumn

            Public Shared Property JobNo As GridColumn
            Public Shared Property ProductTypeName As GridColumn
            Public Shared Property ProductName As GridColumn
            Public Shared Property ProductCode As GridColumn
            Public Shared Property ProductOptionName As GridColumn
            Public Shared Property DeliveryStatusName As GridColumn
            Public Shared Property ItemQty As GridColumn

        End Structure

        Partial Friend Structure PurchaseOrderLine_DeliveryGrid_Columns

            ''' <summary>
            ''' Only the three row state flags are declared for the delivery grid, with no error
            ''' columns.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn

        End Structure


#End Region


#End Region


    End Class

End Namespace
