' Filter-panel validation that accepts any fields and always returns True.
Namespace DBUserRole.List

Module FILTER_PANEL_DATA

    Public Function IsValid(ByVal fields As Fields) As Boolean

        Return True

    End Function

End Module

End Namespace
