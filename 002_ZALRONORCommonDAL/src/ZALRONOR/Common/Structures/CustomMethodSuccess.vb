Imports ZALRONOR.Common.DAL
Imports ZALRONOR.Common.Jobs.Models
Imports ZALRONOR.Common.Interfaces
Imports ZALRONOR.Common.DAL.Framework
Imports System.Runtime.CompilerServices
Imports ZALRONOR.Common.Structures

Namespace Global.ZALRONOR.Common.Structures
''' <summary>
''' A success result. ErrorMessage and UserErrorMessage stay Nothing.
''' </summary>
Public Class CustomMethodSuccess
	Implements ICustomMethodResult

	''' <summary>
	''' Read-only auto-properties can be assigned only in a constructor, and New leaves this one and
	''' UserErrorMessage unassigned.
	''' </summary>
	Public ReadOnly Property ErrorMessage As String Implements ICustomMethodResult.ErrorMessage
	Public ReadOnly Property UserErrorMessage As String Implements ICustomMethodResult.UserErrorMessage
	Public ReadOnly Property Success As Boolean Implements ICustomMethodResult.Success
	Public ReadOnly Property HasUserErrorMessage As Boolean Implements ICustomMethodResult.HasUserErrorMessage

	''' <summary>
	''' This constructor is the only place the flags are set, so every instance reports Success True
	''' and HasUserErrorMessage False, and cannot change afterwards.
	''' </summary>
	Public Sub New()

		Me.Success = True
		Me.HasUserErrorMessage = False

	End Sub

End Class
End Namespace
