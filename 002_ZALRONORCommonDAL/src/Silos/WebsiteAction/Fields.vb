' Holds the WebsiteAction column names, each set to its own name.
Namespace Silos.WebsiteAction
Public Module Fields

    Public ADDEDBYUSERDISPLAYNAME As String = "ADDEDBYUSERDISPLAYNAME"
    Public ADDEDDATETIME As String = "ADDEDDATETIME"
    Public ISWEBSITEOFFLINE As String = "ISWEBSITEOFFLINE"

End Module
End Namespace
