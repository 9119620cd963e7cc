' Holds one shared cache handle for the quote list grid; IsValid returns False and clears it when
' its cached data is gone or expired.
Option Infer On

Imports ZALRONOR.Common
Imports ZALRONOR.Common.Helpers

Namespace Quote.List
	Friend Module Grid_DATA

		Public Property CacheItem As DAL.Framework.CacheItem

		Public Function IsValid() As Boolean

			If CacheItem Is Nothing Then Return False

			If Not RENNONOR.DataLayer.Quote_List.CacheExists(CacheItem.CacheItemID) Or DateTime.Now >= CacheItem.ExpiryDateTime Then
				CacheItem = Nothing
				Return False
			End If

			Return True

		End Function

	End Module
End Namespace
