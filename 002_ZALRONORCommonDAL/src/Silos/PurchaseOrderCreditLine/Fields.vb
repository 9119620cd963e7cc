' Holds the column names of the PurchaseOrderCreditLine result set as strings; ApplyLinq in
' CacheItem reads PURCHASEORDERCREDITLINEID and PURCHASEORDERID from here to pick row fields.
Namespace Silos.PurchaseOrderCreditLine
	Public Module Fields
		Public CREDITITEMPRICE As String = "CREDITITEMPRICE"
		Public CREDITITEMQTY As String = "CREDITITEMQTY"
		Public CREDITITEMSUMMARYTEXT As String = "CREDITITEMSUMMARYTEXT"
		Public CREDITLINEPRICE As String = "CREDITLINEPRICE"
		Public CREDITTYPEID As String = "CREDITTYPEID"
		Public CREDITTYPENAME As String = "CREDITTYPENAME"
		Public ISCANCELLED As String = "ISCANCELLED"
		Public ISPENDING As String = "ISPENDING"
		Public NOTES As String = "NOTES"
		Public ORDERDATETIME As String = "ORDERDATETIME"
		Public ORDERLINESUMMARY As String = "ORDERLINESUMMARY"
		Public PRODUCTID As String = "PRODUCTID"
		Public PRODUCTOPTIONID As String = "PRODUCTOPTIONID"
		''' <summary>
		''' These are writable module fields rather than constants, so assigning one anywhere
		''' changes the column name that every later row lookup uses.
		''' </summary>
		Public PURCHASEORDERCREDITLINEID As String = "PURCHASEORDERCREDITLINEID"
		Public PURCHASEORDERID As String = "PURCHASEORDERID"
		Public PURCHASEORDERLINEID As String = "PURCHASEORDERLINEID"
		Public PURCHASEORDERLINENOTEXT As String = "PURCHASEORDERLINENOTEXT"
		Public SHORTNOTES As String = "SHORTNOTES"
		Public SUBTITLETEXT As String = "SUBTITLETEXT"
		Public SUPPLIERID As String = "SUPPLIERID"
		Public SUPPLIERNAME As String = "SUPPLIERNAME"
	End Module
End Namespace
