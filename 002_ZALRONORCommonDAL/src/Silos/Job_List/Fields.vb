' Holds the column-name strings for Job_List result rows, so code reading those rows can refer to
' a column by a shared name instead of repeating the literal. These are public fields, not
' constants, so assigning a new value to any of them changes that name for every reader for the
' rest of the run.
Namespace Silos.Job_List
''' <summary>
''' Each value is identical to its field's name, so looking a column up with these strings matches
''' only columns spelled in upper case exactly like this.
''' </summary>
Public Module Fields
    Public BUILDTYPEID As String = "BUILDTYPEID"
    Public CABTYPEID As String = "CABTYPEID"
    Public CHASSISNO As String = "CHASSISNO"
    Public CLIENTCONTACTID As String = "CLIENTCONTACTID"
    Public CLIENTID As String = "CLIENTID"
    Public CLIENTNAME As String = "CLIENTNAME"
    Public ENDCLIENTID As String = "ENDCLIENTID"
    Public ENDCLIENTNAME As String = "ENDCLIENTNAME"
    Public HASAVAILABLESTOCK As String = "HASAVAILABLESTOCK"
    Public HASOPENPRODUCTIONLIST As String = "HASOPENPRODUCTIONLIST"
    Public HASPURCHASESTOCK As String = "HASPURCHASESTOCK"
    Public ISACTIVE As String = "ISACTIVE"
    Public ISVEHICLEONSITE As String = "ISVEHICLEONSITE"
    Public JOBBYUID As String = "JOBBYUID"
    Public JOBID As String = "JOBID"
    Public JOBNO As String = "JOBNO"
    Public JOBPRICE As String = "JOBPRICE"
    Public JOBSTATUSID As String = "JOBSTATUSID"
    Public JOBSTATUSNAME As String = "JOBSTATUSNAME"
    Public MANUFACTURERNAME As String = "MANUFACTURERNAME"
    Public POREF As String = "POREF"
    Public PRODUCTIONYEAR As String = "PRODUCTIONYEAR"
    Public QUOTEID As String = "QUOTEID"
    Public QUOTENO As String = "QUOTENO"
    Public QUOTENOTEXT As String = "QUOTENOTEXT"
    Public QUOTEPRICE As String = "QUOTEPRICE"
    Public STARTDATE As String = "STARTDATE"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
    Public VEHICLEMODELNAME As String = "VEHICLEMODELNAME"
    Public ADDEDDATETIME As String = "ADDEDDATETIME"
End Module
End Namespace
