' Carries the optional contact log and supplier ids handed to the editor when it is opened, with
' HasSpawnCallValue telling the caller whether any id was supplied.
Namespace ContactLog_Supplier.Editor

Public Class SpawnParameters
Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

    Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
    Public Property ContactLogID As Nullable(Of Integer)
        Get
            Return _ContactLogID
        End Get
        Set(value As Nullable(Of Integer))
            _ContactLogID = value
            ' The flag is only ever raised here; assigning Nothing stores it but leaves an earlier
            ' True in place.
            If value.HasValue Then
                HasSpawnCallValue = True
            End If
        End Set
    End Property
    Private _ContactLogID As Nullable(Of Integer) = Nothing

    Public Property SupplierID As Nullable(Of Integer)
        Get
            Return _SupplierID
        End Get
        Set(value As Nullable(Of Integer))
            _SupplierID = value
            If value.HasValue Then
                HasSpawnCallValue = True
            End If
        End Set
    End Property
    Private _SupplierID As Nullable(Of Integer) = Nothing

End Class

End Namespace
