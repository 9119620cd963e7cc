' Declares the Address field names as upper-case strings, each equal to its member name, so code
' can refer to a column by member rather than by literal.
Namespace Silos.Address
Public Module Fields

#Region "Field Name Declarations"

    Public ADDRESS1 As String = "ADDRESS1"
    Public ADDRESS2 As String = "ADDRESS2"
    Public ADDRESS3 As String = "ADDRESS3"
    Public ADDRESSID As String = "ADDRESSID"
    Public COUNTRY As String = "COUNTRY"
    Public COUNTY As String = "COUNTY"
    Public POSTCODE As String = "POSTCODE"
    Public POSTCODEURL As String = "POSTCODEURL"
    Public SHORTADDRESS As String = "SHORTADDRESS"
    Public TOWN As String = "TOWN"

#End Region

End Module
End Namespace
