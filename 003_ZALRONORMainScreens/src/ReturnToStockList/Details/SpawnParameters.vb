' Carries the launch parameters for the return-to-stock details screen through ISpawnParameters.
Imports System
Imports RalnoRo.WinForms.Interfaces

Namespace ReturnToStockList.Details
    Public Class SpawnParameters
        Implements ISpawnParameters

        ''' <summary>
        ''' Starts False and becomes True once a production-list ID with a value is assigned.
        ''' </summary>
        Public Property HasSpawnCallValue() As Boolean = False Implements ISpawnParameters.HasSpawnCallValue

        Public Property ProductionListID() As Nullable(Of Integer)
            Set(ByVal value As Nullable(Of Integer))
                _ProductionListID = value
                ' Assigning Nothing later stores it but leaves the flag True, because nothing here
                ' resets it.
                If value.HasValue Then HasSpawnCallValue = True
            End Set
            Get
                Return _ProductionListID
            End Get
        End Property
        Private _ProductionListID As Nullable(Of Integer) = Nothing

    End Class
End Namespace
