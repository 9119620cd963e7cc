Namespace Silos.ClientType

  ''' <summary>
  ''' Column names of the usp_GetClientType result. ApplyLinq reads ISACTIVE by this name.
  ''' </summary>
  Public Module Fields

    Public CLIENTTYPEID As String = "CLIENTTYPEID"
    Public CLIENTTYPENAME As String = "CLIENTTYPENAME"
    Public ISACTIVE As String = "ISACTIVE"

  End Module

End Namespace
