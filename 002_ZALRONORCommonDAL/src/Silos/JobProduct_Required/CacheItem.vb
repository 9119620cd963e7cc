' Carries the two optional IDs that key a JobProduct_Required request and match cached results in
' API.Get, along with the base cache metadata. SQLParameters turns them into procedure input
' parameters, and LinqParameters returns the same objects in a separate list.
Option Explicit On
Option Strict On

Imports System.Data.SqlClient
Imports ZALRONOR.Common.DAL.Helpers

Namespace Silos.JobProduct_Required

    Public Class CacheItem
        Inherits ZALRONOR.Common.DAL.Framework.CacheItem
#Region "     Public Properties     "

        Public Property ProductID As Nullable(Of Integer)
        Public Property ProductOptionID As Nullable(Of Integer)

        ''' <summary>
        ''' Builds new parameter objects on every access, so each command gets its own set.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Dim myList As New List(Of SqlParameter)
                myList.Add(ParameterHelper.CreateParameter("ProductID", SqlDbType.Int, ParameterDirection.Input, ProductID))
                myList.Add(ParameterHelper.CreateParameter("ProductOptionID", SqlDbType.Int, ParameterDirection.Input, ProductOptionID))
                Return myList
            End Get
        End Property

        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim allParams As New List(Of SqlParameter)
                allParams.AddRange(SQLParameters)
                Return allParams
            End Get
        End Property

#End Region

        Public Sub New()
        End Sub

#Region "     New     "

        ''' <summary>
        ''' API.Get uses this to build the request item from its arguments.
        ''' </summary>
        Public Sub New(ProductID As Nullable(Of Integer), ProductOptionID As Nullable(Of Integer))
            Me.ProductID = ProductID
            Me.ProductOptionID = ProductOptionID
        End Sub

#End Region

    End Class

End Namespace
