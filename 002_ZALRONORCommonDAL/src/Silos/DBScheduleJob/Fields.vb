' Holds the column names of the DBScheduleJob result set as strings, each equal to its own
' identifier through NameOf, so HASEVENTLOG holds "HASEVENTLOG". CacheItem.ApplyLinq reads rows by
' HASEVENTLOG, JOBDEFID, JOBID and SCHEDULERID, so these values must match the columns the
' procedure returns.
Namespace Silos.DBScheduleJob
''' <summary>
''' These are Public fields rather than constants, so they can be reassigned at run time, which
''' would change every lookup that uses them.
''' </summary>
Public Module Fields

   Public ADMINNAME As String = NameOf(ADMINNAME)
	Public APPID As String = NameOf(APPID)
	Public APPNAMESPACE As String = NameOf(APPNAMESPACE)
	Public BACKUPCONTAINERNAME As String = NameOf(BACKUPCONTAINERNAME)
	Public BACKUPFILEFOLDER As String = NameOf(BACKUPFILEFOLDER)
	Public BACKUPRETENTIONDAYS As String = NameOf(BACKUPRETENTIONDAYS)
   Public DISPLAYNAME As String = NameOf(DISPLAYNAME)
   Public FROMDATABASENAME As String = NameOf(FROMDATABASENAME)
   Public FROMSERVERNAME As String = NameOf(FROMSERVERNAME)
   Public FROMSERVERSHORTNAME As String = NameOf(FROMSERVERSHORTNAME)
   ''' <summary>
   ''' DataTable column lookup by name ignores case unless two columns differ only by case, so these
   ''' upper-case names also find mixed-case columns.
   ''' </summary>
   Public HASEVENTLOG As String = NameOf(HASEVENTLOG)
	Public ISFROMAZURE As String = NameOf(ISFROMAZURE)
   Public ISIMMEDIATE As String = NameOf(ISIMMEDIATE)
	Public ISLIVESERVER As String = NameOf(ISLIVESERVER)
	Public ISNOTIFYALERTEMAIL As String = NameOf(ISNOTIFYALERTEMAIL)
   Public ISNOTIFYUSEREMAIL As String = NameOf(ISNOTIFYUSEREMAIL)
   Public ISTOAZURE As String = NameOf(ISTOAZURE)
   Public ISTODEVDATABASE As String = NameOf(ISTODEVDATABASE)
   Public JOBDATABASEID As String = NameOf(JOBDATABASEID)
   Public JOBDEFID As String = NameOf(JOBDEFID)
	Public JOBDISPLAYNAME As String = NameOf(JOBDISPLAYNAME)
   Public JOBID As String = NameOf(JOBID)
	Public JOBNAME As String = NameOf(JOBNAME)
	Public OPERATIONSUBTYPEID As String = NameOf(OPERATIONSUBTYPEID)
	Public OPERATIONSUBTYPENAME As String = NameOf(OPERATIONSUBTYPENAME)
	Public OPERATIONTYPEID As String = NameOf(OPERATIONTYPEID)
	Public OPERATIONTYPENAME As String = NameOf(OPERATIONTYPENAME)
	Public PARAMETERTEXT As String = NameOf(PARAMETERTEXT)
	Public PROCNAME As String = NameOf(PROCNAME)
   Public REQUESTEDBYEMAILADDRESS As String = NameOf(REQUESTEDBYEMAILADDRESS)
	Public REQUESTEDBYUID As String = NameOf(REQUESTEDBYUID)
   Public REQUESTEDDATETIME As String = NameOf(REQUESTEDDATETIME)
   Public TODATABASENAME As String = NameOf(TODATABASENAME)
	Public TOSERVERNAME As String = NameOf(TOSERVERNAME)
	Public TOSERVERSHORTNAME As String = NameOf(TOSERVERSHORTNAME)

	Public REQUESTEDBYUSERDISPLAYNAME As String = NameOf(REQUESTEDBYUSERDISPLAYNAME)

	Public BLACKOUTTIMEFROM As String = NameOf(BLACKOUTTIMEFROM)
	Public BLACKOUTTIMETO As String = NameOf(BLACKOUTTIMETO)
	''' <summary>
	''' If the result set lacks this column, any request with a SchedulerID makes ApplyLinq's query
	''' throw when its rows are read.
	''' </summary>
	Public SCHEDULERID As String = NameOf(SCHEDULERID)

End Module
End Namespace
