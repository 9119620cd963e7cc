' Carries optional client, contact and supplier IDs for opening the contact editor, and records
' whether any was supplied.
Namespace Contact.Editor
Public Class SpawnParameters
	Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

	''' <summary>
	''' Stays False until one of the ID setters receives a non-Nothing value.
	''' </summary>
	Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue

	Private _ClientID As Integer?
	Public Property ClientID As Integer?
		Get
			Return _ClientID
		End Get
		Set(value As Integer?)
			_ClientID = value
			' Assigning Nothing never resets the flag, so it stays True after all IDs are cleared.
			If value IsNot Nothing Then HasSpawnCallValue = True
		End Set
	End Property

	Private _ContactID As Integer?
	Public Property ContactID As Integer?
		Get
			Return _ContactID
		End Get
		Set(value As Integer?)
			_ContactID = value
			If value IsNot Nothing Then HasSpawnCallValue = True
		End Set
	End Property

	Private _SupplierID As Integer?
	Public Property SupplierID As Integer?
		Get
			Return _SupplierID
		End Get
		Set(value As Integer?)
			_SupplierID = value
			If value IsNot Nothing Then HasSpawnCallValue = True
		End Set
	End Property
End Class
End Namespace
