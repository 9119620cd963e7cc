' Exposes a public, reassignable module field holding the text "SERVEREDITION".
Namespace Silos.ServerEdition
Public Module Fields
	Public SERVEREDITION As String = "SERVEREDITION"
End Module
End Namespace
