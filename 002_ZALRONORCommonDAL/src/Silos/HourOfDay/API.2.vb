Namespace Silos.HourOfDay
End Namespace
