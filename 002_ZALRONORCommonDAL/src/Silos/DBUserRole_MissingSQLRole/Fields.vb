' Holds the two field-name strings, SQLROLENAME and USERROLEID, as public module variables.
Namespace Silos.DBUserRole_MissingSQLRole
    Public Module Fields
        Public SQLROLENAME As String = "SQLROLENAME"
        Public USERROLEID As String = "USERROLEID"
    End Module
End Namespace
