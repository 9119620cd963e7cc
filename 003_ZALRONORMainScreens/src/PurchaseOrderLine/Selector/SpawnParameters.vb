' Carries the optional values a caller can pass when opening the purchase order line selector: a
' purchase order, a supplier and a line ID. Each setter records through HasSpawnCallValue whether
' any value was actually supplied; the flag starts False.
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.DAL

Namespace PurchaseOrderLine
Namespace Selector

Public Class SpawnParameters
    Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

    ''' <summary>
    ''' The defaults are written straight to the backing fields, so the setters do not run and the
    ''' flag stays False.
    ''' </summary>
    Public Sub New()
        Me.HasSpawnCallValue = False

        ' Set defaults.
        _Main_PurchaseOrderID = Nothing
        _Main_SupplierID = Nothing
        _PurchaseOrderLineID = Nothing


    End Sub
    Public Property HasSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
    Private _Main_PurchaseOrderID As Integer?
    Public Property Main_PurchaseOrderID() As Integer?
        Get
            Return _Main_PurchaseOrderID
        End Get
        Set(ByVal value As Integer?)
            _Main_PurchaseOrderID = value
            ' The flag only ever turns on: assigning Nothing later, even to every property, leaves
            ' it True once any value has been set.
            If value.HasValue = True Then Me.HasSpawnCallValue = True
        End Set
    End Property
    Private _Main_SupplierID As Integer?
    Public Property Main_SupplierID() As Integer?
        Get
            Return _Main_SupplierID
        End Get
        Set(ByVal value As Integer?)
            _Main_SupplierID = value
            If value.HasValue = True Then Me.HasSpawnCallValue = True
        End Set
    End Property
    Private _PurchaseOrderLineID As Integer?
    Public Property PurchaseOrderLineID() As Integer?
        Get
            Return _PurchaseOrderLineID
        End Get
        Set(ByVal value As Integer?)
            _PurchaseOrderLineID = value
            If value.HasValue = True Then Me.HasSpawnCallValue = True
        End Set
    End Property

End Class
End Namespace
End Namespace
