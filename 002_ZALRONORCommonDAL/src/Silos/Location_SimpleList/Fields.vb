' Column names of the Location_SimpleList result. ISACTIVE is read by ApplyLinq.
Namespace Silos.Location_SimpleList
  Public Module Fields
    Public ISACTIVE As String = "ISACTIVE"
    Public LOCATIONID As String = "LOCATIONID"
    Public LOCATIONNAME As String = "LOCATIONNAME"
  End Module
End Namespace
