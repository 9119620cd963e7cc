' Empties the in-memory caches for client, supplier and contact log data so later reads are not
' served from entries cached before a change. It also raises the menu-count refresh flag. The
' single shared method takes no input and clears each collection in turn.
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports System.Runtime.CompilerServices
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Constants
Imports ZALRONOR.Common.Helpers

Namespace Silos.ContactLog_Client
Public Class CacheExpiry
#Region " Constructors "
    Public Shared Sub ExpireSaveRelatedCache()

        RENNONOR.DataLayer.Client.CacheItemList.Clear()
        RENNONOR.DataLayer.Client_List.CacheItemList.Clear()
        RENNONOR.DataLayer.Client_SimpleList.CacheItemList.Clear()
        RENNONOR.DataLayer.ContactLog.CacheItemList.Clear() 'Single items only
        RENNONOR.DataLayer.ContactLog_ActionCount.CacheItemList.Clear()
        ' The menu-count refresh flag is raised right after the action-count cache is cleared, so
        ' both happen together on every call.
        RENNONOR.IsRefreshMenuCount = True
        RENNONOR.DataLayer.ContactLog_ActionList.CacheItemList.Clear()
        RENNONOR.DataLayer.Supplier.CacheItemList.Clear()
        RENNONOR.DataLayer.Supplier_List.CacheItemList.Clear()
        RENNONOR.DataLayer.Supplier_SimpleList.CacheItemList.Clear()
    End Sub
#End Region

End Class
End Namespace
