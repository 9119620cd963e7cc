' Column names of the Job_CostSummary result table. ApplyLinq looks up CLIENTID by this name to
' filter rows by client. The values are public fields, not constants, so reassigning one changes
' which column every reader uses.
Namespace Silos.Job_CostSummary

  Public Module Fields


    Public CLIENTID As String = "CLIENTID"
    Public CLIENTNAME As String = "CLIENTNAME"
    Public COMPLETIONDATE As String = "COMPLETIONDATE"
    Public DELIVERYCOST As String = "DELIVERYCOST"
    Public JOBID As String = "JOBID"
    Public JOBNO As String = "JOBNO"
    Public JOBSTATUSID As String = "JOBSTATUSID"
    Public JOBSTATUSNAME As String = "JOBSTATUSNAME"
    Public LABOURCOST As String = "LABOURCOST"
    Public PRODUCTCOST As String = "PRODUCTCOST"
    Public STARTDATE As String = "STARTDATE"
    Public TOTALCOST As String = "TOTALCOST"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"

  End Module

End Namespace
