Imports ZALRONOR.Common
Imports ZALRONOR.Common.Helpers

Namespace ProductOption.Editor
	Friend Module SCREENDATA
		''' <summary>
		''' Gets or sets the cache item.
		''' </summary>
		''' <value>
		''' The cache item.
		''' </value>
		''' <remarks>
		''' Using <see cref="RENNONOR.CacheContext">Application Screen Cache</see>
		''' </remarks>
		Public Property CacheItem As DAL.Framework.CacheItem

		Public Function IsValid() As Boolean
			'First Check to see if cache has expired
			If CacheItem Is Nothing Then
				Return False
			End If
			' A missing or expired item (expiry at or before now) is dropped so the next check
			' fails at once. Or evaluates both sides.
			If Not RENNONOR.DataLayer.ProductOption.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= DateTime.Now Then
				CacheItem = Nothing
				Return False
			End If
			Return True
		End Function
	End Module
End Namespace
