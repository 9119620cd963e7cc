' Public string fields holding column names, each spelling its own name.
Namespace Silos.DBMenuSection
Public Module Fields
   Public MENUSECTIONID As String = "MENUSECTIONID"
   Public MENUSECTIONNAME As String = "MENUSECTIONNAME"
   Public SORTORDER As String = "SORTORDER"
End Module
End Namespace
