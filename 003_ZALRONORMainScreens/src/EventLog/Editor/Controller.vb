' Takes the Configuration in its constructor but keeps no reference to it and adds no behaviour or
' state to the screen.
Imports ZALRONOR.Common
Imports ZALRONOR.Common.DAL
Imports ZALRONOR.Common.DAL.Silos
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Common
Imports RalnoRo.WinForms.Common.Models
Imports RalnoRo.WinForms.Common.Extensions
Imports RalnoRo.WinForms.Base

Namespace EventLog.Editor
Public Class Controller

  Public Sub New(config As Screens.EventLog.Editor.Configuration)
    With config

    End With
  End Sub

End Class
End Namespace
