Imports ZALRONOR.Common.Helpers

Namespace Stocktake.Editor
    ''' <summary>
    ''' Cache handles of the add-stocktake dialog, shared between openings of the screen.
    ''' </summary>
    Friend Module SCREENDATA

        Public Property CacheItem As ZALRONOR.Common.DAL.Framework.CacheItem

        Public Property LocationIDComboBox_CACHEITEM As ZALRONOR.Common.DAL.Framework.CacheItem

        Public Property StocktakeTypeIDComboBox_CACHEITEM As ZALRONOR.Common.DAL.Framework.CacheItem

        ''' <summary>
        ''' False as soon as a combo list held here has left the data layer's cache or expired
        ''' (that handle is cleared), so Refresh reloads the controls.
        ''' </summary>
        Public Function IsValid() As Boolean

            If LocationIDComboBox_CACHEITEM IsNot Nothing Then
                If RENNONOR.DataLayer.Location_SimpleList.CacheExists(LocationIDComboBox_CACHEITEM.CacheItemID) = False OrElse LocationIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    LocationIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If StocktakeTypeIDComboBox_CACHEITEM IsNot Nothing Then
                If RENNONOR.DataLayer.StocktakeType.CacheExists(StocktakeTypeIDComboBox_CACHEITEM.CacheItemID) = False OrElse StocktakeTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    StocktakeTypeIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If

            Return True

        End Function

    End Module
End Namespace
