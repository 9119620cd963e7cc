' Result of a custom method that was cancelled. Success and HasUserErrorMessage are False, and
' both messages stay Nothing. The read-only properties can only be set in this constructor.
Imports ZALRONOR.Common.DAL
Imports ZALRONOR.Common.Jobs.Models
Imports ZALRONOR.Common.Interfaces
Imports ZALRONOR.Common.DAL.Framework
Imports System.Runtime.CompilerServices

Namespace Global.ZALRONOR.Common.Structures
Public Class CustomMethodCancel
	Implements ICustomMethodResult

	Public ReadOnly Property ErrorMessage As String Implements ICustomMethodResult.ErrorMessage
	Public ReadOnly Property UserErrorMessage As String Implements ICustomMethodResult.UserErrorMessage
	Public ReadOnly Property Success As Boolean Implements ICustomMethodResult.Success
	Public ReadOnly Property HasUserErrorMessage As Boolean Implements ICustomMethodResult.HasUserErrorMessage

	Public Sub New()

		Me.Success = False
		Me.HasUserErrorMessage = False

	End Sub

End Class
End Namespace
