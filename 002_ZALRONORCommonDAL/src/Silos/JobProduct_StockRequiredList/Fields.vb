' Names the columns of the stored procedure's result table for use with DataRow.Field when cached
' rows are filtered.
Imports Microsoft.VisualBasic.CompilerServices

Namespace Silos.JobProduct_StockRequiredList
Public Module Fields
	Public AVAILABLEQTY As String = "AVAILABLEQTY"
	Public BOMQTY As String = "BOMQTY"
	''' <summary>
	''' Of these names, ApplyLinq reads only the six filter columns: CLIENTID, ISCONSUMABLE, JOBID,
	''' PRODUCTID, PRODUCTTYPEID and SUPPLIERID.
	''' </summary>
	Public CLIENTID As String = "CLIENTID"
	Public CLIENTNAME As String = "CLIENTNAME"
	Public ISCONSUMABLE As String = "ISCONSUMABLE"
	Public JOBID As String = "JOBID"
	Public JOBNO As String = "JOBNO"
	Public PENDINGQTY As String = "PENDINGQTY"
	Public PRODUCTID As String = "PRODUCTID"
	Public PRODUCTTYPEID As String = "PRODUCTTYPEID"
	Public PURCHASEQTY As String = "PURCHASEQTY"
	Public REQUIREDQTY As String = "REQUIREDQTY"
	Public ROWNO As String = "ROWNO"
	Public STARTDATE As String = "STARTDATE"
	Public SUPPLIERID As String = "SUPPLIERID"
	Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
	Public USEDQTY As String = "USEDQTY"
End Module
End Namespace
