' Column names of the simple product list rows; ApplyLinq filters on ISACTIVE and PRODUCTTYPEID.
Imports ZALRONOR.Common.DAL.Framework

Namespace Silos.Product_SimpleList

	Public Module Fields
		Public HASPRODUCTOPTION As String = "HASPRODUCTOPTION"
		Public ISACTIVE As String = "ISACTIVE"
		Public PRODUCTID As String = "PRODUCTID"
		Public PRODUCTNAME As String = "PRODUCTNAME"
		Public PRODUCTNAMEANDCODE As String = "PRODUCTNAMEANDCODE"
		Public PRODUCTTYPEID As String = "PRODUCTTYPEID"
	End Module

End Namespace
