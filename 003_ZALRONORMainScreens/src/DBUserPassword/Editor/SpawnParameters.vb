Option Strict On
Option Explicit On
Option Infer On

Namespace DBUserPassword.Editor
	Public Class SpawnParameters : Implements RalnoRo.WinForms.Interfaces.ISpawnParameters
		Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue

		Private _DBUserID As Integer? = Nothing
		Public Property DBUserID As Integer?
			Get
				Return _DBUserID
			End Get
			Set(value As Integer?)
				_DBUserID = value
				' Any non-Nothing ID sets HasSpawnCallValue. Setting Nothing afterwards does not
				' reset it, so the flag records that an ID was supplied at some point.
				If value IsNot Nothing Then HasSpawnCallValue = True
			End Set
		End Property

	End Class
End Namespace
