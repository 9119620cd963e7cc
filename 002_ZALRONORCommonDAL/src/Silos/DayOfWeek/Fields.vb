' Public string fields holding column names, each spelling its own name.
Namespace Silos.DayOfWeek
Public Module Fields
   Public DAYOFWEEKID As String = "DAYOFWEEKID"
   Public DAYOFWEEKNAME As String = "DAYOFWEEKNAME"
   Public SORTORDER As String = "SORTORDER"
End Module
End Namespace
