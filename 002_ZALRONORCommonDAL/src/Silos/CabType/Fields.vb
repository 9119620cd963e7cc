' Names of the columns read from CabType result rows.
Namespace Silos.CabType

  Public Module Fields

    Public CABTYPEID As String = "CABTYPEID"
    Public CABTYPENAME As String = "CABTYPENAME"
    Public ISACTIVE As String = "ISACTIVE"

  End Module

End Namespace
