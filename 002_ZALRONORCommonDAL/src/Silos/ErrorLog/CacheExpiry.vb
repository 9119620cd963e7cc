Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.Helpers

Namespace Silos.ErrorLog

Public Class CacheExpiry

#Region " Public Methods "

    ''' <summary>
    ''' Method just wipes out all the Cache Items after a Save
    ''' </summary>
    ''' <remarks>
    ''' Called from:
    '''    1. API.Save Just an Wrapper method to clear all Cache Items
    ''' Calls: 
    '''    1. Extensions.Clear extension method of the ErrorLog CacheItemList
    ''' </remarks>
    Public Shared Sub ExpireSaveRelatedCache()

        ' Empties the whole shared ErrorLog list, since a new row could belong to any cached
        ' search.
        RENNONOR.DataLayer.ErrorLog.CacheItemList.Clear()

    End Sub

#End Region

End Class

End Namespace
