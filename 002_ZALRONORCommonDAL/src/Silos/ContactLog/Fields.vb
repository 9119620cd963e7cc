' Holds the contact log result column names as string fields, each equal to its own name, so that
' row lookups such as ApplyLinq's filter go through one shared spelling. These names must match
' the columns the stored procedure returns for Field lookups to find them.
Namespace Silos.ContactLog
  Public Module Fields
    Public ACTIONBYUID As String = "ACTIONBYUID"
    Public ACTIONDATE As String = "ACTIONDATE"
    Public ACTIONPRIORITYID As String = "ACTIONPRIORITYID"
    Public ACTIONPRIORITYNAME As String = "ACTIONPRIORITYNAME"
    Public ADDEDBYUID As String = "ADDEDBYUID"
    Public ADDEDDATETIME As String = "ADDEDDATETIME"
    ''' <summary>
    ''' CLIENTID, CONTACTID, CONTACTLOGID and SUPPLIERID are the columns ApplyLinq filters on.
    ''' </summary>
    Public CLIENTID As String = "CLIENTID"
    Public CLIENTNAME As String = "CLIENTNAME"
    Public COMPLETEDBYUID As String = "COMPLETEDBYUID"
    Public COMPLETEDDATETIME As String = "COMPLETEDDATETIME"
    Public CONTACTID As String = "CONTACTID"
    Public CONTACTLOGID As String = "CONTACTLOGID"
    Public CONTACTLOGSTATUSNAME As String = "CONTACTLOGSTATUSNAME"
    Public CONTACTNAME As String = "CONTACTNAME"
    Public NOTES As String = "NOTES"
    Public SUBJECT As String = "SUBJECT"
    Public SUPPLIERID As String = "SUPPLIERID"
    Public SUPPLIERNAME As String = "SUPPLIERNAME"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"

    Public ACTIONBYUSERINITIALS As String = "ACTIONBYUSERINITIALS"
    Public ADDEDBYUSERINITIALS As String = "ADDEDBYUSERINITIALS"
  End Module
End Namespace
