' Carries optional spawn arguments for the two-factor editor, exposing whether any value was
' supplied.
Namespace Login_TwoFactor.Editor
    Public Class SpawnParameters
        Implements RalnoRo.WinForms.Interfaces.ISpawnParameters
#Region " Public Properties"
        Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False
        Public Property TwoFactorTypeID As Integer?
            Get
                Return _TwoFactorTypeID
            End Get
            Set(ByVal value As Integer?)
                _TwoFactorTypeID = value
                ' Only a non-null value raises the flag; assigning Nothing later leaves
                ' HasSpawnCallValue unchanged, since nothing here resets it.
                If value IsNot Nothing Then HasSpawnCallValue = True
            End Set
        End Property
#End Region

        Private _TwoFactorTypeID As Integer?
    End Class
End Namespace
