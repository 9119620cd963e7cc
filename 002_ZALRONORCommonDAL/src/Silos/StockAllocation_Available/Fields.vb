' Column names of the StockAllocation_Available result set, held as public string fields so
' callers can read row values without typing the names inline.
Namespace Silos.StockAllocation_Available
Public Module Fields

	Public ITEMQTY As String = "ITEMQTY"
	Public JOBFULLNAME As String = "JOBFULLNAME"
	Public JOBID As String = "JOBID"
	Public PRODUCTID As String = "PRODUCTID"
	Public PRODUCTOPTIONFULLNAME As String = "PRODUCTOPTIONFULLNAME"
	Public PRODUCTOPTIONID As String = "PRODUCTOPTIONID"
	Public PURCHASEORDERLINEID As String = "PURCHASEORDERLINEID"
	Public PURCHASEORDERLINENOTEXT As String = "PURCHASEORDERLINENOTEXT"
	Public ROWID As String = "ROWID"
	Public TOJOBID As String = "TOJOBID"

End Module
End Namespace
