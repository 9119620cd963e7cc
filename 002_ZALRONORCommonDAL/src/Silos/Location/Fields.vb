' Uppercase column-name constants for the Location silo's rows, covering the address fields and
' the location's own fields. They are Public module fields rather than Const, so any code can
' reassign them.
Namespace Silos.Location
    Public Module Fields
		Public ADDRESS1 As String = "ADDRESS1"
		Public ADDRESS2 As String = "ADDRESS2"
		Public ADDRESS3 As String = "ADDRESS3"
		Public ADDRESSID As String = "ADDRESSID"
		Public COUNTY As String = "COUNTY"
		Public DEFAULTSTOCKLOCATIONID As String = "DEFAULTSTOCKLOCATIONID"
		Public ISACTIVE As String = "ISACTIVE"
		Public LOCATIONID As String = "LOCATIONID"
		Public LOCATIONNAME As String = "LOCATIONNAME"
		Public NOTES As String = "NOTES"
		Public PHONENO As String = "PHONENO"
		Public POSTCODE As String = "POSTCODE"
		Public POSTCODEURL As String = "POSTCODEURL"
		Public TOWN As String = "TOWN"
    End Module
End Namespace
