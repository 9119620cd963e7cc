' Column-name constants used to read fields from cached VehicleModel rows during filtering.
Namespace Silos.VehicleModel
Public Module Fields
	Public ISACTIVE As String = "ISACTIVE"
	Public MANUFACTURERID As String = "MANUFACTURERID"
	Public VEHICLEMODELID As String = "VEHICLEMODELID"
	Public VEHICLEMODELNAME As String = "VEHICLEMODELNAME"
End Module
End Namespace
