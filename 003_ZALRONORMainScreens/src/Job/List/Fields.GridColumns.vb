Namespace Job.List

'''-------------------------------------------------------------------------------------------------
''' <summary>
'''   Fields Class.
''' </summary>
'''
'''===================================================================================================

Partial Public Class Fields
#Region "Grid"

    ''' <summary>
    ''' Each member here is a Shared auto-implemented property, so a Grid_Columns value carries no
    ''' data of its own. Every assignment is seen by all code in the assembly that reads the
    ''' property. Because the structure is Friend, these public setters can only be reached from
    ''' inside this assembly.
    ''' </summary>
    Friend Structure Grid_Columns
        ''' <summary>
        ''' Until something assigns it, each property holds Nothing, so any member access on an
        ''' unassigned column throws a NullReferenceException. The six upper-case COLUMN_ slots have
        ''' the same type as the data columns below, so nothing in this declaration sets them apart.
        ''' Any different handling comes only from the code that assigns and reads them.
        ''' </summary>
        Public Shared Property COLUMN_ISVALID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_HASCHANGED As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ISDELETED As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORFLAG As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORTEXT As RalnoRo.WinForms.Controls.Grids.GridColumn

        ''' <summary>
        ''' Each property below is an independent GridColumn slot. Assigning one replaces only that
        ''' reference and leaves the others untouched. Two properties can also end up holding the
        ''' same GridColumn if the same object is assigned to both.
        ''' </summary>
        Public Shared Property BuildTypeID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property CabTypeID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property ClientContactID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property ClientID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property EndClientID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsActive As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property JobByUID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property JobID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property JobStatusID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property ProductionYear As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property QuoteID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property QuoteNo As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property TrafficLightID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property ManufacturerName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property VehicleModelName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property JobNo As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property ClientName As RalnoRo.WinForms.Controls.Grids.GridColumn
        ''' <summary>
        ''' The number in this name is part of the identifier, so any code that refers to this
        ''' column must spell it exactly.
        ''' </summary>
        Public Shared Property PostSeparator23571 As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property EndClientName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsVehicleOnSite As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property ChassisNo As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property AddedDateTime As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property StartDate As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property QuoteNoText As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property QuotePrice As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property JobPrice As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property PORef As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property HasAvailableStock As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property HasPurchaseStock As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property HasOpenProductionList As RalnoRo.WinForms.Controls.Grids.GridColumn
        ''' <summary>
        ''' The type is the same as its neighbours, so this column is stored and replaced like any
        ''' other slot.
        ''' </summary>
        Public Shared Property PreSeparator23580 As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property JobStatusName As RalnoRo.WinForms.Controls.Grids.GridColumn
        ''' <summary>
        ''' These last two slots are typed like every other column. Anything button-like about them
        ''' has to be set on the GridColumn objects assigned to them.
        ''' </summary>
        Public Shared Property ViewJobProductButton As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property EditJobButton As RalnoRo.WinForms.Controls.Grids.GridColumn
    End Structure

#End Region
End Class

End Namespace
