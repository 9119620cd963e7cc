' Names the columns of the contact list result, used to read row values when cached rows are
' filtered.
Namespace Silos.Contact_SimpleList
Public Module Fields
    Public CLIENTID As String = "CLIENTID"
    Public CONTACTID As String = "CONTACTID"
    Public CONTACTSHORTNAME As String = "CONTACTSHORTNAME"
    Public EMAILADDRESS As String = "EMAILADDRESS"
    Public ISACTIVE As String = "ISACTIVE"
    Public SUPPLIERID As String = "SUPPLIERID"
End Module
End Namespace
