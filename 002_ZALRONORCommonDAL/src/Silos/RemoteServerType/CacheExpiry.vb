' Declares an empty CacheExpiry class for the RemoteServerType silo, with no members.
Imports ZALRONOR.Common.DAL.Framework

Namespace Silos.RemoteServerType

Public Class CacheExpiry



End Class

End Namespace
