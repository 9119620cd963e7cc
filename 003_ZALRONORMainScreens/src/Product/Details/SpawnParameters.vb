' Carries the values handed to the product details screen when it is spawned, with a flag showing
' whether a caller value was given.
Option Explicit On
Option Strict On

Imports ZALRONOR.Common
Imports ZALRONOR.Common.Framework
Imports RalnoRo.WinForms.Framework
Imports RalnoRo.WinForms.Interfaces

Namespace Product.Details

  Public Class SpawnParameters
    Implements ISpawnParameters

    Public Sub New()
      HasSpawnCallValue = False
      _ProductID = Nothing
    End Sub

    Public Property HasSpawnCallValue() As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue

    Private _ProductID As Integer?

    Public Property ProductID() As Integer?
      Get
        Return _ProductID
      End Get
      Set(ByVal value As Integer?)
        _ProductID = value
        ' Setting a ProductID turns the flag on, but setting Nothing later leaves it unchanged, so
        ' this setter can only turn the flag on.
        If value.HasValue Then HasSpawnCallValue = True
      End Set
    End Property

  End Class

End Namespace
