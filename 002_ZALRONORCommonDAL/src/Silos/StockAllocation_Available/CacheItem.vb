' Cache entry for this silo. It adds the RowID key to the framework CacheItem and turns that key
' into the procedure's single RowID parameter.
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.Helpers

Namespace Silos.StockAllocation_Available

Public Class CacheItem
  Inherits DAL.Framework.CacheItem

  Public Sub New()
    MyBase.New()
  End Sub

  Public Sub New(RowID As Integer?)
    Me.RowID = RowID
  End Sub


  Public Property [RowID] As Integer?

  ''' <summary>
  ''' Built afresh on every read, so each command gets a new list.
  ''' </summary>
  Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
    Get
      Dim tmpSqlParams As New System.Collections.Generic.List(Of SqlClient.SqlParameter)
      tmpSqlParams.Add(CreateParameter("RowID", SqlDbType.Int, ParameterDirection.Input, [RowID]))
      Return tmpSqlParams
    End Get
  End Property

  ''' <summary>
  ''' Holds exactly what SQLParameters holds, with nothing extra.
  ''' </summary>
  Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
    Get
      Dim tmpLinqParams As New System.Collections.Generic.List(Of SqlClient.SqlParameter)
      tmpLinqParams.AddRange(SQLParameters)

      Return tmpLinqParams

    End Get
  End Property

End Class


End Namespace
