' Names the result-set columns that CacheItem reads from MasterData rows. ApplyLinq filters on
' HASUNALLOCATEDSTOCK, LOCATIONID, PRODUCTID and PRODUCTTYPEID.
Namespace Silos.Movement_CurrentTotalStock
Public Module Fields
	Public ALLOCATEDSTOCKQTY As String = "ALLOCATEDSTOCKQTY"
	Public HASUNALLOCATEDSTOCK As String = "HASUNALLOCATEDSTOCK"
	Public ISCONSUMABLE As String = "ISCONSUMABLE"
	Public ITEMCOSTPRICE As String = "ITEMCOSTPRICE"
	''' <summary>
	''' ApplyLinq reads this column and the two other ID columns as Integer?, so their cells may be
	''' null.
	''' </summary>
	Public LOCATIONID As String = "LOCATIONID"
	Public PRODUCTCODE As String = "PRODUCTCODE"
	Public PRODUCTID As String = "PRODUCTID"
	Public PRODUCTNAME As String = "PRODUCTNAME"
	Public PRODUCTOPTIONNAME As String = "PRODUCTOPTIONNAME"
	Public PRODUCTTYPEID As String = "PRODUCTTYPEID"
	Public PRODUCTTYPENAME As String = "PRODUCTTYPENAME"
	Public STOCKQTY As String = "STOCKQTY"
	Public TOTALSTOCKVALUE As String = "TOTALSTOCKVALUE"
	Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
	Public UNALLOCATEDSTOCKQTY As String = "UNALLOCATEDSTOCKQTY"
End Module
End Namespace
