' Carries optional values used when opening the purchase order editor, and records in
' HasSpawnCallValue whether any meaningful one was supplied. Each setter stores its value and
' raises the flag when the value is present, or True in the case of IsAutoPopulate. No setter
' lowers the flag, so assigning Nothing later leaves it set.
Imports RalnoRo.WinForms.Interfaces

Namespace PurchaseOrder.Editor

  Public Class SpawnParameters
    Implements ISpawnParameters

#Region " ISpawnParameters "

    ''' <summary>
    ''' Starts False and is raised only by the setters below; once True it stays True unless
    ''' assigned directly.
    ''' </summary>
    Public Property HasSpawnCallValue As Boolean = False _
    Implements ISpawnParameters.HasSpawnCallValue

#End Region

#Region " Properties "

    Private _DeliveryLocationID As Integer? = Nothing
    ''' <summary>
    ''' Starts as False rather than Nothing, but assigning False never raises the flag, so only an
    ''' explicit True counts as a spawn value.
    ''' </summary>
    Private _IsAutoPopulate As Boolean? = False
    Private _PurchaseByUID As Integer? = Nothing
    Private _PurchaseByUserDisplayName As String = Nothing

    Public Property DeliveryLocationID As Integer?
      Get
        Return _DeliveryLocationID
      End Get
      Set(ByVal value As Integer?)
        _DeliveryLocationID = value
        If value.HasValue Then Me.HasSpawnCallValue = True
      End Set
    End Property

    Public Property IsAutoPopulate As Boolean?
      Get
        Return _IsAutoPopulate
      End Get
      Set(value As Boolean?)
        _IsAutoPopulate = value
        If value.HasValue AndAlso value = True Then
          Me.HasSpawnCallValue = True
        End If
      End Set
    End Property

    Public Property PurchaseByUID As Integer?
      Get
        Return _PurchaseByUID
      End Get
      Set(ByVal value As Integer?)
        _PurchaseByUID = value
        If value.HasValue Then Me.HasSpawnCallValue = True
      End Set
    End Property

    Public Property PurchaseByUserDisplayName As String
      Get
        Return _PurchaseByUserDisplayName
      End Get
      Set(ByVal value As String)
        _PurchaseByUserDisplayName = value
        If value IsNot Nothing Then Me.HasSpawnCallValue = True
      End Set
    End Property

#End Region

  End Class

End Namespace
