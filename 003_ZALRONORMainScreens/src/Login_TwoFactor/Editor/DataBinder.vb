' Loads the combo box selection from the spawn parameters, and its IsDirty flag records whether
' the user has changed the selection since the last reload.
Imports ZALRONOR.Common
Imports ZALRONOR.Common.DAL
Imports ZALRONOR.Common.Structures
Imports RalnoRo.WinForms.Settings

Namespace Login_TwoFactor.Editor
Public Class DataBinder
    Private ReadOnly _cfg As Configuration

    Public Property IsDirty As Boolean = False

    Public Sub New(configuration As Configuration)
        _cfg = configuration
    End Sub
    ''' <summary>
    ''' Acts on the combo only while the screen is uninitialised: it clears the selection, then sets
    ''' the spawn parameter's ID while the shared WFSV.IsSuppressEvents flag is raised. Every call
    ''' clears IsDirty.
    ''' </summary>
    Public Sub RefreshControls()
        With _cfg.Fields
            WFSV.IsSuppressEvents = True


            'ComboBoxes
            If Not _cfg.IsInitialised Then .TwoFactorTypeIDComboBox.SelectedValue = Nothing
            If Not _cfg.IsInitialised Then .TwoFactorTypeIDComboBox.SelectedValue = _cfg.SpawnParameters.TwoFactorTypeID

            WFSV.IsSuppressEvents = False
            IsDirty = False
        End With
    End Sub

    Public Sub SetControlInitialValues()

    End Sub
End Class
End Namespace
