' Holds the column names of the job product item result set as public string fields, so rows are
' read by name; ApplyLinq uses four of them for filtering.
Namespace Silos.JobProductItem

    Public Module Fields

        Public HASOPENPRODUCTIONLIST As String = "HASOPENPRODUCTIONLIST"
        ''' <summary>
        ''' Read as a nullable Boolean when filtering, so NULL counts as False.
        ''' </summary>
        Public ISNOTCONSUMABLE As String = "ISNOTCONSUMABLE"
        Public ISNOTCURRENT As String = "ISNOTCURRENT"
        Public ITEMQTY As String = "ITEMQTY"
        Public JOBID As String = "JOBID"
        Public JOBPRODUCTID As String = "JOBPRODUCTID"
        Public JOBPRODUCTITEMID As String = "JOBPRODUCTITEMID"
        Public PRODUCTCODE As String = "PRODUCTCODE"
        Public PRODUCTFULLNAME As String = "PRODUCTFULLNAME"
        Public PRODUCTID As String = "PRODUCTID"
        Public PRODUCTNAME As String = "PRODUCTNAME"
        Public PRODUCTOPTIONID As String = "PRODUCTOPTIONID"
        Public PRODUCTOPTIONNAME As String = "PRODUCTOPTIONNAME"
        Public PRODUCTTYPEID As String = "PRODUCTTYPEID"
        Public PRODUCTTYPENAME As String = "PRODUCTTYPENAME"

    End Module

End Namespace
