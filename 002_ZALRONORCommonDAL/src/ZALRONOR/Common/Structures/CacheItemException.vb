' Turns an error state into an exception that carries two messages: a technical one as the base
' Message and a separate one for users. The first constructor takes both messages and the
' parameter text from a CacheItem, choosing the data-error pair or the extended-error pair by the
' flag. The second builds everything from a plain message and leaves CacheItem unset.
Option Strict On
Option Explicit On
Option Infer Off

Imports ZALRONOR.Common.DAL
Imports ZALRONOR.Common.DAL.Framework

Namespace Global.ZALRONOR.Common.Structures
    Public Class CacheItemException
        Inherits System.Exception

        Public Property CacheItem As CacheItem
        Public Property UserErrorMessage As String
        Public Property ParameterText As String
        Public Property IsDataError As Boolean

        Public Sub New(cacheItem As CacheItem, Optional isDataError As Boolean = False)
            ' MyBase.New must be the first statement, so the base message is chosen inline; for
            ' example, isDataError True gives DataErrorMessage.
            MyBase.New(If(isDataError, cacheItem.DataErrorMessage, cacheItem.ExtendedErrorMessage))
            If isDataError Then
                Me.UserErrorMessage = cacheItem.UserDataErrorMessage
            Else
                Me.UserErrorMessage = cacheItem.UserErrorMessage
            End If
            Me.CacheItem = cacheItem
            Me.ParameterText = cacheItem.ParameterText
            Me.IsDataError = isDataError
        End Sub

        Public Sub New(message As String, isDataError As Boolean, Optional innerException As System.Exception = Nothing,
                       Optional parameterText As String = Nothing)
            MyBase.New(message, innerException)
            ' Without a CacheItem, the same text serves as both Message and UserErrorMessage.
            Me.UserErrorMessage = message
            Me.ParameterText = parameterText
            Me.IsDataError = isDataError
        End Sub
    End Class

End Namespace
