' Failure result for a custom method, built from a plain message, a JobHelperResult, a local job
' result, a CacheItem or a ProcResult. Success is always False, either set outright or left at the
' Boolean default. HasUserErrorMessage is True whenever a user message was set, even an empty one.
' The CacheItem and ProcResult forms also write an error-log entry, described by the caller's file
' path and member name; the CallerFilePath and CallerMemberName attributes fill these in when the
' call leaves them out.
Imports ZALRONOR.Common.DAL
Imports ZALRONOR.Common.Jobs.Models
Imports ZALRONOR.Common.Interfaces
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers
Imports System.Runtime.CompilerServices
Imports ZALRONOR.Common.Structures

Namespace Global.ZALRONOR.Common.Structures
Public Class CustomMethodError
	Implements ICustomMethodResult

	Public ReadOnly Property ErrorMessage As String Implements ICustomMethodResult.ErrorMessage
	Public ReadOnly Property UserErrorMessage As String Implements ICustomMethodResult.UserErrorMessage
	Public ReadOnly Property Success As Boolean Implements ICustomMethodResult.Success
	Public ReadOnly Property HasUserErrorMessage As Boolean Implements ICustomMethodResult.HasUserErrorMessage
		Get
			Return Not UserErrorMessage Is Nothing
		End Get
	End Property

	Public Sub New(ByVal errorMessage As String)

		Me.Success = False

		Me.ErrorMessage = errorMessage
		Me.UserErrorMessage = errorMessage

	End Sub

	Public Sub New(ByVal jobHelperResult As JobHelperResult)

		Me.Success = False

		Me.ErrorMessage = jobHelperResult.CriticalErrorMessage
		Me.UserErrorMessage = jobHelperResult.CriticalErrorMessage

	End Sub

	''' <summary>
	''' ErrorMessage keeps the raw job error, while the user sees the same error after a fixed
	''' lead-in line.
	''' </summary>
	Public Sub New(ByVal jobExecutionResult As JobExecutionResult)

		Me.Success = False
		Me.ErrorMessage = jobExecutionResult.JobErrorMessage
		Me.UserErrorMessage = String.Format("An error occurred executing the local job:{0}{1}{2}", vbCrLf, vbCrLf, jobExecutionResult.JobErrorMessage)

	End Sub

	Public Sub New(ByVal cacheItem As CacheItem, <CallerFilePath()> Optional ByVal filePath As String = Nothing, <CallerMemberName()> Optional ByVal methodName As String = Nothing)

		Me.ErrorMessage = cacheItem.ExtendedErrorMessage
		Me.UserErrorMessage = cacheItem.UserErrorMessage

		' The description is the caller's path, cut down by the GeneralHelpers trims around the
		' .Main\Screens\Custom\ segment, followed by the member name.
		Dim errorDescription As String = String.Format("{0} - {1}", GeneralHelpers.TrimBeforeFirst(GeneralHelpers.TrimAfter(filePath.ToString, ".Main\Screens\Custom\"), "\"), methodName)

		' Nothing is logged when RENNONOR.DataLayer is Nothing, but the object is still built.
		RENNONOR.DataLayer?.ErrorLog.Save(Nothing, Nothing, Me.UserErrorMessage, DAL.Constants.Enums.ErrorType.CustomMethodCacheItemError, errorDescription, Nothing, cacheItem.ParameterText, Nothing)

	End Sub

	Public Sub New(ByVal procResult As ProcResult, <CallerFilePath()> Optional ByVal filePath As String = Nothing, <CallerMemberName()> Optional ByVal methodName As String = Nothing)

		Me.ErrorMessage = procResult.ExtendedErrorMessage
		Me.UserErrorMessage = procResult.UserErrorMessage

		Dim errorDescription As String = String.Format("{0} - {1}", GeneralHelpers.TrimBeforeFirst(GeneralHelpers.TrimAfter(filePath.ToString, ".Main\Screens\Custom\"), "\"), methodName)

		' Validation failures keep their messages but are not logged; only other failures reach
		' the error log.
		If procResult.IsNotValidation Then

			RENNONOR.DataLayer?.ErrorLog.Save(Nothing, Nothing, Me.UserErrorMessage, DAL.Constants.Enums.ErrorType.CustomMethodProcResultError, errorDescription, Nothing, procResult.ParameterText, Nothing)

		End If

	End Sub

End Class
End Namespace
