' Handles the user actions of the remote-server list screen: opening the editor dialog to add or
' edit a server, deciding when the grid must be reloaded, and turning row double-clicks into
' edits. Every handler reaches controls and data through the Configuration given at construction.
' After an editor dialog closes, the handler calls Configuration.Refresh, which calls back into
' RefreshGrids_GridTab when the Grid tab is selected. Controller attaches these handlers to the
' control events.
Namespace RemoteServer.List

    Public Class BusinessLogic

        Private ReadOnly _cfg As Configuration

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        Public Sub ADDREMOTESERVERBUTTON_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                ' The editor gets empty spawn parameters with no RemoteServerID, so it opens for a
                ' new server; the list is refreshed on any result except Cancel, and also after a
                ' Cancel when the result reports HasRowVersionValidation.
                Dim result = My.Forms.MainForm.OpenDialog(GetType(ZALRONOR.Main.Screens.RemoteServer.Editor.Configuration), New ZALRONOR.Main.Screens.RemoteServer.Editor.SpawnParameters())
                If result.Result <> Windows.Forms.DialogResult.Cancel OrElse result.HasRowVersionValidation Then
                    _cfg.Refresh()
                End If
            End With
        End Sub

        Public Sub KeyDown(e As KeyEventArgs)
            With _cfg
                If e.KeyCode = Keys.F11 Then
                Else
                    If e.Alt And e.KeyCode = Keys.C Then
                        Exit Sub
                    End If
                End If
            End With
        End Sub

        Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)

            ' The grid is initialised lazily, the first time its tab is refreshed.
            If Not _cfg.Fields.Grid.IsInitialised Then
                _cfg.Fields.Grid.Initialise()
            End If

            ' The reload is skipped only when the screen is fully initialised, the grid is not
            ' dirty and the cached data is valid; ShowScreen sets IsInitialised only after its own
            ' Refresh, so the first display always reloads.
            If _cfg.IsInitialised AndAlso Not _cfg.Fields.Grid.IsDirty AndAlso Grid_DATA.IsValid() Then
                Exit Sub
            End If

            _cfg.DataBinder.Refresh_Grid()
        End Sub
        Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As RalnoRo.WinForms.Controls.Grids.GridRow)
            With _cfg.Fields
                Select Case buttonName
                    Case "GRID_EDITREMOTESERVERBUTTON"
                        ' A row without a RemoteServerID, such as an error row inserted without an
                        ' ID by DataBinder, cannot be opened, so the click is ignored.
                        If row.Value(Fields.Grid_Columns.RemoteServerID) Is Nothing Then
                            Exit Sub
                        End If
                        ' Passing the row's ID in SpawnParameters opens the editor on that
                        ' existing server, and the same refresh rule as for adding applies
                        ' afterwards.
                        Dim result = My.Forms.MainForm.OpenDialog(GetType(ZALRONOR.Main.Screens.RemoteServer.Editor.Configuration), New ZALRONOR.Main.Screens.RemoteServer.Editor.SpawnParameters() With {
                            .RemoteServerID = row.Value(Fields.Grid_Columns.RemoteServerID)
                        })
                        If result.Result <> Windows.Forms.DialogResult.Cancel OrElse result.HasRowVersionValidation Then
                            _cfg.Refresh()
                        End If
                End Select
            End With
        End Sub

        Friend Sub Grid_RowDoubleClick(sender As System.Object, row As RalnoRo.WinForms.Controls.Grids.GridRow)

            With _cfg.Fields
                ' A double-click edits only when the edit button has Write permission, or has
                ' ReadOnly permission and is neither a data action nor modal; it goes through
                ' Grid_ButtonClick so the missing-ID check and refresh rule still hold.
                If Fields.Grid_Columns.EditRemoteServerButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Write OrElse (Fields.Grid_Columns.EditRemoteServerButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly AndAlso Not Fields.Grid_Columns.EditRemoteServerButton.IsDataAction AndAlso Not Fields.Grid_Columns.EditRemoteServerButton.ControlPermissions.IsModal) Then
                    Grid_ButtonClick(sender, "GRID_EDITREMOTESERVERBUTTON", row)
                End If
            End With
        End Sub

    End Class

End Namespace
