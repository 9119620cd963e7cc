' Holds the column names used to read manufacturer rows, for example by ApplyLinq.
Namespace Silos.Manufacturer
Public Module Fields
    Public ISACTIVE As String = "ISACTIVE"
    Public MANUFACTURERID As String = "MANUFACTURERID"
    Public MANUFACTURERNAME As String = "MANUFACTURERNAME"
End Module
End Namespace
