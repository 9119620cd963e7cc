' Declares an empty cache-expiry class for the hour-of-day cache.
Namespace Silos.HourOfDay
  Public Class CacheExpiry
  End Class
End Namespace
