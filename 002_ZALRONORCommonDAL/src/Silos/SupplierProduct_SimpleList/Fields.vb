' These are the column names of the simple list result set; ApplyLinq reads ISACTIVE as a Boolean.
Namespace Silos.SupplierProduct_SimpleList
Public Module Fields
  Public HASPRODUCTOPTION As String = "HASPRODUCTOPTION"
  Public ISACTIVE As String = "ISACTIVE"
  Public PRODUCTTYPEID As String = "PRODUCTTYPEID"
  Public SUPPLIERID As String = "SUPPLIERID"
  Public SUPPLIERPRODUCTID As String = "SUPPLIERPRODUCTID"
  Public SUPPLIERPRODUCTNAME As String = "SUPPLIERPRODUCTNAME"
End Module
End Namespace
