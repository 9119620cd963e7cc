Imports System.Collections.Concurrent
Imports ZALRONOR.Common.DAL.Framework
Namespace Silos.DBUser_ByUserName
''' <summary>
''' Has no members, so this namespace's expiry happens only inside API.Get.
''' </summary>
Public Class CacheExpiry

End Class
End Namespace
