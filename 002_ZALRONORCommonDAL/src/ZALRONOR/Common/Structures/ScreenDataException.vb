' Specializes CacheItemException for screen-level failures and adds an ErrorType that maps
' IsDataError to ScreenDataError or ScreenCacheItemError. The constructors forward to the base
' class. The third one converts an existing CacheItemException into this type.
Option Strict On
Option Explicit On
Option Infer Off

Imports ZALRONOR.Common.DAL
Imports ZALRONOR.Common.DAL.Framework
Imports System.Runtime.CompilerServices
Imports ZALRONOR.Common.DAL.Constants
Namespace Global.ZALRONOR.Common.Structures
    Public Class ScreenDataException
        Inherits CacheItemException

        Public ReadOnly Property ErrorType As Enums.ErrorType
            Get
                Return If(IsDataError, Enums.ErrorType.ScreenDataError, Enums.ErrorType.ScreenCacheItemError)
            End Get
        End Property

        Public Sub New(cacheItem As CacheItem, Optional isDataError As Boolean = False)
            MyBase.New(cacheItem, isDataError)
        End Sub

        Public Sub New(message As String, Optional isDataError As Boolean = False, Optional innerException As System.Exception = Nothing,
                       Optional parameterText As String = Nothing)
            MyBase.New(message, isDataError, innerException, parameterText)
        End Sub

        Public Sub New(cacheItemException As CacheItemException)
            MyBase.New(cacheItemException.Message, cacheItemException.IsDataError, cacheItemException.InnerException, cacheItemException.ParameterText)
            ' The base constructor sets UserErrorMessage to the message, so it is overwritten here
            ' to keep the source's separate user text; CacheItem is not carried over.
            Me.UserErrorMessage = cacheItemException.UserErrorMessage
        End Sub
    End Class
End Namespace
