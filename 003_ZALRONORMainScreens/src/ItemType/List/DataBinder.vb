' Loads the item type list into the editable grid and writes the user's deletions and edits back
' through the data layer. Refresh_Grid fetches fresh rows and adds bookkeeping columns. It then
' merges in rows that failed on the last save, so their values and error text reappear. Grid_Save
' sends deletes first, then saves, and copies each failed row into Grid.ErrorData. The two methods
' share Grid.ErrorData: a save followed by a refresh carries the failures across, and the refresh
' clears it once they are merged.
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Controls.Buttons
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.DAL.Silos
Imports ZALRONOR.Common.Structures
Imports ZALRONOR.Common.Helpers.Validation
Imports ZALRONOR.Main.Screens.Controls

Namespace ItemType.List
    Public Class DataBinder
        Private ReadOnly _cfg As Configuration
        Property IsDirty As Boolean = False

        Sub New(ByVal configuration As Configuration)
            _cfg = configuration
        End Sub

        Public Sub Refresh_Grid()
            With _cfg.Fields

                ' The fetch result is kept in the shared Grid_DATA.CacheItem, and a failed fetch
                ' throws before the grid is touched.
                Grid_DATA.CacheItem = RENNONOR.DataLayer.ItemType.Get(False)
                If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem)

                .Grid.ControlPermissions.RuntimePermissionType = PermissionType.IsVisible

                Dim data As DataTable = Grid_DATA.CacheItem.Data

                ' These columns must exist before the merge below, because ErrorData rows are
                ' copied by ItemArray position and ErrorData was cloned from a grid table that
                ' already had them. Fetched rows take the defaults: valid, not deleted, unchanged
                ' and without error.
                data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})

                data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                If .Grid.ErrorData IsNot Nothing Then
                    Dim errorIDs As List(Of String) = New List(Of String)
                    For Each dr As DataRow In .Grid.ErrorData.Rows
                        ' A row with no ID is a new row whose insert failed, so it has nothing to
                        ' match against.
                        Dim id = dr.Field(Of Integer?)(Fields.Grid_Columns.ItemTypeID.ColumnName)

                        If id.HasValue Then
                            Dim res = From row As DataRow In data.Rows
                                      Where row.Field(Of Integer?)(Fields.Grid_Columns.ItemTypeID.ColumnName) = id
                                      Select row

                            ' No match means the row was removed or changed elsewhere since the
                            ' save. Its ID and error text are collected for one message rather
                            ' than shown in the grid.
                            If (Not res.Any()) Then
                                errorIDs.Add(String.Format("{0}: {1}{2}", Fields.Grid_Columns.ItemTypeID.ColumnName, id, vbNewLine & dr.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)))
                                Continue For
                            End If

                            ' The fetched row is overwritten with the failed row's values, so the
                            ' user's edit and its error flag and text replace the stored values.
                            data.Rows(data.Rows.IndexOf(res(0))).ItemArray = dr.ItemArray
                        Else
                            Dim nr As DataRow = data.NewRow()
                            nr.ItemArray = dr.ItemArray
                            ' Unsaved new rows are put at the top so the failures are visible
                            ' first.
                            data.Rows.InsertAt(nr, 0)
                        End If
                    Next
                    If errorIDs.Count > 0 Then MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine & vbNewLine}Rows affected:{vbNewLine & vbNewLine}{String.Join(vbNewLine, errorIDs.ToArray())}")

                    ' For example, 3 error rows with 1 unmatched gives 3 > 1, so the error button
                    ' stays usable and the grid stays dirty. With 2 error rows and both unmatched,
                    ' nothing is shown, so the button is disabled and the grid is clean.
                    If .Grid.ErrorData.Rows.Count > errorIDs.Count Then
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.IsReadOnly
                    Else
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disabled
                    End If

                    ' While failed rows are displayed, inserting and reordering are blocked until
                    ' the errors are dealt with.
                    .Grid.IsInsertable = False
                    Fields.Grid_Columns.COLUMN_SORTORDERUPBUTTON.ControlPermissions.ModalPermissionType = PermissionType.IsReadOnly
                    Fields.Grid_Columns.COLUMN_SORTORDERDOWNBUTTON.ControlPermissions.ModalPermissionType = PermissionType.IsReadOnly

                    .Grid.IsDirty = .Grid.ErrorData.Rows.Count > errorIDs.Count
                Else
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disabled
                    .Grid.IsInsertable = True
                    Fields.Grid_Columns.COLUMN_SORTORDERUPBUTTON.ControlPermissions.ModalPermissionType = PermissionType.IsVisible
                    Fields.Grid_Columns.COLUMN_SORTORDERDOWNBUTTON.ControlPermissions.ModalPermissionType = PermissionType.IsVisible
                    .Grid.IsDirty = False
                End If

                ' Cleared so the next refresh does not merge the same failures again.
                .Grid.ErrorData = Nothing

                .Grid.RefreshGrid(data)
                ' Permissions are applied after the rows are bound, so they cover the new data and
                ' the settings chosen above.
                .Grid.ControlPermissions.ApplyPermissionType()

            End With
        End Sub

        Public Function Grid_Save() As Boolean

            Dim cfgFields = _cfg.Fields

            ' With nothing edited, no calls are made and the previous outcome is returned.
            If Not cfgFields.Grid.IsDirty Then Return cfgFields.Grid.IsSuccess

            cfgFields.Grid.ResetCounts()

            ' Deletes run before saves. A null delete flag counts as not deleted.
            For Each deletedRow As DataRow In From row In cfgFields.Grid.Data
                                              Where row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName).GetValueOrDefault
                                              Select row

                Dim delete = RENNONOR.DataLayer.ItemType.Delete(deletedRow.Field(Of Integer?)(Global.ZALRONOR.Common.DAL.Silos.ItemType.Fields.ITEMTYPEID))

                If Not delete.Success Then

                    ' Only non-validation failures are logged. Validation failures are just
                    ' reported on the row.
                    If delete.IsNotValidation Then
                        MainForm.LogScreenProcResultError(delete)
                    End If

                    deletedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, delete.UserErrorMessage)
                    deletedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)

                    If cfgFields.Grid.ErrorData Is Nothing Then
                        ' Clone copies the schema only, and ImportRow then copies each failed
                        ' row's values into it for the next Refresh_Grid.
                        cfgFields.Grid.ErrorData = cfgFields.Grid.Data.Clone()
                    End If
                    cfgFields.Grid.ErrorData.ImportRow(deletedRow)
                    cfgFields.Grid.ErrorCount += 1
                Else
                    cfgFields.Grid.SuccessCount += 1
                End If
            Next


            ' Rows already sent for deletion are excluded, so no row is both deleted and saved.
            For Each changedRow As DataRow In From row In cfgFields.Grid.Data
                                              Where row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName) _
                                              AndAlso Not row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName)
                                              Select row

                ' A null active flag is sent as False. New rows pass a null ID.
                Dim save = RENNONOR.DataLayer.ItemType.Save(changedRow.Field(Of Boolean?)(Global.ZALRONOR.Common.DAL.Silos.ItemType.Fields.ISACTIVE).GetValueOrDefault, changedRow.Field(Of Integer?)(Global.ZALRONOR.Common.DAL.Silos.ItemType.Fields.ITEMTYPEID), changedRow.Field(Of String)(Global.ZALRONOR.Common.DAL.Silos.ItemType.Fields.ITEMTYPENAME), changedRow.Field(Of Integer?)(Global.ZALRONOR.Common.DAL.Silos.ItemType.Fields.SORTORDER))

                If Not save.Success Then

                    If save.IsNotValidation Then
                        MainForm.LogScreenProcResultError(save)
                    End If

                    changedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, save.UserErrorMessage)
                    changedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)

                    If cfgFields.Grid.ErrorData Is Nothing Then
                        cfgFields.Grid.ErrorData = cfgFields.Grid.Data.Clone()
                    End If
                    cfgFields.Grid.ErrorData.ImportRow(changedRow)
                    cfgFields.Grid.ErrorCount += 1
                Else
                    cfgFields.Grid.SuccessCount += 1
                End If
            Next

            ' The result comes from the success and error counts built up by both loops.
            Return cfgFields.Grid.IsSuccess

        End Function

    End Class
End Namespace
