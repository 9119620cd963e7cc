' Declares an empty CacheExpiry class in the DBScheduler_List namespace with no members.
Imports ZALRONOR.Common.DAL.Framework

Namespace Silos.DBScheduler_List

Public Class CacheExpiry

End Class
End Namespace
