' Carries the optional IDs an editor is opened with, and setting either ID to a value marks the
' parameters as carrying a spawn value.
Namespace PurchaseOrderCreditLine.Editor

Public Class SpawnParameters
    Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

    ''' <summary>
    ''' Defaults to False, so a new instance with no ID set reports no spawn value.
    ''' </summary>
    Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue

    Public Property PurchaseOrderCreditLineID As Integer?
        Get
            Return _PurchaseOrderCreditLineID
        End Get
        Set(ByVal value As Integer?)
            _PurchaseOrderCreditLineID = value 
            ' The flag is only raised here, so assigning Nothing later leaves it True.
            If value.HasValue Then Me.HasSpawnCallValue = True
        End Set
    End Property
    Private _PurchaseOrderCreditLineID As Integer? = Nothing

    Public Property PurchaseOrderID As Integer?
        Get
            Return _PurchaseOrderID
        End Get
        Set(ByVal value As Integer?)
            _PurchaseOrderID = value 
            If value.HasValue Then Me.HasSpawnCallValue = True
        End Set
    End Property
    Private _PurchaseOrderID As Integer? = Nothing

End Class

End Namespace
