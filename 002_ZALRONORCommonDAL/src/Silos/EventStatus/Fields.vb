' Column names of the event-status result set; ApplyLinq reads EVENTSTATUSID and ISNOTALLPENDING
' when it filters cached rows.
Namespace Silos.EventStatus
  Public Module Fields
    Public ADMINNAME As String = "ADMINNAME"
    Public EVENTSTATUSID As String = "EVENTSTATUSID"
    Public EVENTSTATUSNAME As String = "EVENTSTATUSNAME"
    Public ISNOTCOMPOSITE As String = "ISNOTCOMPOSITE"
    Public SORTORDER As String = "SORTORDER"
    Public ISALLNOTCOMPLETED As String = "ISALLNOTCOMPLETED"
    Public ISALLPENDING As String = "ISALLPENDING"
    Public ISNOTALLPENDING As String = "ISNOTALLPENDING"
  End Module
End Namespace
