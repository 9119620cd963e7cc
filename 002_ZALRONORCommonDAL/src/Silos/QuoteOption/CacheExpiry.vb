Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.Helpers
Namespace Silos.QuoteOption
    ''' <summary>
    ''' Clears the cached item lists of six RENNONOR.DataLayer quote classes; both shared subs take
    ''' no arguments and clear the same six lists in the same order.
    ''' </summary>
    Public Class CacheExpiry
        '''<summary>
        ''' Expire any related Cache Objects
        ''' </summary>
        Public Shared Sub ExpireSaveRelatedCache()
            ' Each list is emptied outright rather than having single entries removed, so cached
            ' items for every quote are dropped, not only the changed one.
            RENNONOR.DataLayer.Quote.CacheItemList.Clear()
            RENNONOR.DataLayer.Quote_Editor.CacheItemList.Clear()
            RENNONOR.DataLayer.Quote_List.CacheItemList.Clear()
            RENNONOR.DataLayer.Quote_Report.CacheItemList.Clear()
            RENNONOR.DataLayer.Quote_Search.CacheItemList.Clear()
            RENNONOR.DataLayer.QuoteOption.CacheItemList.Clear()
        End Sub

        '''<summary>
        ''' Expire any related Cache Objects
        ''' </summary>
        Public Shared Sub ExpireDeleteRelatedCache()
            ' Clears the same six lists as the save path, so the two subs stay alike only if a new
            ' list is added to both.
            RENNONOR.DataLayer.Quote.CacheItemList.Clear()
            RENNONOR.DataLayer.Quote_Editor.CacheItemList.Clear()
            RENNONOR.DataLayer.Quote_List.CacheItemList.Clear()
            RENNONOR.DataLayer.Quote_Report.CacheItemList.Clear()
            RENNONOR.DataLayer.Quote_Search.CacheItemList.Clear()
            RENNONOR.DataLayer.QuoteOption.CacheItemList.Clear()
        End Sub
    End Class
End Namespace
