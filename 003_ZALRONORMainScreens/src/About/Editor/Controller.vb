' Holds no behaviour; the constructor only receives the screen configuration.
Namespace About.Editor
  Public Class Controller

    Public Sub New(config As Configuration)
      With config
      End With
    End Sub


  End Class
End Namespace
