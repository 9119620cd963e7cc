' Tracks whether the login form has unsaved edits and loads its controls from the spawn
' parameters.
Imports RalnoRo.WinForms.Settings

Namespace Login_Instance.Editor

    Public Class DataBinder

        ' **** Fields

#Region " Private Fields "
        Private ReadOnly _cfg As Configuration
#End Region

        ' **** Properties
#Region " IsDirty "
        ''' <summary>
        ''' Set True by every BusinessLogic change handler and cleared at the end of
        ''' RefreshControls; Refresh refills the controls while it is True.
        ''' </summary>
        Public Property IsDirty() As Boolean = False
#End Region

        ' **** Constructors
#Region " New "
        Public Sub New(ByVal configuration As Configuration)
            _cfg = configuration
        End Sub
#End Region

        ' **** Refresh

#Region " RefreshControls "
        Public Sub RefreshControls()
            With _cfg.Fields


                WFSV.IsSuppressEvents = True


                ' Values are wiped and the user name and instance taken from SpawnParameters only
                ' before initialisation; afterwards a refresh leaves typed values alone.
                If Not _cfg.IsInitialised Then
                    .DatabaseName = Nothing
                    .IsFullLogin = False
                    .ServerName = Nothing

                    .PasswordNameTextBox.Value = Nothing
                    .UserNameTextBox.Value = Nothing
                    .VersionTextBox.Value = Nothing
                    .AppInstanceComboBox.SelectedValue = Nothing
                End If
                If Not _cfg.IsInitialised Then .UserNameTextBox.Value = _cfg.SpawnParameters.UserName
                If Not _cfg.IsInitialised Then .AppInstanceComboBox.SelectedValue = _cfg.SpawnParameters.AppInstance

                ' Copies server and database for whichever instance ended up selected.
                If .AppInstanceComboBox.SelectedValue.HasValue Then
                    _cfg.BusinessLogic.AppInstanceComboBox_SelectedValueChanged_Action()
                End If

                WFSV.IsSuppressEvents = False


                ' Cleared last, so changes made during the fill do not leave the screen dirty.
                IsDirty = False
            End With

        End Sub
#End Region


#Region " SetControlInitialValues "
        Public Sub SetControlInitialValues()

        End Sub
#End Region

    End Class

End Namespace
