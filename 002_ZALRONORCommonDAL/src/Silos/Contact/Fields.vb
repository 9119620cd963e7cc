' Names the columns of a contact row as shared strings, so code reads fields by these names rather
' than by typed literals. CacheItem.ApplyLinq uses CLIENTID, CONTACTID, ISACTIVE and SUPPLIERID
' from here to filter cached rows. Each value is identical to its own member name.
Imports System
Imports ZALRONOR.Common.DAL.Helpers

Namespace Silos.Contact
Public Module Fields

  Public ADDRESSID As String = "ADDRESSID"

  Public CLIENTID As String = "CLIENTID"

  Public CONTACTID As String = "CONTACTID"

  Public CONTACTNAME As String = "CONTACTNAME"

  Public CONTACTSHORTNAME As String = "CONTACTSHORTNAME"

  Public DEPARTMENT As String = "DEPARTMENT"

  Public EMAILADDRESS As String = "EMAILADDRESS"

  Public FAXNO As String = "FAXNO"

  Public FIRSTNAME As String = "FIRSTNAME"

  Public HOMEPHONE As String = "HOMEPHONE"

  ''' <summary>
  ''' ApplyLinq reads this column as a non-nullable Boolean when the IsActive filter is on.
  ''' </summary>
  Public ISACTIVE As String = "ISACTIVE"

  Public ISKEYCONTACT As String = "ISKEYCONTACT"

  Public ISPURCHASEORDERCONTACT As String = "ISPURCHASEORDERCONTACT"

  Public LASTNAME As String = "LASTNAME"

  Public MOBILEPHONE As String = "MOBILEPHONE"

  Public NOTES As String = "NOTES"

  Public OFFICEPHONE As String = "OFFICEPHONE"

  Public POSITION As String = "POSITION"

  Public SHORTADDRESS As String = "SHORTADDRESS"

  Public SUPPLIERID As String = "SUPPLIERID"

  Public TITLEID As String = "TITLEID"

End Module
End Namespace
