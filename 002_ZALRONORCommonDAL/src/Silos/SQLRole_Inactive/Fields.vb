' Exposes one string field, SQLROLENAME, whose value matches its own name.
Namespace Silos.SQLRole_Inactive
Public Module Fields

    '' SQLRole_Inactive
    Public SQLROLENAME As String = "SQLROLENAME"


End Module
End Namespace
