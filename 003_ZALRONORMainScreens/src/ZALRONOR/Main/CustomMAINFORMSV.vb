Imports ZALRONOR.Main.Models

Namespace Global.ZALRONOR.Main

    Public Module CustomMAINFORMSV

        ''' <summary>
        ''' Sets this program's values of MAINFORMSV. No instance is configured, so the start goes
        ''' straight to the full login.
        ''' </summary>
        Public Sub InitialiseMAINFORMSV()
            MAINFORMSV.ApplicationColor = Color.FromArgb(31, 57, 94)
            MAINFORMSV.ForeColor = Color.White
            MAINFORMSV.AppInstances = New List(Of AppInstance)
        End Sub

    End Module

End Namespace
