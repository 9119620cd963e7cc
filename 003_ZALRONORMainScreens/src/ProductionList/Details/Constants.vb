' Holds string keys for filter data, two tabs, a grid and button keys, with each button key's
' value being its own name in capitals.
Namespace ProductionList.Details
Module Constants

    Public Const FILTER_DATA As String = "FILTER_DATA"

    Public Const TAB_MAIN As String = "Main"
    Public Const TAB_REPORT As String = "Report"

    Public Const PRODUCTIONLISTITEMGRID As String = "ProductionListItemGrid"
    Public Const CONFIRMPRODUCTIONLISTBUTTON As String = "CONFIRMPRODUCTIONLISTBUTTON"
    Public Const DISCARDPRODUCTIONLISTBUTTON As String = "DISCARDPRODUCTIONLISTBUTTON"
    Public Const VIEWSTOCK_MOVEMENTBUTTON As String = "VIEWSTOCK_MOVEMENTBUTTON"
    Public Const VIEWJOBPRODUCTBUTTON As String = "VIEWJOBPRODUCTBUTTON"

    ''' <summary>
    ''' The prefix is the upper-cased form of the PRODUCTIONLISTITEMGRID value,
    ''' "ProductionListItemGrid".
    ''' </summary>
    Public Const PRODUCTIONLISTITEMGRID_DELETEBUTTON As String = "PRODUCTIONLISTITEMGRID_DELETEBUTTON"

End Module
End Namespace
