Namespace PurchaseOrder.Details

    Partial Public Class Fields
        Implements IFields

        Friend Partial Structure PurchaseOrderLine_DeliveryGrid_Columns

            ''' <summary>
            ''' Shared, so each column reference exists once per process rather than per Fields
            ''' instance. Assigning it from a second open screen replaces the first screen's
            ''' reference.
            ''' </summary>
            Public Shared Property COLUMN_ERRORFLAG As RalnoRo.WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' The partial declaration of this structure in the line and allocation columns file
            ''' adds COLUMN_ISVALID, COLUMN_HASCHANGED and COLUMN_ISDELETED, and Visual Basic merges
            ''' both declarations into one type. These error columns are separate Shared properties
            ''' from the same-named ones in the credit, line and allocation grid structures, so
            ''' assigning one grid's columns leaves the others unchanged.
            ''' </summary>
            Public Shared Property COLUMN_ERRORBUTTON As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORTEXT As RalnoRo.WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' These are auto-implemented Shared properties, so each one holds Nothing until it is
            ''' assigned, and code that reads a column before then gets Nothing rather than a
            ''' GridColumn.
            ''' </summary>
            Public Shared Property DeliveryStatusID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property PurchaseOrderID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property PurchaseOrderLineID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property TrafficLightID As RalnoRo.WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' This is the line number as text. The numeric PurchaseOrderLineID above is a separate
            ''' column, so code needing the key should read that one, not parse this text.
            ''' </summary>
            Public Shared Property PurchaseOrderLineNoText As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property ProductTypeName As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property ProductName As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property ProductOptionName As RalnoRo.WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' The seven quantity columns from here down are independent references, and nothing in
            ''' this structure ties their values to one another.
            ''' </summary>
            Public Shared Property ItemQty As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property DeliveryQty As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property FaultyQty As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property RejectQty As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property NonDeliveryQty As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property ReturnQty As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property OutstandingQty As RalnoRo.WinForms.Controls.Grids.GridColumn

        End Structure

        ''' <summary>
        ''' Unlike the delivery grid structure, this one carries COLUMN_ISVALID, COLUMN_HASCHANGED
        ''' and COLUMN_ISDELETED alongside the error columns.
        ''' </summary>
        Friend Structure PurchaseOrderCreditLineGrid_Columns

            ''' <summary>
            ''' All members are Shared, so every instance of this structure sees the same column
            ''' objects.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As RalnoRo.WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' These three row-state columns, followed by the three error columns, form the same
            ''' six-member opening that the line and allocation grid structures declare under the
            ''' same names.
            ''' </summary>
            Public Shared Property COLUMN_HASCHANGED As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ISDELETED As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORFLAG As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORTEXT As RalnoRo.WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' This grid keeps the credit line and order keys but has no PurchaseOrderLineID
            ''' column, so its link to an order line is shown only through the line number text and
            ''' summary columns.
            ''' </summary>
            Public Shared Property PurchaseOrderCreditLineID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property PurchaseOrderID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property CreditTypeName As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property PurchaseOrderLineNoText As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property OrderLineSummary As RalnoRo.WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' Quantity, item price and line price are three separate columns, and no member here
            ''' derives the line price from the other two.
            ''' </summary>
            Public Shared Property CreditItemQty As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property CreditItemPrice As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property CreditLinePrice As RalnoRo.WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' ShortNotes follows the same Shared rule as every other member here, so a later
            ''' assignment replaces the earlier column reference for the whole process.
            ''' </summary>
            Public Shared Property ShortNotes As RalnoRo.WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' Holds the grid column for the edit button, not a button control itself.
            ''' </summary>
            Public Shared Property EditPurchaseOrderCreditLineButton As RalnoRo.WinForms.Controls.Grids.GridColumn

        End Structure

    End Class

End Namespace
