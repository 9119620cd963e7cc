Imports System.Data.SqlClient
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Constants
Imports ZALRONOR.Common.DAL.Helpers

Namespace Silos.PurchaseOrder

    ''' <summary>
    ''' Why use this class?
    ''' 
    ''' 1. Contains property and parameter information so that we are not duplicating and recreating it.
    ''' 2. Covers all methods of constructing the cacheitem filter object (eg direct construction vs search).
    ''' 3. Part of an end to end type which includes parameters + defined filter object.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class CacheItem
        Inherits ZALRONOR.Common.DAL.Framework.CacheItem

#Region "Properties"

        ''' <summary>
        ''' Parameter on calling usp_GetPurchaseOrder
        ''' </summary>
        Public Property PurchaseOrderID As Integer?
        ''' <summary>
        ''' A list of the parameters to pass to SQL when the Stored Procedure is executed
        ''' </summary>
        ''' <returns>List(Of SQLParameter)</returns>
        ''' <remarks>Used for passing the parameters collection to the database</remarks>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                ' Parameter names must match those of usp_GetPurchaseOrder. A new list is built on
                ' every read.
                Dim p As New List(Of SqlParameter)

                p.Add(ParameterHelper.CreateParameter("PurchaseOrderID", SqlDbType.Int, ParameterDirection.Input, PurchaseOrderID))
                Return p
            End Get
        End Property

        ''' <summary>
        ''' A list of the parameters to pass to Linq when filtering from memory
        ''' </summary>
        ''' <returns>List(Of SQLParameter)</returns>
        ''' <remarks>Used for passing the parameters collection for caching</remarks>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get

                ' Same single parameter as SQLParameters, kept as a separate list for filtering
                ' cached data.
                Dim p As New List(Of SqlParameter)

                p.AddRange(SQLParameters)
                Return p
            End Get
        End Property

#End Region

#Region "Methods"

        ''' <summary>
        ''' Required so that the class can be serialized in memory, file or redis
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' PurchaseOrderID is the only key. Two items with the same ID, including both Nothing,
        ''' describe the same query.
        ''' </summary>
        Public Sub New(ByVal PurchaseOrderID As Integer?)
            Me.PurchaseOrderID = PurchaseOrderID
        End Sub

#End Region

    End Class

End Namespace
