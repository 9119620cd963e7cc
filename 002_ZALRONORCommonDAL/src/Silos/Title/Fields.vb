' Column names used to read fields from Title data rows.
Namespace Silos.Title
Public Module Fields
  Public ISACTIVE As String = "ISACTIVE"
  Public TITLEID As String = "TITLEID"
  Public TITLENAME As String = "TITLENAME"
End Module
End Namespace
