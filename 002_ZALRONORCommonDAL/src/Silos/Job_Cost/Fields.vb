' Column names of the Job_Cost result table. ApplyLinq reads COSTTYPEID by this name when it
' filters rows by cost type. These are public fields rather than constants, so any reassignment
' changes every lookup.
Namespace Silos.Job_Cost

  Public Module Fields


    Public CLIENTID As String = "CLIENTID"
    Public COSTTYPEID As String = "COSTTYPEID"
    Public COSTTYPENAME As String = "COSTTYPENAME"
    Public ITEMQTY As String = "ITEMQTY"
    Public JOBID As String = "JOBID"
    Public PRODUCTNAME As String = "PRODUCTNAME"
    Public PRODUCTOPTIONNAME As String = "PRODUCTOPTIONNAME"
    Public PRODUCTTYPENAME As String = "PRODUCTTYPENAME"
    Public TEAMROLENAME As String = "TEAMROLENAME"
    Public TIMESHEETHOURS As String = "TIMESHEETHOURS"
    Public TOTALCOST As String = "TOTALCOST"

  End Module

End Namespace
