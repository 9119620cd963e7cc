' Holds one cache entry shared by the whole editor; IsValid checks it and drops it once it is gone
' or expired.
Imports ZALRONOR.Common
Imports ZALRONOR.Common.RalnoRo.AppBaseCode.AppFunctions
Imports ZALRONOR.Common.ExtensionMethods
Imports ZALRONOR.Common.DataLayer.Data.MainDS.AppScreensTableAdapters
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Helpers.RENNONOR

Namespace Config.Editor
Friend Module SCREENDATA

#Region " Properties "

    Public Property CacheItem As CacheItem

#End Region

#Region " Methods "

  Public Function IsValid() As Boolean
    If CacheItem Is Nothing Then Return False
    ' An expiry equal to now already counts as expired, and both tests run because Or does not
    ' short-circuit.
    If Not RENNONOR.DataLayer.Config.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
      CacheItem = Nothing
      Return False
    End If
    Return True
  End Function
#End Region

End Module
End Namespace
