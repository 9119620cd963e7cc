Imports ZALRONOR.Common.DAL.Framework

Namespace Silos.DayOfWeek
''' <summary>
''' -Refreshes the cache for a call
''' -Do not modify as the file will be regenerated the next time Steptwo 1 is run and you will lose your modifications.  If you need custom hooks or logic in your CacheExpiry partial classes, please see the pattern in SuperStar
''' </summary>
Partial Public Class CacheExpiry

End Class
End Namespace
