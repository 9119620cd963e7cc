' Defines the DataRow column names for error-log data as module-level strings, which CacheItem's
' in-memory filter uses to read values from cached rows.
Imports System.Data.SqlClient
Imports ZALRONOR.Common.Extension
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.DAL.Silos.ErrorLog.Fields
Imports ZALRONOR.Common.DAL.Constants

Namespace Silos.ErrorLog
Public Module Fields
    ''' <summary>
    ''' These are assignable fields, not constants. Changing one at run time changes the column that
    ''' every lookup through this module reads.
    ''' </summary>
    Public ERRORDATETIME As String = "ERRORDATETIME"
    Public ERRORLOGID As String = "ERRORLOGID"
    Public ERRORNO As String = "ERRORNO"
    Public ERRORTEXT As String = "ERRORTEXT"
    Public ERRORTYPEID As String = "ERRORTYPEID"
    Public ERRORTYPENAME As String = "ERRORTYPENAME"
    Public EVENTNAME As String = "EVENTNAME"
    Public EXECUTIONTIME As String = "EXECUTIONTIME"
    Public FULLUSERNAME As String = "FULLUSERNAME"
    Public FULLVERSIONNO As String = "FULLVERSIONNO"
    Public ISERROR As String = "ISERROR"
    Public MAJORVERSION As String = "MAJORVERSION"
    Public MINORVERSION As String = "MINORVERSION"
    Public PARAMETERTEXT As String = "PARAMETERTEXT"
    Public SHORTERRORTEXT As String = "SHORTERRORTEXT"
    Public USERNAME As String = "USERNAME"
    Public WEBUSERNAME As String = "WEBUSERNAME"
End Module
End Namespace
