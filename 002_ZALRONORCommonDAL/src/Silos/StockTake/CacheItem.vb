' Cache entry for a single stock-take read, adding the StocktakeID filter to the shared framework
' cache item. The API builds one per request, matches cached entries on StocktakeID, and reads
' SQLParameters to pass that id to the stored procedure.
Namespace Silos.StockTake
Public Class CacheItem
  Inherits ZALRONOR.Common.DAL.Framework.CacheItem

#Region "Properties"

  Property StocktakeID As Integer?

#End Region

#Region "Parameters"

  ''' <summary>
  ''' Built afresh on each read, holding one Int input parameter whose value may be Nothing.
  ''' </summary>
  Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
    Get
      Dim output As New List(Of SqlClient.SqlParameter)
      output.Add(Helpers.ParameterHelper.CreateParameter("StocktakeID", SqlDbType.Int, ParameterDirection.Input, StocktakeID))
      Return output
    End Get
  End Property

  Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
    Get
      Dim output As New List(Of SqlClient.SqlParameter)
      output.AddRange(SQLParameters)
      Return output
    End Get
  End Property

#End Region

  Public Sub New()
  End Sub

  Public Sub New(ByVal StocktakeID As Integer?)
    Me.StocktakeID = StocktakeID
  End Sub

End Class
End Namespace
