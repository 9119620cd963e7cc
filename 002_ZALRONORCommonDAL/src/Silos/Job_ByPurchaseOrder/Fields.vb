' Column names for Job_ByPurchaseOrder results; each value equals its own name.
Namespace Silos.Job_ByPurchaseOrder
  
  Public Module Fields

    Public JOBFULLNAME As String = "JOBFULLNAME"

    Public JOBID As String = "JOBID"

    Public PURCHASEORDERID As String = "PURCHASEORDERID"

  End Module
End Namespace
