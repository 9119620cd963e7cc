' Builds an ICustomMethodResult for a failure where a single row was expected, and logs it as soon
' as it is constructed. The messages come from the supplied cache item, and the log entry names
' the calling screen and member.
Imports ZALRONOR.Common.DAL
Imports System.Runtime.CompilerServices

Namespace Global.ZALRONOR.Common.Structures

  ''' <summary>
  ''' Generates a custom error when a single row of data is expected
  ''' </summary>
  Public Class CustomMethodSingleRowDataError
    Implements ICustomMethodResult

    Public ReadOnly Property Message As String Implements ICustomMethodResult.ErrorMessage
    Public ReadOnly Property UserMessage As String Implements ICustomMethodResult.UserErrorMessage
    ''' <summary>
    ''' Never assigned, so Success stays False for every instance.
    ''' </summary>
    Public ReadOnly Property Success As Boolean Implements ICustomMethodResult.Success
    Public ReadOnly Property HasError As Boolean

    ''' <summary>
    ''' Reports whether Message is set; UserMessage is not consulted.
    ''' </summary>
    Public ReadOnly Property HasMessage As Boolean Implements ICustomMethodResult.HasUserErrorMessage
      Get
        Return Not Message Is Nothing
      End Get
    End Property

    Public ReadOnly Property IsSingleRowDataError As Boolean
    Public ReadOnly Property IsEmptyDataError As Boolean
    Public ReadOnly Property IsScreenDataException As Boolean

    ''' <summary>
    ''' filePath and methodName are filled in from the call site when omitted. cacheItem must not be
    ''' Nothing, since its members are read at once.
    ''' </summary>
    Public Sub New(cacheItem As DAL.Framework.CacheItem, <CallerFilePath> Optional ByVal filePath As String = Nothing, <CallerMemberName> Optional ByVal methodName As String = Nothing)
      HasError = True
      UserMessage = cacheItem.SingleRowUserDataErrorMessage(Nothing)
      Message = cacheItem.SingleRowDataErrorMessage
      IsSingleRowDataError = True
      IsScreenDataException = True
      ' Logged as the same error type as the empty-data case; only the messages and the
      ' IsSingleRowDataError flag tell the two apart.
      ZALRONOR.Common.Helpers.GeneralHelpers.LogError($"{ZALRONOR.Common.Helpers.GeneralHelpers.GetScreenNameFromFilePath(filePath)} - {methodName}", DAL.Constants.Enums.ErrorType.CustomMethodDataError, UserMessage, Message, Nothing, Nothing, Nothing, Nothing, Nothing, cacheItem.ParameterText, Nothing, Nothing, Nothing, Nothing)
    End Sub

  End Class

End Namespace
