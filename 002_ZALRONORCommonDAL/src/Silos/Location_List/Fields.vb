' Column names of the Location_List result set, used as DataRow keys. ISACTIVE drives the
' ApplyLinq filter.
Namespace Silos.Location_List
  Public Module Fields
    Public DEFAULTSTOCKLOCATIONNAME As String = "DEFAULTSTOCKLOCATIONNAME"
    Public ISACTIVE As String = "ISACTIVE"
    Public LOCATIONID As String = "LOCATIONID"
    Public LOCATIONNAME As String = "LOCATIONNAME"
    Public PHONENO As String = "PHONENO"
    Public SHORTADDRESS As String = "SHORTADDRESS"
  End Module
End Namespace
