Option Strict On
Option Explicit On
Option Infer On

Namespace DBUserPassword.Editor
	Module SCREENDATA
		''' <summary>
		''' Declared in a Module, so it is shared by every instance of this screen. LoadScreenData
		''' replaces it on each refresh.
		''' </summary>
		Public Property CacheItem As ZALRONOR.Common.DAL.Framework.CacheItem

		''' <summary>
		''' Returns True only if the item is set, still exists in the DBUser cache and has not
		''' expired. Otherwise it clears CacheItem.
		''' </summary>
		Public Function IsValid() As Boolean
			If CacheItem Is Nothing Then Return False
			If ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBUser.CacheExists(CacheItem.CacheItemID) = False OrElse CacheItem.ExpiryDateTime <= DateTime.Now Then
				CacheItem = Nothing
				Return False
			End If
			Return True
		End Function
	End Module
End Namespace
