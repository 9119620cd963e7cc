' Loads the dialog's fields from the spawn parameters and tracks whether the user has edited
' anything. RefreshControls runs with events suppressed, so setting control values here does not
' fire the change handlers that mark the screen dirty. On a first load it clears every field and
' then copies values from SpawnParameters. Every call ends by clearing IsDirty.
Imports RalnoRo.WinForms.Settings

Namespace Login_TwoFactorValidate.Editor
    Public Class DataBinder

        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' BusinessLogic's edit handlers set this flag, and RefreshControls clears it.
        ''' </summary>
        Public Property IsDirty As Boolean = False

        Public Sub New(configuration As Configuration)
            _cfg = configuration
        End Sub

        Public Sub RefreshControls()

            With _cfg.Fields

                WFSV.IsSuppressEvents = True

                ' The whole load happens only before initialisation, so a later dirty refresh
                ' leaves the user's entered code untouched.
                If Not _cfg.IsInitialised Then

                    .CompositeUserName = Nothing
                    .IsAppSetupTextVisible = False
                    .MaskedEmailAddress = Nothing
                    .SecurityWebServiceURL = Nothing
                    .TwoFactorExpiryDays = Nothing
                    .TwoFactorTypeID = Nothing
                    .AccessCodeTextBox.Value = Nothing
                    .IsTrustDeviceCheckBox.IsChecked = False

                End If

                If Not _cfg.IsInitialised Then .CompositeUserName = _cfg.SpawnParameters.CompositeUserName
                If Not _cfg.IsInitialised Then .IsAppSetupTextVisible = _cfg.SpawnParameters.IsAppSetupTextVisible
                If Not _cfg.IsInitialised Then .MaskedEmailAddress = _cfg.SpawnParameters.MaskedEmailAddress
                If Not _cfg.IsInitialised Then .SecurityWebServiceURL = _cfg.SpawnParameters.SecurityWebServiceURL
                If Not _cfg.IsInitialised Then .TwoFactorExpiryDays = _cfg.SpawnParameters.TwoFactorExpiryDays
                If Not _cfg.IsInitialised Then .TwoFactorTypeID = _cfg.SpawnParameters.TwoFactorTypeID

                If Not _cfg.IsInitialised Then .IsTrustDeviceCheckBox.IsChecked = False

                WFSV.IsSuppressEvents = False
                Me.IsDirty = False

            End With
        End Sub

        Public Sub SetControlInitialValues()
        End Sub

    End Class
End Namespace
