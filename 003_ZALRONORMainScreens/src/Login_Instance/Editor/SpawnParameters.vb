' Carries the values that another caller supplies when it opens the login screen. Setting
' AppInstance or UserName to a non-Nothing value switches HasSpawnCallValue on.
Imports RalnoRo.WinForms.Interfaces

Namespace Login_Instance.Editor
    Public Class SpawnParameters
        Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

        ''' <summary>
        ''' Indicates that this screen has been loaded with a call that has spawn parameter values
        ''' </summary>
        Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue


        Private _AppInstance As Integer? = Nothing
        Public Property AppInstance As Integer?
            Get
                Return _AppInstance
            End Get
            Set(value As Integer?)
                _AppInstance = value
                ' The flag only ever goes from False to True. Assigning Nothing later does not
                ' clear it, so once any value has been set it stays True.
                If value.HasValue Then HasSpawnCallValue = True
            End Set
        End Property


        Private _UserName As String = Nothing
        Public Property UserName As String
            Get
                Return _UserName
            End Get
            Set(value As String)
                _UserName = value
                ' Any non-Nothing string counts as a supplied value, just as HasValue does for
                ' AppInstance.
                If value IsNot Nothing Then HasSpawnCallValue = True
            End Set
        End Property

    End Class
End Namespace
