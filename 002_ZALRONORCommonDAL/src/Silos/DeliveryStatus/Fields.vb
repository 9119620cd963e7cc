' Holds this silo's field name strings, each equal to its identifier.
Namespace Silos.DeliveryStatus

    Public Module Fields
        Public DELIVERYSTATUSID As String = "DELIVERYSTATUSID"
        Public DELIVERYSTATUSNAME As String = "DELIVERYSTATUSNAME"
    End Module

End Namespace
