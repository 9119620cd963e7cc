' Column names of the product list rows, kept as module-level strings. ISACTIVE, ISCONSUMABLE,
' ISNOTPRODUCTSELECTION, ISPRODUCTSELECTION, PRODUCTTYPEID and SUPPLIERID are read by
' CacheItem.ApplyLinq, so each must name a column of the loaded table.
Imports ZALRONOR.Common.DAL.Framework

Namespace Silos.Product_List

	Public Module Fields
		Public DEFAULTSTOCKLOCATIONNAME As String = "DEFAULTSTOCKLOCATIONNAME"
		Public ISACTIVE As String = "ISACTIVE"
		Public ISCONSUMABLE As String = "ISCONSUMABLE"
		Public ISNOTPRODUCTSELECTION As String = "ISNOTPRODUCTSELECTION"
		Public ISPRODUCTSELECTION As String = "ISPRODUCTSELECTION"
		Public NOTES As String = "NOTES"
		Public PRODUCTCODE As String = "PRODUCTCODE"
		Public PRODUCTID As String = "PRODUCTID"
		Public PRODUCTNAME As String = "PRODUCTNAME"
		Public PRODUCTNO As String = "PRODUCTNO"
		Public PRODUCTTYPEID As String = "PRODUCTTYPEID"
		Public PRODUCTTYPENAME As String = "PRODUCTTYPENAME"
		Public SHORTNOTES As String = "SHORTNOTES"
		Public SUPPLIERID As String = "SUPPLIERID"
		Public TARGETQTY As String = "TARGETQTY"
	End Module

End Namespace
