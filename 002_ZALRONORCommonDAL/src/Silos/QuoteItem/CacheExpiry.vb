' Clears the cached read results of the quote and quote-item silos after writes, so that their
' next Get calls reload from the database. Both methods clear the same seven caches: Quote,
' Quote_Editor, Quote_List, Quote_Report, Quote_Search, QuoteItem and QuoteItem_Report.
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.Helpers

Namespace Silos.QuoteItem

Public Class CacheExpiry

    ''' <summary>
    ''' QuoteItem.API.Save calls this in its Finally block, whatever the outcome of the save.
    ''' </summary>
    Public Shared Sub ExpireSaveRelatedCache()
        RENNONOR.DataLayer.Quote.CacheItemList.Clear()
        RENNONOR.DataLayer.Quote_Editor.CacheItemList.Clear()
        RENNONOR.DataLayer.Quote_List.CacheItemList.Clear()
        RENNONOR.DataLayer.Quote_Report.CacheItemList.Clear()
        RENNONOR.DataLayer.Quote_Search.CacheItemList.Clear()
        RENNONOR.DataLayer.QuoteItem.CacheItemList.Clear()
        RENNONOR.DataLayer.QuoteItem_Report.CacheItemList.Clear()
    End Sub

    Public Shared Sub ExpireDeleteRelatedCache()
        RENNONOR.DataLayer.Quote.CacheItemList.Clear()
        RENNONOR.DataLayer.Quote_Editor.CacheItemList.Clear()
        RENNONOR.DataLayer.Quote_List.CacheItemList.Clear()
        RENNONOR.DataLayer.Quote_Report.CacheItemList.Clear()
        RENNONOR.DataLayer.Quote_Search.CacheItemList.Clear()
        RENNONOR.DataLayer.QuoteItem.CacheItemList.Clear()
        RENNONOR.DataLayer.QuoteItem_Report.CacheItemList.Clear()
    End Sub

End Class

End Namespace
