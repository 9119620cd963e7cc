' Holds string keys for filter data, two tabs, a grid and button keys whose values repeat their
' identifiers.
Namespace ReturnToStockList.Details
Module Constants

    Public Const FILTER_DATA As String = "FILTER_DATA"

    Public Const TAB_MAIN As String = "Main"
    Public Const TAB_REPORT As String = "Report"

    ''' <summary>
    ''' This grid value matches no TAB_ value in this module; the delete key below is its
    ''' upper-cased form followed by _DELETEBUTTON.
    ''' </summary>
    Public Const PRODUCTIONLISTITEM_RETURNTOSTOCKGRID As String = "ProductionListItem_ReturnToStockGrid"
    Public Const CONFIRMSTOCKRETURNBUTTON As String = "CONFIRMSTOCKRETURNBUTTON"
    Public Const DISCARDSTOCKRETURNBUTTON As String = "DISCARDSTOCKRETURNBUTTON"
    Public Const VIEWSTOCK_MOVEMENTBUTTON As String = "VIEWSTOCK_MOVEMENTBUTTON"
    Public Const VIEWJOBPRODUCTBUTTON As String = "VIEWJOBPRODUCTBUTTON"

    Public Const PRODUCTIONLISTITEM_RETURNTOSTOCKGRID_DELETEBUTTON As String = "PRODUCTIONLISTITEM_RETURNTOSTOCKGRID_DELETEBUTTON"

End Module
End Namespace
