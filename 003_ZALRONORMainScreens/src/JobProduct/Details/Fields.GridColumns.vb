' Holds the column references for the job product grids as Shared GridColumn fields, grouped by
' grid so that other parts of Fields can look them up by name. Each structure here has only Shared
' members, so it works as a named container: one set of references exists for the whole
' application, and no instance carries any data. Every field starts as Nothing until something
' assigns it.
Namespace JobProduct.Details
Partial Public Class Fields
    Implements IFields

#Region "Tabs, Grids, Columns"


    ''' <summary>
    ''' Main grid columns. Because these are Shared, every Fields instance reads and writes the same
    ''' references, so assigning a column for one form replaces it for all of them.
    ''' </summary>
    Friend Structure Grid_Columns
        ''' <summary>
        ''' The six COLUMN_ fields track each row's validity, change, deletion and error state. The
        ''' same six names are declared again in JobProduct_TotalGrid_Columns.
        ''' </summary>
        Public Shared COLUMN_ISVALID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared COLUMN_HASCHANGED As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared COLUMN_ISDELETED As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared COLUMN_ERRORFLAG As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared COLUMN_ERRORBUTTON As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared COLUMN_ERRORTEXT As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared ClientID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared FilterProductTypeID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared HasProductOption As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared IsActive As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared IsNotConsumable As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared IsNotProductSelection As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared IsProductSelection As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared JobID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared JobProductID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared ProductID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared TrafficLightID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared ProductTypeName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared ProductName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared ProductCode As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared ProductOptionID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared ItemQty As RalnoRo.WinForms.Controls.Grids.GridColumn
        ''' <summary>
        ''' The two button columns sit beside the data columns in the same structure. Nothing in
        ''' their declared type tells them apart from data columns.
        ''' </summary>
        Public Shared DeleteButton As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared GridDropdownButton As RalnoRo.WinForms.Controls.Grids.GridColumn

        ''' <summary>
        ''' Columns for the item level under a job product, keyed by JobProductItemID as well as
        ''' JobID and JobProductID. Several names repeat the parent's, so a reference must be
        ''' qualified, for example Grid_Columns.Child.ItemQty versus Grid_Columns.ItemQty.
        ''' </summary>
        Public Structure Child
            Public Shared IsNotConsumable As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared JobID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared JobProductID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared JobProductItemID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared ProductTypeID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared ProductTypeName As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared ProductName As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared ProductCode As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared ProductOptionName As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared ItemQty As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared EditJobProductItemButton As RalnoRo.WinForms.Controls.Grids.GridColumn
        End Structure

    End Structure

    Partial Friend Structure JobProduct_TotalGrid_Columns
        ''' <summary>
        ''' These fields have their own Shared storage, separate from Grid_Columns, so assigning
        ''' Grid_Columns.ClientID leaves JobProduct_TotalGrid_Columns.ClientID as Nothing.
        ''' </summary>
        Public Shared COLUMN_ISVALID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared COLUMN_HASCHANGED As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared COLUMN_ISDELETED As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared COLUMN_ERRORFLAG As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared COLUMN_ERRORBUTTON As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared COLUMN_ERRORTEXT As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared ClientID As RalnoRo.WinForms.Controls.Grids.GridColumn
    End Structure

#End Region

End Class
End Namespace
