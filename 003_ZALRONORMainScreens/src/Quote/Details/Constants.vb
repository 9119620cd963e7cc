' Keeps this screen's string keys as constants: four tab values, two grid values, screen-level
' button keys, MAIN_-prefixed keys and grid-prefixed delete keys. The button values always repeat
' their identifiers, while the tab and grid values are mixed case.
Namespace Quote.Details
Module Constants

    Public Const TAB_MAIN As String = "Main"
    Public Const TAB_QUOTEITEM As String = "QuoteItem"
    Public Const TAB_QUOTEOPTION As String = "QuoteOption"
    Public Const TAB_QUOTATION As String = "Quotation"

    ''' <summary>
    ''' Each grid value is a tab value plus "Grid", here taken from TAB_QUOTEITEM and
    ''' TAB_QUOTEOPTION.
    ''' </summary>
    Public Const QUOTEITEMGRID As String = "QuoteItemGrid"
    Public Const QUOTEOPTIONGRID As String = "QuoteOptionGrid"
    Public Const EDITQUOTEVERSIONBUTTON As String = "EDITQUOTEVERSIONBUTTON"
    Public Const EDITQUOTECOPYBUTTON As String = "EDITQUOTECOPYBUTTON"
    Public Const EMAILQUOTEBUTTON As String = "EMAILQUOTEBUTTON"
    Public Const EDITQUOTETOJOBBUTTON As String = "EDITQUOTETOJOBBUTTON"
    Public Const MARKASREJECTEDBUTTON As String = "MARKASREJECTEDBUTTON"
    Public Const CANCELQUOTEBUTTON As String = "CANCELQUOTEBUTTON"
    Public Const DELETEBUTTON As String = "DELETEBUTTON"

    ''' <summary>
    ''' The MAIN_ prefix is the upper-cased TAB_MAIN value, "Main".
    ''' </summary>
    Public Const MAIN_VIEWJOBBUTTON As String = "MAIN_VIEWJOBBUTTON"
    Public Const MAIN_FILELOCATIONSELECTORBUTTON As String = "MAIN_FILELOCATIONSELECTORBUTTON"
    Public Const MAIN_EXTVIEWFILEFOLDERBUTTON As String = "MAIN_EXTVIEWFILEFOLDERBUTTON"
    Public Const MAIN_EDITCLIENTBUTTON As String = "MAIN_EDITCLIENTBUTTON"

    ''' <summary>
    ''' These keys are prefixed by the upper-cased grid values "QuoteItemGrid" and
    ''' "QuoteOptionGrid".
    ''' </summary>
    Public Const QUOTEITEMGRID_DELETEBUTTON As String = "QUOTEITEMGRID_DELETEBUTTON"
    Public Const QUOTEOPTIONGRID_DELETEBUTTON As String = "QUOTEOPTIONGRID_DELETEBUTTON"

End Module
End Namespace
