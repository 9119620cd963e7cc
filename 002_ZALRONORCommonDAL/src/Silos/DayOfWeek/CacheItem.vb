' Extends the framework CacheItem for this procedure. Each read of SQLParameters creates an empty
' list, and LinqParameters copies it into a further new list, so callers never share one.
Imports ZALRONOR.Common.DAL.Framework
Imports Newtonsoft.Json

Namespace Silos.DayOfWeek
Public Class CacheItem
   Inherits DAL.Framework.CacheItem

   'basic, set the sql and linq properties
   Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
      Get
         Dim sqlParams As New List(Of SqlClient.SqlParameter)

         Return sqlParams
      End Get
   End Property

   Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
      Get
         Dim linqParams As New List(Of SqlClient.SqlParameter)
         linqParams.AddRange(SQLParameters)
         Return linqParams
      End Get
   End Property

End Class
End Namespace
