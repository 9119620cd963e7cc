' Holds the result column names for two-factor types as public string fields.
Namespace Silos.TwoFactorType

    Public Module Fields
        Public TWOFACTORTYPEID As String = "TWOFACTORTYPEID"
        Public TWOFACTORTYPENAME As String = "TWOFACTORTYPENAME"

    End Module
End Namespace
