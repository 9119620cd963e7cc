Namespace Silos.EventLog_List

''' <summary>
''' Column names of the procedure's result rows. ApplyLinq reads ISSCHEDULED, JOBID, SCHEDULEID and
''' SCHEDULERID by these names, so they must match the columns usp_System_GetEventLog_List returns.
''' </summary>
Public Module Fields

    ''' <summary>
    ''' Gives each result column of the event log list a named String field whose value is the
    ''' column's own name, so callers look columns up through these fields instead of repeating
    ''' literals.
    ''' </summary>
    Public EVENTDATE As String = "EVENTDATE"
    Public EVENTLOGID As String = "EVENTLOGID"
    Public EVENTSECONDS As String = "EVENTSECONDS"
    Public EVENTSTATUSID As String = "EVENTSTATUSID"
    Public FILTEREVENTSTATUSID As String = "FILTEREVENTSTATUSID"
    Public ISCRITICALERROR As String = "ISCRITICALERROR"
    Public ISNOTQUEUED As String = "ISNOTQUEUED"
    Public ISQUEUED As String = "ISQUEUED"
    Public ISSCHEDULED As String = "ISSCHEDULED"
    Public JOBDISPLAYNAME As String = "JOBDISPLAYNAME"
    Public JOBID As String = "JOBID"
    Public SCHEDULEDATETIME As String = "SCHEDULEDATETIME"
    Public SCHEDULEID As String = "SCHEDULEID"
    Public SCHEDULENAME As String = "SCHEDULENAME"
    Public SCHEDULERID As String = "SCHEDULERID"
    Public SCHEDULERSERVERNAME As String = "SCHEDULERSERVERNAME"
    Public SORTORDER As String = "SORTORDER"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
    Public USERNAME As String = "USERNAME"
    ''' <summary>
    ''' The entries from here on break the alphabetical order above. Order does not matter, because
    ''' each column is read by name and not by position.
    ''' </summary>
    Public ISALLNOTCOMPLETED As String = "ISALLNOTCOMPLETED"
    Public ISALLPENDING As String = "ISALLPENDING"
    Public ENDLOCALDATETIME As String = "ENDLOCALDATETIME"
    Public STARTLOCALDATETIME As String = "STARTLOCALDATETIME"
    ''' <summary>
    ''' Every entry is a module variable rather than a Const, so its value can be reassigned at run
    ''' time, and every lookup through the field follows that change.
    ''' </summary>
    Public COMPOSITEEVENTSTATUSNAME As String = "COMPOSITEEVENTSTATUSNAME"

End Module

End Namespace
