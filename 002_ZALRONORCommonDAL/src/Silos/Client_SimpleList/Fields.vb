' Column names for reading Client_SimpleList rows, including the ISACTIVE filter column.
Namespace Silos.Client_SimpleList
Public Module Fields

    Public CLIENTID As String = "CLIENTID"
    Public CLIENTNAME As String = "CLIENTNAME"
    Public ISACTIVE As String = "ISACTIVE"

End Module
End Namespace
