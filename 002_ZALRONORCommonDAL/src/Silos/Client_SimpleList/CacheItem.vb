Imports ZALRONOR.Common.DAL.Framework
Imports System.Data.SqlClient

Namespace Silos.Client_SimpleList
    ''' <summary>
    ''' One simple client list result, keyed by IsActive alone.
    ''' </summary>
    Public Class CacheItem
        Inherits CacheItemBase

        Public Sub New()
        End Sub

        Public Sub New(ByVal IsActive As Boolean)
            Me.IsActive = IsActive
        End Sub

        Public Property IsActive As Boolean

        ''' <summary>
        ''' Always empty: the procedure is called with no parameters.
        ''' </summary>
        Public Overrides ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Dim parameters As List(Of SqlParameter) = New List(Of SqlParameter)
                Return parameters
            End Get
        End Property

        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim parameters As List(Of SqlParameter) = New List(Of SqlParameter)
                parameters.AddRange(Me.SQLParameters)
                Return parameters
            End Get
        End Property

        ''' <summary>
        ''' Copies cache identity and timing into a new item carrying the caller's IsActive, leaving
        ''' the cached item untouched.
        ''' </summary>
        Public Function ApplyLinq(ByVal IsActive As Boolean) As CacheItem
            Dim LResult As CacheItem = New CacheItem(Me.IsActive)
            LResult.IsActive = IsActive
            LResult.CacheItemID = Me.CacheItemID
            LResult.CacheExpiryMins = Me.CacheExpiryMins
            LResult.ExpiryDateTime = Me.ExpiryDateTime
            LResult.ProcName = Me.ProcName
            LResult.RootName = Me.RootName
            Return LResult
        End Function
    End Class
End Namespace
