' Holds action-filter field names as strings, each equal to its member name.
Namespace Silos.ActionFilter
Public Module Fields
    Public ACTIONFILTERID As String = "ACTIONFILTERID"
    Public ACTIONFILTERNAME As String = "ACTIONFILTERNAME"
End Module
End Namespace
