' Names the columns of the JobProduct result set as module-level strings, each equal to its own
' name, so that row lookups such as those in CacheItem.ApplyLinq use one spelling. They are fields
' rather than constants, so assigning to one changes the column that every later lookup reads.
Option Explicit On
Option Strict On

Namespace Silos.JobProduct

    Public Module Fields
        Public CLIENTID As String = "CLIENTID"
        Public FILTERPRODUCTTYPEID As String = "FILTERPRODUCTTYPEID"
        Public HASPRODUCTOPTION As String = "HASPRODUCTOPTION"
        Public ISACTIVE As String = "ISACTIVE"
        Public ISNOTCONSUMABLE As String = "ISNOTCONSUMABLE"
        Public ISNOTPRODUCTSELECTION As String = "ISNOTPRODUCTSELECTION"
        Public ISPRODUCTSELECTION As String = "ISPRODUCTSELECTION"
        Public ITEMQTY As String = "ITEMQTY"
        Public JOBID As String = "JOBID"
        Public JOBPRODUCTID As String = "JOBPRODUCTID"
        Public PRODUCTCODE As String = "PRODUCTCODE"
        Public PRODUCTID As String = "PRODUCTID"
        Public PRODUCTNAME As String = "PRODUCTNAME"
        Public PRODUCTOPTIONID As String = "PRODUCTOPTIONID"
        Public PRODUCTTYPEID As String = "PRODUCTTYPEID"
        Public PRODUCTTYPENAME As String = "PRODUCTTYPENAME"
        Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
    End Module

End Namespace
