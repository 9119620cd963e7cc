' Holds string keys for one tab, one grid and two buttons; TAB_GRID and GRID share "Grid".
Namespace RemoteServer.List
Module Constants

    Public Const TAB_GRID As String = "Grid"

    Public Const GRID As String = "Grid"
    Public Const ADDREMOTESERVERBUTTON As String = "ADDREMOTESERVERBUTTON"
    Public Const GRID_EDITREMOTESERVERBUTTON As String = "GRID_EDITREMOTESERVERBUTTON"

End Module
End Namespace
