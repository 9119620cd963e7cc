Namespace Stock_Correction.Editor
''' <summary>
''' Module members are shared, so one CacheItem is held for the whole process.
''' </summary>
Module SCREENDATA
    Property CacheItem As ZALRONOR.Common.DAL.Framework.CacheItem = Nothing

    ''' <summary> 
    ''' A function to determine whether the stock cache item is valid. 
    ''' If not, then it will not exists, will be invalidated and the in-memory object will be removed.
    ''' </summary>
    Public Function IsValid() As Boolean
        ' local object
        If CacheItem Is Nothing Then
            Return False
        End If

        ' persisted object 
        If Not ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Movement_CurrentStock.CacheExists(CacheItem.CacheItemID) OrElse CacheItem.ExpiryDateTime <= DateTime.Now Then
            CacheItem = Nothing
            Return False
        End If

        ' Return True if we made it this far
        Return True
    End Function

End Module
End Namespace
