' Exposes the UPDATESCRIPT column name as a writable public field.
Namespace Silos.RemoteServer_UpdateScript

    Public Module Fields

        Public UPDATESCRIPT As String = "UPDATESCRIPT"

    End Module

End Namespace
