' Declares an empty public class in the DBUserRole_MissingSQLRole silo namespace.
Namespace Silos.DBUserRole_MissingSQLRole
Public Class CacheExpiry


End Class
End Namespace
