' Field-name strings for by-job purchase order results, each equal to its identifier.
Namespace Silos.PurchaseOrder_ByJob

    Public Module Fields
        Public JOBID As String = "JOBID"
        Public PURCHASEORDERID As String = "PURCHASEORDERID"
        Public PURCHASEORDERNO As String = "PURCHASEORDERNO"
    End Module

End Namespace
