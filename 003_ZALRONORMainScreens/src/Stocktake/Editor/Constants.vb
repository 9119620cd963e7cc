Namespace Stocktake.Editor
''' <summary>
''' ADDSTOCKTAKEBUTTON and GRID_EDITSTOCKTAKEBUTTON on Stocktake.List embed this screen's name.
''' </summary>
Module Constants

    Public Const TAB_MAIN As String = "Main"

    ''' <summary>
    ''' The error type this dialog reports an unexpected failure with: the data layer's screen
    ''' unhandled error (19).
    ''' </summary>
    Public Enum ErrorTypeID
        General = 19
    End Enum

End Module
End Namespace
