' Outcome of one JobHelper step. Any non-empty CriticalErrorMessage marks a failure, so a default
' value, or one built with Nothing or an empty string, counts as success.
Imports ZALRONOR.Common.DAL
Namespace Global.ZALRONOR.Common.Structures
Public Structure JobHelperResult

#Region " Properties "

	Public Property CriticalErrorMessage As String
	Public Property ReturnResult As Boolean
	Public Property ReturnValue As Integer?
	Public Property Information As String

#End Region ' " Properties "

#Region " Functions "

	Public ReadOnly Property IsCriticalError As Boolean
		Get
			Return Not String.IsNullOrEmpty(CriticalErrorMessage)
		End Get
	End Property

#End Region ' " Functions "

#Region " Constructors "

	Public Sub New(ByVal criticalErrorMessage As String)

		If criticalErrorMessage IsNot Nothing Then
			Me.CriticalErrorMessage = criticalErrorMessage
		End If

	End Sub

#End Region ' " Constructors "

End Structure
End Namespace
