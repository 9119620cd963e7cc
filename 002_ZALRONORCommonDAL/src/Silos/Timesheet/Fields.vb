Namespace Silos.Timesheet
''' <summary>
''' Column names of the usp_GetTimesheet result; ApplyLinq filters on CLIENTID, ITEMTYPEID, JOBID and TEAMMEMBERUID.
''' </summary>
Public Module Fields
    ''' <summary>
    ''' ApplyLinq reads the four filter columns by these names through row.Field(Of Integer?), so
    ''' each must be an integer column. A row whose value is DBNull fails any non-Nothing filter on
    ''' that column and is left out. Renaming a value here changes which column the filter reads.
    ''' </summary>
    Public CLIENTID As String = "CLIENTID"
    Public ITEMTYPEID As String = "ITEMTYPEID"
    Public ITEMTYPENAME As String = "ITEMTYPENAME"
    Public JOBFULLNAME As String = "JOBFULLNAME"
    Public JOBID As String = "JOBID"
    Public LASTUPDATEDTEXT As String = "LASTUPDATEDTEXT"
    Public LINECOST As String = "LINECOST"
    Public NOTES As String = "NOTES"
    Public TEAMMEMBERUID As String = "TEAMMEMBERUID"
    Public TEAMMEMBERUSERDISPLAYNAME As String = "TEAMMEMBERUSERDISPLAYNAME"
    Public TEAMROLEID As String = "TEAMROLEID"
    Public TEAMROLENAME As String = "TEAMROLENAME"
    Public TIMESHEETDATE As String = "TIMESHEETDATE"
    Public TIMESHEETHOURS As String = "TIMESHEETHOURS"
    Public TIMESHEETID As String = "TIMESHEETID"
End Module
End Namespace
