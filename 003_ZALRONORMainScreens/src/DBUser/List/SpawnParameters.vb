' Carries the optional user role ID supplied when this user list is spawned. Setting a non-null ID
' flags that a spawn value exists.
Option Explicit On
Option Strict On

Namespace DBUser.List
	Public Class SpawnParameters
		Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

		Public Sub New()
			HasSpawnCallValue = False
			_UserRoleID = Nothing
		End Sub

		Public Property HasSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue

		Private _UserRoleID As Integer?
		Public Property UserRoleID As Integer?
			Get
				Return _UserRoleID
			End Get
			Set(value As Integer?)
				_UserRoleID = value
				' Assigning Nothing leaves an earlier True flag in place. Only the constructor
				' resets it.
				If value IsNot Nothing Then
					HasSpawnCallValue = True
				End If
			End Set
		End Property
	End Class
End Namespace
