' Handles the job details folder-picker button, writing a chosen directory into the location field
' via the configuration given to the constructor.
Imports ZALRONOR.Common.Structures
Imports RalnoRo.WinForms

Namespace Job.Details
  Public Class CustomMethods
    Inherits Base.CustomMethods

    Private _cfg As Configuration

    Friend Sub New(ByVal config As Configuration)
      _cfg = config
    End Sub

#Region "REGION: Event Handlers"

    Friend Function Main_FileLocationSelectorButton_Click(sender As Object, e As EventArgs) As ICustomMethodResult
      With _cfg.Fields

        Dim selectedFolder As String = ShowFolderBrowserDialog("Please select the directory containing files for this job", .FileLocationTextBox.Value)
        ' An empty or Nothing path, as from a cancelled dialog, returns a cancel result and leaves
        ' the field and dirty flag unchanged.
        If String.IsNullOrEmpty(selectedFolder) Then Return New CustomMethodCancel
        .FileLocationTextBox.Value = selectedFolder
        _cfg.DataBinder.IsDirty = True
        _cfg.BusinessLogic.Main_RefreshControlPermissions()
      End With

      Return New CustomMethodSuccess
    End Function

#End Region

  End Class
End Namespace
