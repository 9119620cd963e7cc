' Holds module-wide cache handles for the editor's main data and its four combo box lists, shared
' by every caller in the project. IsValid requires the main handle, then checks each combo handle
' that is set by asking the matching data-layer list whether the cache entry still exists and
' comparing its expiry with the current time. Any stale handle is reset to Nothing before False is
' returned, so the caller sees it as missing and must load it again.
Imports System.Runtime.CompilerServices
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers

Namespace Stock_Add.Editor
    Friend Module SCREENDATA

        Public Property CacheItem As ZALRONOR.Common.DAL.Framework.CacheItem

        Public Property LocationIDComboBox_CACHEITEM As ZALRONOR.Common.DAL.Framework.CacheItem

        Public Property ProductTypeIDComboBox_CACHEITEM As ZALRONOR.Common.DAL.Framework.CacheItem

        Public Property StockLocationIDComboBox_CACHEITEM As ZALRONOR.Common.DAL.Framework.CacheItem

        Public Property ProductIDComboBox_CACHEITEM As ZALRONOR.Common.DAL.Framework.CacheItem


        Public Function IsValid() As Boolean

            If CacheItem Is Nothing Then Return False

            ' Expiry counts as reached when ExpiryDateTime equals Date.Now, not only after it.
            If RENNONOR.DataLayer.Movement_CurrentStock.CacheExists(CacheItem.CacheItemID) = False OrElse CacheItem.ExpiryDateTime <= Date.Now Then

                CacheItem = Nothing

                Return False

            End If

            ' A combo handle left at Nothing is not an error. The checks stop at the first stale
            ' handle, so any handle after it is cleared only on a later call.
            If LocationIDComboBox_CACHEITEM isnot Nothing Then
                If RENNONOR.DataLayer.Location_SimpleList.CacheExists(LocationIDComboBox_CACHEITEM.CacheItemID) = False OrElse LocationIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then

                    LocationIDComboBox_CACHEITEM = Nothing

                    Return False

                End If
            End If

            If ProductTypeIDComboBox_CACHEITEM isnot Nothing Then
                If RENNONOR.DataLayer.ProductType.CacheExists(ProductTypeIDComboBox_CACHEITEM.CacheItemID) = False OrElse ProductTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then

                    ProductTypeIDComboBox_CACHEITEM = Nothing

                    Return False

                End If
            End If

            If StockLocationIDComboBox_CACHEITEM isnot Nothing Then
                If RENNONOR.DataLayer.StockLocation.CacheExists(StockLocationIDComboBox_CACHEITEM.CacheItemID) = False OrElse StockLocationIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then

                    StockLocationIDComboBox_CACHEITEM = Nothing

                    Return False

                End If
            End If

            If ProductIDComboBox_CACHEITEM isnot Nothing Then
                If RENNONOR.DataLayer.Product_SimpleList.CacheExists(ProductIDComboBox_CACHEITEM.CacheItemID) = False OrElse ProductIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then

                    ProductIDComboBox_CACHEITEM = Nothing

                    Return False

                End If
            End If

            Return True

        End Function

    End Module
End Namespace
