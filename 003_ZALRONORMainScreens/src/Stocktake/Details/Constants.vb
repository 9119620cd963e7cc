' Holds string keys for filter data, four tabs, two grids and button keys whose values repeat
' their identifiers.
Namespace Stocktake.Details
Module Constants

    Public Const FILTER_DATA As String = "FILTER_DATA"

    Public Const TAB_MAIN As String = "Main"
    Public Const TAB_STOCKTAKEITEM_TOTALS As String = "StocktakeItem_Totals"
    Public Const TAB_ITEMREPORT As String = "ItemReport"
    Public Const TAB_TOTALSREPORT As String = "TotalsReport"

    ''' <summary>
    ''' STOCKTAKEITEMGRID matches no TAB_ value, while STOCKTAKEITEM_TOTALSGRID is the
    ''' TAB_STOCKTAKEITEM_TOTALS value plus "Grid".
    ''' </summary>
    Public Const STOCKTAKEITEMGRID As String = "StocktakeItemGrid"
    Public Const STOCKTAKEITEM_TOTALSGRID As String = "StocktakeItem_TotalsGrid"
    Public Const CONFIRMSTOCKTAKEBUTTON As String = "CONFIRMSTOCKTAKEBUTTON"
    Public Const DISCARDSTOCKTAKEBUTTON As String = "DISCARDSTOCKTAKEBUTTON"
    Public Const VIEWSTOCK_MOVEMENTBUTTON As String = "VIEWSTOCK_MOVEMENTBUTTON"

    ''' <summary>
    ''' The prefix is the upper-cased STOCKTAKEITEM_TOTALSGRID value.
    ''' </summary>
    Public Const STOCKTAKEITEM_TOTALSGRID_VIEWITEMSBUTTON As String = "STOCKTAKEITEM_TOTALSGRID_VIEWITEMSBUTTON"

End Module
End Namespace
