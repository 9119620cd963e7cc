' Reports a CacheItem's data error as an unsuccessful custom-method result and writes it to the
' error log as soon as it is constructed. The compiler fills in the caller's file path and member
' name through the caller-info attributes, so callers normally pass only the cache item.
Option Strict On
Option Explicit On
Option Infer Off

Imports ZALRONOR.Common.DAL
Imports ZALRONOR.Common.DAL.Constants
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers.RENNONOR.DataLayer
Imports ZALRONOR.Common.Helpers

Namespace Global.ZALRONOR.Common.Structures
    Public Class CustomMethodDataError
        Implements ICustomMethodResult
        Public ReadOnly Property ErrorMessage As String Implements ICustomMethodResult.ErrorMessage
        Public ReadOnly Property UserErrorMessage As String Implements ICustomMethodResult.UserErrorMessage
        ''' <summary>
        ''' Success is never assigned, so it stays False for every instance.
        ''' </summary>
        Public ReadOnly Property Success As Boolean Implements ICustomMethodResult.Success

        Public Sub New(cacheItem As CacheItem, <System.Runtime.CompilerServices.CallerFilePath> Optional filePath As String = Nothing,
                       <System.Runtime.CompilerServices.CallerMemberName> Optional methodName As String = Nothing)
            UserErrorMessage = cacheItem.DataErrorMessage
            ' The technical message is the user text, a blank line, then the caller's file path
            ' (passed through TrimAfter with ".Main\") and the method name.
            ErrorMessage = String.Format("{0}{1}{2}File Path: {3}{4}Method Name: {5}", UserErrorMessage, vbNewLine, vbNewLine, GeneralHelpers.TrimAfter(filePath.ToString, ".Main\"), vbNewLine, methodName)
            ' The null-conditional operator skips logging when DataLayer is Nothing.
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer?.ErrorLog.Save(Nothing, Nothing, ErrorMessage, Enums.ErrorType.CustomMethodDataError, methodName, Nothing, Nothing, Nothing)
        End Sub

        Public ReadOnly Property HasUserErrorMessage As Boolean Implements ICustomMethodResult.HasUserErrorMessage
            Get
                ' An empty string still counts as a user message; only Nothing gives False.
                Return UserErrorMessage IsNot Nothing
            End Get
        End Property
    End Class
End Namespace
