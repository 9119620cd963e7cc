' Loads the login fields and tracks whether they have been edited since the last load. Before the
' screen is initialised, RefreshControls empties all five boxes and fills the database, server and
' user names from the spawn parameters. On later calls it only clears the dirty flag. Events are
' suppressed during loading, so the TextChanged handlers wired by the Controller do not react to
' it.
#Region " Imports "

Imports ZALRONOR.Common.Cache
Imports ZALRONOR.Common.Constants
Imports RalnoRo.Common.Constants
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Settings

#End Region

Namespace Login_Full.Editor

  Public Class DataBinder

#Region " Declarations "

    Private ReadOnly _cfg As Configuration

    Public Property IsDirty() As Boolean

#End Region

    Public Sub New(ByVal configuration As Configuration)
      Me._cfg = configuration
    End Sub

#Region " RefreshControls "

    Public Sub RefreshControls()

      With Me._cfg.Fields

        ' Suppress Events
        WFSV.IsSuppressEvents = True

        ' Set Control Properties
        If Not _cfg.IsInitialised Then
          .DatabaseNameTextBox.Value = Nothing
          .PasswordNameTextBox.Value = Nothing
          .ServerNameTextBox.Value = Nothing
          .UserNameTextBox.Value = Nothing
          .VersionTextBox.Value = Nothing
        End If


        ' Other Control Properties
        If Not _cfg.IsInitialised Then .DatabaseNameTextBox.Value = _cfg.SpawnParameters.DatabaseName
        If Not _cfg.IsInitialised Then .ServerNameTextBox.Value = _cfg.SpawnParameters.ServerName
        If Not _cfg.IsInitialised Then .UserNameTextBox.Value = _cfg.SpawnParameters.UserName

        ' Enable Events
        WFSV.IsSuppressEvents = False

        ' Set Dirty Flag
        Me.IsDirty = False

      End With

    End Sub

#End Region

#Region " SynchroniseControlsBoundToClass "

    ''' <summary>
    ''' A field was edited: the screen is dirty, and Save follows the fields' values.
    ''' </summary>
    Public Sub SynchroniseControlsBoundToClass()
      Me.IsDirty = True
      _cfg.BusinessLogic.Main_RefreshControlPermissions(UserInteractionType.FieldBoundSelfControlledValidation)
    End Sub

#End Region

#Region " SetControlInitialValues "

    Public Sub SetControlInitialValues()

    End Sub

#End Region

  End Class

End Namespace
