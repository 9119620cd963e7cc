' Holds application-wide colour and instance-list properties in a module whose shared constructor
' calls CustomMAINFORMSV.InitialiseMAINFORMSV before any member is first used.
Imports ZALRONOR.Main.Screens
Imports RalnoRo.WinForms.Base
Imports ZALRONOR.Main.Models


Namespace Global.ZALRONOR.Main

    Public Module MAINFORMSV


        Sub New()
            CustomMAINFORMSV.InitialiseMAINFORMSV()
        End Sub

#Region "Properties"
        Public Property ApplicationColor As Color
        Public Property ForeColor As Color
        Public Property AppInstances As List(Of AppInstance)
#End Region

    End Module

End Namespace
