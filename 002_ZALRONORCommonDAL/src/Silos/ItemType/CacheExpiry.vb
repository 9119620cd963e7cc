' Clears cached query results after ItemType writes, so the next ItemType Get queries the database
' again. Both routines empty the same six lists, reached through RENNONOR.DataLayer: ItemType,
' JobItem, JobItem_Report, QuoteItem, QuoteItem_Report and Timesheet. API.Save and API.Delete call
' them in their Finally blocks, so the clearing happens even when the procedure fails.
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.Helpers

Namespace Silos.ItemType
    Public Class CacheExpiry

        Public Shared Sub ExpireSaveRelatedCache()
            RENNONOR.DataLayer.ItemType.CacheItemList.Clear()
            RENNONOR.DataLayer.JobItem.CacheItemList.Clear()
            RENNONOR.DataLayer.JobItem_Report.CacheItemList.Clear()
            RENNONOR.DataLayer.QuoteItem.CacheItemList.Clear()
            RENNONOR.DataLayer.QuoteItem_Report.CacheItemList.Clear()
            RENNONOR.DataLayer.Timesheet.CacheItemList.Clear()
        End Sub

        Public Shared Sub ExpireDeleteRelatedCache()
            RENNONOR.DataLayer.ItemType.CacheItemList.Clear()
            RENNONOR.DataLayer.JobItem.CacheItemList.Clear()
            RENNONOR.DataLayer.JobItem_Report.CacheItemList.Clear()
            RENNONOR.DataLayer.QuoteItem.CacheItemList.Clear()
            RENNONOR.DataLayer.QuoteItem_Report.CacheItemList.Clear()
            RENNONOR.DataLayer.Timesheet.CacheItemList.Clear()
        End Sub
    End Class
End Namespace
