Namespace Silos.Movement_CurrentStockReq
''' <summary>
''' Column names of the procedure's result set. ApplyLinq reads PRODUCTID, PRODUCTTYPEID and
''' SUPPLIERID as nullable integers, so those columns must exist and hold integers or nulls.
''' </summary>
Public Module Fields

   ''' <summary>
   ''' Each field holds a string equal to its own name, and the fields are kept in alphabetical
   ''' order. A new result-set column needs a field named and valued exactly as the column.
   ''' </summary>
   Public BATCHPRICE As String = "BATCHPRICE"
   Public BATCHSIZE As String = "BATCHSIZE"
   Public BOMQTY As String = "BOMQTY"
   Public CLIENTID As String = "CLIENTID"
   Public ISCONSUMABLE As String = "ISCONSUMABLE"
   Public ISPURCHASEREQ As String = "ISPURCHASEREQ"
   Public JOBID As String = "JOBID"
   Public LINEPRICE As String = "LINEPRICE"
   Public PENDINGQTY As String = "PENDINGQTY"
   Public PRODUCTCODE As String = "PRODUCTCODE"
   ''' <summary>
   ''' Of the fields, only PRODUCTID, PRODUCTTYPEID and SUPPLIERID have a stated reader. The others
   ''' only name columns for code outside this module.
   ''' </summary>
   Public PRODUCTID As String = "PRODUCTID"
   Public PRODUCTNAME As String = "PRODUCTNAME"
   Public PRODUCTOPTIONNAME As String = "PRODUCTOPTIONNAME"
   Public PRODUCTTYPEID As String = "PRODUCTTYPEID"
   Public PRODUCTTYPENAME As String = "PRODUCTTYPENAME"
   Public PROJECTEDSTOCKQTY As String = "PROJECTEDSTOCKQTY"
   Public PURCHASEQTY As String = "PURCHASEQTY"
   Public REQBATCHQTY As String = "REQBATCHQTY"
   Public REQITEMQTY As String = "REQITEMQTY"
   Public ROWNO As String = "ROWNO"
   Public STOCKQTY As String = "STOCKQTY"
   Public SUPPLIERID As String = "SUPPLIERID"
   Public SUPPLIERNAME As String = "SUPPLIERNAME"
   Public TARGETQTY As String = "TARGETQTY"
   Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
   Public UNALLOCATEDAVAILABLEQTY As String = "UNALLOCATEDAVAILABLEQTY"
   ''' <summary>
   ''' These are module-level variables rather than Const values. A value assigned to any of them at
   ''' run time changes the column name that every caller of this module then reads.
   ''' </summary>
   Public USEDQTY As String = "USEDQTY"

End Module
End Namespace
