' Declares a CacheExpiry class for DBScheduleJob with no members.
Namespace Silos.DBScheduleJob

Public Class CacheExpiry

End Class

End Namespace
