' Checks the main tab's filter fields; every input, Nothing included, passes.
Option Strict On
Option Explicit On
Option Infer On
Imports ZALRONOR.Common.DAL
Imports ZALRONOR.Common.Helpers

Namespace PurchaseOrderLine
Namespace Selector
Friend Module TAB_MAIN_FILTER_DATA
    Public Function IsValid(ByVal fields As Fields) As Boolean
        Return True
    End Function

End Module
End Namespace
End Namespace
