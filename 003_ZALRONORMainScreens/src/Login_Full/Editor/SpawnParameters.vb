' Carries the connection values passed to the login screen and records whether any of them was
' supplied. Each setter raises HasSpawnCallValue when given a non-null value and never lowers it.
' For example, setting DatabaseName to a name and then back to Nothing leaves the flag True. The
' flag can also be set directly through its own setter.
#Region " Imports "

Imports ZALRONOR.Common.Cache
Imports ZALRONOR.Common.Constants
Imports ZALRONOR.Common.Structures
Imports RalnoRo.WinForms.Interfaces

#End Region

Namespace Login_Full.Editor

  Public Class SpawnParameters
    Implements ISpawnParameters

#Region " SpawnParameters "

    Public Property HasSpawnCallValue() As Boolean Implements ISpawnParameters.HasSpawnCallValue

    Public Property DatabaseName() As String
      Get
        Return _DatabaseName
      End Get
      Set(ByVal value As String)
        Me._DatabaseName = value
        If value IsNot Nothing Then Me.HasSpawnCallValue = True
      End Set
    End Property
    Private _DatabaseName As String = Nothing

    Public Property ServerName() As String
      Get
        Return _ServerName
      End Get
      Set(ByVal value As String)
        Me._ServerName = value
        If value IsNot Nothing Then Me.HasSpawnCallValue = True
      End Set
    End Property
    Private _ServerName As String = Nothing

    Public Property UserName() As String
      Get
        Return _UserName
      End Get
      Set(ByVal value As String)
        Me._UserName = value
        If value IsNot Nothing Then Me.HasSpawnCallValue = True
      End Set
    End Property
    Private _UserName As String = Nothing

#End Region

  End Class

End Namespace
