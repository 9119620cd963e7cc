' Column names of the result table, used as keys when reading rows, as ApplyLinq does with
' PRODUCTTYPEID.
Namespace Silos.ProductSelectionItem
Public Module Fields

	Public ISCONSUMABLE As String = "ISCONSUMABLE"
	Public ITEMQTY As String = "ITEMQTY"
	Public LASTUPDATEDTEXT As String = "LASTUPDATEDTEXT"
	Public PARENTPRODUCTID As String = "PARENTPRODUCTID"
	Public PRODUCTID As String = "PRODUCTID"
	Public PRODUCTOPTIONID As String = "PRODUCTOPTIONID"
	Public PRODUCTSELECTIONITEMID As String = "PRODUCTSELECTIONITEMID"
	Public PRODUCTTYPEID As String = "PRODUCTTYPEID"

End Module


End Namespace
