' Defines the cache key for ProductionList lookups. The key is a nullable ProductionListID, which
' the class turns into a one-entry SQL parameter list, and a module holds upper-case field name
' strings.
Imports System.Data.SqlClient
Imports ZALRONOR.Common.DAL.Helpers

Namespace Silos.ProductionList
  Public Class CacheItem
    Inherits ZALRONOR.Common.DAL.Framework.CacheItem
    Public Property ProductionListID As System.Nullable(Of Integer)
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
      Get
        Dim parameters As New List(Of SqlParameter)
        ' ProductionListID is passed even when it is Nothing, so this list always holds exactly
        ' one parameter.
        parameters.Add(ParameterHelper.CreateParameter("ProductionListID", SqlDbType.Int, ParameterDirection.Input, ProductionListID))
        Return parameters
      End Get
    End Property
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
      Get
        Dim parameters As New List(Of SqlParameter)
        ' Copies the SQL parameters into a new list, so each read returns a fresh list.
        parameters.AddRange(SQLParameters)
        Return parameters
      End Get
    End Property
    Public Sub New()
    End Sub
    Public Sub New(ByVal ProductionListID As System.Nullable(Of Integer))
      Me.ProductionListID = ProductionListID
    End Sub
  End Class

  Public Module Fields
    Public CLIENTID As String = "CLIENTID"
    Public ISUNCONFIRMED As String = "ISUNCONFIRMED"
    Public JOBID As String = "JOBID"
    Public PRODUCTIONLISTFULLNAME As String = "PRODUCTIONLISTFULLNAME"
    Public PRODUCTIONLISTID As String = "PRODUCTIONLISTID"
    Public PRODUCTIONLISTNO As String = "PRODUCTIONLISTNO"
  End Module
End Namespace
