Namespace Silos.OrderStatus

    ' Always insert Primary Key fields first
    Public Module Fields
        ''' <summary>
        ''' These are public fields, not constants, so any code can reassign them at run time.
        ''' </summary>
        Public ORDERSTATUSID As String = "ORDERSTATUSID"
        Public ORDERSTATUSNAME As String = "ORDERSTATUSNAME"

    End Module
End Namespace
