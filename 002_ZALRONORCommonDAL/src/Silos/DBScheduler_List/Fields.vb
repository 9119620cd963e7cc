' Column names in the scheduler list result set returned by usp_System_GetDBScheduler_List.
Namespace Silos.DBScheduler_List

Public Module Fields
    Public DATABASEID As String = "DATABASEID"
    Public DATABASENAME As String = "DATABASENAME"
    Public DATABASESERVERNAME As String = "DATABASESERVERNAME"
    Public SCHEDULERID As String = "SCHEDULERID"
    Public SCHEDULERSERVERNAME As String = "SCHEDULERSERVERNAME"
End Module
End Namespace
