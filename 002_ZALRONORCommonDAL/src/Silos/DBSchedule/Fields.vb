' Column names in the DBSchedule result set. ApplyLinq reads the two ID columns by these names.
Namespace Silos.DBSchedule

Public Module Fields
    Public ISCANCELONERROR As String = "ISCANCELONERROR"
    Public MASTERSCHEDULEID As String = "MASTERSCHEDULEID"
    Public SCHEDULEID As String = "SCHEDULEID"
    Public SCHEDULENAME As String = "SCHEDULENAME"
    Public SCHEDULERID As String = "SCHEDULERID"
End Module
End Namespace
