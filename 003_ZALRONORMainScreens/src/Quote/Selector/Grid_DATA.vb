' Holds one module-wide cache entry for the quote selector's grid data and reports whether it can
' still be used. The entry is dropped once the data layer no longer has it or its expiry time has
' passed.
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Interfaces
Imports ZALRONOR.Common.Helpers

Namespace Quote.Selector
    Friend Module Grid_DATA
        '--------------------------------------------------------------------------------------------------------------
        '--------------------------------------------------------------------------------------------------------------
        Public Property CacheItem As CacheItem
        '--------------------------------------------------------------------------------------------------------------
        '--------------------------------------------------------------------------------------------------------------
        Public Function IsValid() As Boolean
            '--------------------------------------------------------------------------------------------------------------
            If Not CacheItem Is Nothing Then
                ' Or evaluates both checks, and an expiry equal to Date.Now already counts as
                ' expired. Once the entry is cleared, later calls return False straight away.
                If Not RENNONOR.DataLayer.Quote_Search.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
                    CacheItem = Nothing
                    Return False
                End If
                Return True
            Else
                Return False
            End If
        End Function
    End Module
End Namespace
