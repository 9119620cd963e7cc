' Drives editing on the title list grid: keyboard shortcuts, reloading on tab entry, row
' validation, delete toggling, and save and cancel. It also manages the modal lock that disables
' the rest of the main form while changes are pending. Edits pass through Grid_GridChanged, which
' stamps each row's validity flag and then calls Grid_RefreshControlPermissions. That method
' derives Save and Cancel permissions from the dirty flags and Grid_IsValid, and only touches the
' main form when the dirty state flips. Save and Cancel end in a configuration refresh, while a
' failed save reloads the grid and reports per-row errors.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Layout.Views


Namespace Title.List

    Public Class BusinessLogic

#Region "Constructor"

        Private ReadOnly _cfg As Configuration

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

#End Region

#Region "Private Key"

        ''' <summary>
        ''' F12 and F11 only move focus to Save or Cancel while the Grid tab is selected. Alt+S and
        ''' Alt+C also run the matching click handler, but only when that button's current
        ''' permission is Enabled.
        ''' </summary>
        Public Sub KeyDown(ByVal e As KeyEventArgs)

            Dim config As Configuration = _cfg
            If e.KeyCode = Keys.F12 Then
                If config.Fields.Tabs.SelectedTab = "Grid" Then
                    _cfg.Fields.GridSaveButton.Select()
                End If
            Else
                If e.Alt And e.KeyCode = Keys.S Then
                    If config.Fields.GridSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                        If config.Fields.Tabs.SelectedTab = "Grid" Then
                            config.Fields.GridSaveButton.Select()
                            ' Sender and event arguments are passed as Nothing; the save handler
                            ' does not read them and re-checks the button permission itself.
                            config.BusinessLogic.GridSaveButton_Click(Nothing, Nothing)
                        End If
                    End If
                ElseIf e.KeyCode = Keys.F11 Then
                    If config.Fields.Tabs.SelectedTab = "Grid" Then
                        _cfg.Fields.GridCancelButton.Select()
                    End If
                ElseIf e.Alt And e.KeyCode = Keys.C Then
                    If config.Fields.GridCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                        If config.Fields.Tabs.SelectedTab = "Grid" Then
                            config.Fields.GridCancelButton.Select()
                            config.BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                    End If
                Else
                    config = Nothing
                End If
            End If
        End Sub

#End Region

#Region "Grid"

        ''' <summary>
        ''' Initialises the grid on first use, then reloads it unless the configuration is
        ''' initialised, the grid is not dirty and Grid_DATA reports valid. Reloading happens if any
        ''' one of those fails, including when the grid has edits.
        ''' </summary>
        Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)
            If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()
            If Not (_cfg.IsInitialised AndAlso Not _cfg.Fields.Grid.IsDirty) OrElse Not Grid_DATA.IsValid() Then
                _cfg.DataBinder.Refresh_Grid()
            End If

        End Sub

        Public Sub Grid_GridChanged(sender As Object, row As GridRow)
            If row IsNot Nothing Then
                ' Stores the row's validity in its COLUMN_ISVALID cell so Grid_IsValid can scan
                ' the data without rerunning the rule; a Nothing row skips this but still
                ' refreshes permissions.
                row.Value(Fields.Grid_Columns.COLUMN_ISVALID) = Grid_RowIsValid(row)
            End If
            Grid_RefreshControlPermissions(UserInteractionType.EditOrSelection, _cfg.Fields.Grid.Name)
        End Sub

        Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
            Dim screenFields As Fields = _cfg.Fields
            Select Case buttonName
                Case "GRID_DELETEBUTTON"

                    ' A row that is neither newly added nor carries a TitleID is refused.
                    ' Otherwise a row with no TitleID (Nothing or DBNull) is removed outright,
                    ' while a stored row only has its deleted flag toggled, so a second press
                    ' undeletes it.
                    If Not screenFields.Grid.CurrentRow(False).IsAdded AndAlso screenFields.Grid.CurrentRow(False).Value(Fields.Grid_Columns.TitleID) Is Nothing Then
                        MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database", False)
                        Exit Sub
                    Else
                        If screenFields.Grid.CurrentRow(False).Value(Fields.Grid_Columns.TitleID) Is Nothing OrElse screenFields.Grid.CurrentRow(False).Value(Fields.Grid_Columns.TitleID) Is DBNull.Value Then
                            screenFields.Grid.DeleteCurrentRow()
                        Else
                            screenFields.Grid.CurrentRow().Value(Fields.Grid_Columns.COLUMN_ISDELETED) = Not screenFields.Grid.CurrentRow.Value(Fields.Grid_Columns.COLUMN_ISDELETED)
                        End If

                    End If
                    screenFields.Grid.RepaintCurrentRow()
                    ' Marking the grid dirty makes the permission refresh below treat the screen
                    ' as modal, enabling Cancel.
                    screenFields.Grid.IsDirty = True

                    Grid_GridChanged(screenFields.Grid, screenFields.Grid.CurrentRow())

            End Select

            screenFields = Nothing
        End Sub


        Friend Sub Grid_RowClick(sender As Object, column As GridColumn, row As GridRow)
            Dim screenFields As Fields = _cfg.Fields
            ' Clicking the error button column on a flagged row shows that row's stored error
            ' text, or a fallback message when the text is empty.
            If column.Equals(Fields.Grid_Columns.COLUMN_ERRORBUTTON) AndAlso row.Value(Fields.Grid_Columns.COLUMN_ERRORFLAG) Then
                If row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT) <> "" Then
                    MessageBoxHelper.ShowOK(row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT), False)
                Else
                    MessageBoxHelper.ShowOK("The error message could not be retrieved", False)
                End If
            End If
            screenFields = Nothing
        End Sub

        ''' <summary>
        ''' Modal state last applied to the main form; starts False, so the first refresh that finds
        ''' unsaved changes locks the other windows and menus.
        ''' </summary>
        Dim m_modalMode As Boolean
        Public Sub Grid_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)

            Dim on_Off = True ' This is to avoid a margin of error with permissions when an update is being done when saving; when permissions are switched on, the control is still disabled

            Dim screenFields As Fields = _cfg.Fields
            ' Modal whenever either the data binder or the grid holds unsaved changes. Example:
            ' editing one cell sets the grid dirty, IsModal becomes True and differs from
            ' m_modalMode (False), so other windows are whitewashed and both menus disabled once.
            Dim IsModal = _cfg.DataBinder.IsDirty Or _cfg.Fields.Grid.IsDirty
            Dim isValid = on_Off And Grid_IsValid()

            If IsModal <> m_modalMode Then
                m_modalMode = IsModal

                Base.App.MainForm.IsModal = IsModal

                Dim winPermissionType As PermissionType
                Dim SubWinPermissionType As PermissionType

                If IsModal Then
                    winPermissionType = PermissionType.DisabledWithWhitewash
                    SubWinPermissionType = PermissionType.DisabledNoWhitewash
                Else
                    winPermissionType = PermissionType.Enabled
                    SubWinPermissionType = PermissionType.Enabled
                End If

                Base.App.MainForm.SetNonActiveWindows(winPermissionType, SubWinPermissionType)

                Base.App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = winPermissionType

                Base.App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = winPermissionType

            End If


            ' Save is enabled only while modal and valid; Cancel is enabled whenever modal, so an
            ' invalid edit can still be abandoned.
            If IsModal AndAlso isValid Then
                screenFields.GridSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
                screenFields.GridSaveButton.ControlPermissions.ModalPermissionType = PermissionType.DisabledNoWhitewash
            End If

            If IsModal Then
                screenFields.GridCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
                screenFields.GridCancelButton.ControlPermissions.ModalPermissionType = PermissionType.DisabledNoWhitewash
            End If

            screenFields.Grid.ApplyPermissionType()

            screenFields = Nothing
        End Sub

        Public Function Grid_IsValid() As Boolean
            Dim screenFields As Fields = _cfg.Fields

            '' if grid is disabled, then it should be valid
            If screenFields.Grid.ControlPermissions.CurrentPermissionType = PermissionType.DisabledNoWhitewash OrElse screenFields.Grid.Data Is Nothing Then
                Return True
            Else

                ' Collects rows whose IsValid flag is False; a row with no flag yet yields Nothing
                ' in the Where clause and is not counted as invalid.
                Dim rows = From row In screenFields.Grid.Data
                           Where Not row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName)
                           Select row

                '' if no row is invalid and the current row is new, the grid is valid if that row is valid
                If Not rows.Any AndAlso screenFields.Grid.IsDirty AndAlso screenFields.Grid.IsCurrentRowNew Then
                    ' A new current row may not have been stamped yet, so its validity is computed
                    ' directly instead of read from the flag.
                    Return Grid_RowIsValid(screenFields.Grid.CurrentRow(True))
                Else
                    '' grid is valid if you have no invalid rows
                    Return Not rows.Any
                End If
            End If

        End Function

        ''' <summary>
        ''' Rows flagged deleted pass regardless of content; any other row needs a TitleName value,
        ''' read through ValidationValue.
        ''' </summary>
        Public Function Grid_RowIsValid(row As GridRow) As Boolean
            Dim screenFields As Fields = _cfg.Fields
            If row.ValidationValue(Fields.Grid_Columns.COLUMN_ISDELETED) Then
                Return True
            ElseIf row.ValidationValue(Fields.Grid_Columns.TitleName) Is Nothing Then
                Return False
            End If
            Return True
        End Function


        ''' <summary>
        ''' Exits unless Save is currently Enabled, which also guards the Alt+S path. A successful
        ''' save refreshes the whole configuration; a failed one reloads the grid and shows the
        ''' message, e.g. two failed rows give "2 record(s) could not be saved...".
        ''' </summary>
        Sub GridSaveButton_Click(sender As Object, e As EventArgs)
            Dim gridIsValid As Boolean = True
            Dim saveSuccess = True
            Dim isPartialSave = False
            Dim screenFields As Fields = _cfg.Fields

            If Not screenFields.GridSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                Exit Sub
            End If

            If gridIsValid Then
                If saveSuccess Then saveSuccess = _cfg.DataBinder.Grid_Save()

                If screenFields.Grid.IsPartialSuccess Then
                    isPartialSave = True
                End If

                If screenFields.Grid.HasError Then
                    screenFields.Grid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", screenFields.Grid.ErrorCount)
                Else
                    screenFields.Grid.SaveErrorMessage = Nothing
                End If
            End If

            If gridIsValid And saveSuccess Then
                _cfg.Refresh()
            Else
                If gridIsValid Then
                    _cfg.DataBinder.Refresh_Grid()
                    If screenFields.Grid.HasError Then
                        MessageBoxHelper.ShowOK(screenFields.Grid.SaveErrorMessage, False)
                    End If
                End If
            End If

            screenFields = Nothing
        End Sub

        Sub CancelButton_Click(sender As Object, e As EventArgs)
            Dim screenFields As Fields = _cfg.Fields

            ' Cancel performs the same configuration refresh that ends a successful save.
            _cfg.Refresh()

            screenFields = Nothing
        End Sub

        Friend Sub Grid_Leave(sender As Object, e As EventArgs)
            Dim screenFields As Fields = _cfg.Fields
            ' When the grid loses focus, a new current row that fails Grid_RowIsValid (no
            ' TitleName) is removed so it is not left in the data.
            If screenFields.Grid.CurrentRow IsNot Nothing AndAlso screenFields.Grid.CurrentRow.IsNewRow AndAlso Not Grid_RowIsValid(screenFields.Grid.CurrentRow(True)) Then
                screenFields.Grid.DeleteCurrentRow()
            End If
            screenFields = Nothing
        End Sub

#End Region


    End Class

End Namespace
