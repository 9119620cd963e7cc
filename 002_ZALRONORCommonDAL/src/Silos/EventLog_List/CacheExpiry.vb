' Declares an empty class in the EventLog_List namespace with no members.
Imports System.Collections.Concurrent

Namespace Silos.EventLog_List

Public Class CacheExpiry

End Class

End Namespace
