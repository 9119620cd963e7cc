' Failure result for input that did not pass validation. ErrorMessage holds the bare message,
' while UserErrorMessage puts it after a fixed "could not be completed" line. String.Format never
' returns Nothing, so HasUserErrorMessage is always True here, and Success is False.
Imports ZALRONOR.Common.DAL
Imports ZALRONOR.Common.Jobs.Models
Imports ZALRONOR.Common.Interfaces
Imports ZALRONOR.Common.DAL.Framework
Imports System.Runtime.CompilerServices
Imports ZALRONOR.Common.Structures

Namespace Global.ZALRONOR.Common.Structures
Public Class CustomMethodValidation
	Implements ICustomMethodResult

	Public ReadOnly Property ErrorMessage As String Implements ICustomMethodResult.ErrorMessage
	Public ReadOnly Property UserErrorMessage As String Implements ICustomMethodResult.UserErrorMessage
	Public ReadOnly Property Success As Boolean Implements ICustomMethodResult.Success
	Public ReadOnly Property HasUserErrorMessage As Boolean Implements ICustomMethodResult.HasUserErrorMessage
		Get
			Return Not UserErrorMessage Is Nothing
		End Get
	End Property

	Public Sub New(ByVal validationMessage As String)

		Me.Success = False
		Me.ErrorMessage = validationMessage
		Me.UserErrorMessage = String.Format("The process could not be completed:{0}{1}{2}", vbCrLf, vbCrLf, validationMessage)

	End Sub

End Class
End Namespace
