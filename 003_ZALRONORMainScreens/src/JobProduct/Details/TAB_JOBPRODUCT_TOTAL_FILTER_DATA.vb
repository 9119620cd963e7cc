' Filter data check for the job product total tab. It always reports valid and ignores fields.
Namespace JobProduct.Details
Friend Module TAB_JOBPRODUCT_TOTAL_FILTER_DATA

    Public Function IsValid(ByVal fields As Fields) As Boolean
        Return True
    End Function

End Module
End Namespace
