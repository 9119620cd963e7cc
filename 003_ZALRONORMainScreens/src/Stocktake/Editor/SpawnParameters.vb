Imports RalnoRo.WinForms.Interfaces

Namespace Stocktake.Editor
    ''' <summary>
    ''' The location the stocktake list passes in; it preselects the location in add mode.
    ''' </summary>
    Public Class SpawnParameters : Implements ISpawnParameters

        Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue

        Private _LocationID As Integer? = Nothing
        Public Property LocationID() As Integer?
            Get
                Return _LocationID
            End Get
            Set(ByVal value As Integer?)
                _LocationID = value
                If value.HasValue Then HasSpawnCallValue = True
            End Set
        End Property

    End Class
End Namespace
