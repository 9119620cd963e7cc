' Holds two module-wide cache handles and decides whether the cached VAT rate data, and the VAT
' type data if present, can still be used.
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers

Namespace VATRate.List
Module Grid_DATA

    Public Property CacheItem As CacheItem
    Public Property VATTypeID_CACHEITEM As CacheItem

    Public Function IsValid() As Boolean

        If CacheItem Is Nothing Then

            Return False

        ElseIf Not RENNONOR.DataLayer.VATRate.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then

            ' Clearing the handle makes later calls return False at once, without asking the data
            ' layer again.
            CacheItem = Nothing
            Return False

        Else

            ' A missing VAT type handle does not invalidate the rates.
            If VATTypeID_CACHEITEM Is Nothing Then Return True

            If Not RENNONOR.DataLayer.VATType.CacheExists(VATTypeID_CACHEITEM.CacheItemID) Or VATTypeID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                VATTypeID_CACHEITEM = Nothing
                Return False
            Else
                Return True
            End If

        End If

    End Function

End Module
End Namespace
