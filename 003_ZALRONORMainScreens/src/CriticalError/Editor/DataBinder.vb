' Clears the notes box only before the screen is initialised, with WFSV.IsSuppressEvents set
' around the change, and resets IsDirty on every reload.
Imports RalnoRo.WinForms.Settings

Namespace CriticalError.Editor
Public Class DataBinder
    Private ReadOnly _cfg As Configuration
    Public Property IsDirty As Boolean = False

    Public Sub New(configuration As Configuration)
        _cfg = configuration
    End Sub

    Public Sub RefreshControls()

        With _cfg.Fields
            WFSV.IsSuppressEvents = True
            If Not _cfg.IsInitialised Then
                .NotesTextBox.Value = Nothing
            End If
            WFSV.IsSuppressEvents = False
            IsDirty = False
        End With
    End Sub

    Public Sub SetControlInitialValues()

    End Sub

End Class
End Namespace
