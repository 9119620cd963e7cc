' IsValid accepts every Fields argument, returning True without inspecting it.
Namespace Stocktake.List
Friend Module FILTER_PANEL_DATA
    Public Function IsValid(fields As Fields) As Boolean
        Return True
    End Function
End Module
End Namespace
