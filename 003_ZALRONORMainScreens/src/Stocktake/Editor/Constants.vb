Namespace Stocktake.Editor
''' <summary>
''' ADDSTOCKTAKEBUTTON and GRID_EDITSTOCKTAKEBUTTON on Stocktake.List embed this screen's name.
''' </summary>
Module Constants

    Public Const TAB_MAIN As String = "Main"

End Module
End Namespace
