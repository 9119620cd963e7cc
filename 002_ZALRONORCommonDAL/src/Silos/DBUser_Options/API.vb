' Holds this API's cache item list and name, plus a default indexed property reporting whether
' exactly one cached item has a given ID.
Imports FW = ZALRONOR.Common.DAL.Framework

Namespace Silos.DBUser_Options
	Partial Public Class API

		Friend Property CacheItemList As New Concurrent.BlockingCollection(Of FW.CacheItem)()
		Friend Property CacheName As String = "DBUser_Options"
		Default ReadOnly Property CacheExists(
																	ByVal id As Long
																  ) As Boolean
			Get
				' A duplicated ID returns False, the same as a missing one.
				Return CacheItemList.Where(Function(item As FW.CacheItem) item.CacheItemID = id).Count = 1
			End Get
		End Property

	End Class
End Namespace
