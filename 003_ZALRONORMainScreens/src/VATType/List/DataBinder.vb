' Loads VAT type rows into the grid and writes grid edits back through RENNONOR.DataLayer.VATType.
' Refresh_Grid fetches the table into Grid_DATA.CacheItem and adds bookkeeping columns. It then
' merges in any rows that a failed save left in Grid.ErrorData before giving the table to the
' grid. Grid_Save deletes flagged rows first and then saves changed rows, copying each failed row,
' with its message, into Grid.ErrorData. A later Refresh_Grid therefore shows those failed rows
' with their errors in place of the freshly fetched values.
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Helpers
Imports silos = ZALRONOR.Common.DAL.Silos

Namespace VATType.List
Public Class DataBinder
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' This flag is separate from Grid.IsDirty. In the code shown, only Configuration's abort path
    ''' sets it.
    ''' </summary>
    Public Property IsDirty As Boolean = False

    Public Sub New(configuration As Configuration)
        _cfg = configuration
    End Sub

    Public Sub Refresh_Grid()
        With _cfg.Fields
            ' The result is kept in Grid_DATA.CacheItem. Configuration.ShowScreen clears this
            ' cache before refreshing.
            Grid_DATA.CacheItem = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.VATType.Get(False)

            ' A failed fetch raises a ScreenDataException built from the result.
            ' Configuration.Refresh catches it and aborts the screen.
            If Not Grid_DATA.CacheItem.Success Then
                Throw New ZALRONOR.Common.Structures.ScreenDataException(Grid_DATA.CacheItem)
            End If

            ' The runtime permission is set here but only takes effect through ApplyPermissionType
            ' after the grid is reloaded.
            .Grid.ControlPermissions.RuntimePermissionType = PermissionType.All
            Dim gridData = Grid_DATA.CacheItem.Data
            ' Each default applies to every fetched row: valid, not deleted, unchanged, no error
            ' flag and empty error text. DataColumnCollection.Add throws if a column with the same
            ' name already exists.
            gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
            gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

            'Error processing
            If .Grid.ErrorData IsNot Nothing Then
                ' Collects a description of each error row whose original row is missing from the
                ' freshly fetched data.
                Dim unrefreshableErrorKeys As New List(Of String)
                For Each errorRow As DataRow In .Grid.ErrorData.Rows
                    ' An error row with a VAT type ID is an existing record. An error row with a
                    ' null ID is a new row that was never saved, and it is inserted at the top of
                    ' the grid.
                    Dim vatTypeID = errorRow.Field(Of Integer?)(Fields.Grid_Columns.VATTypeID.ColumnName)
                    If vatTypeID IsNot Nothing Then 'key fields
                        ' Matches the error row by ID against the fresh rows. On a match,
                        ' ItemArray replaces every value in that row, including its flags and
                        ' error text, with the failed row's values.
                        Dim oldRow = From row As DataRow In gridData.Rows Where row.Field(Of Integer?)(Fields.Grid_Columns.VATTypeID.ColumnName) = vatTypeID Select row

                        If Not oldRow.Any() Then
                            'Original grid row was deleted
                            unrefreshableErrorKeys.Add(String.Format("{0}: {1}{2}", Fields.Grid_Columns.VATTypeID.ColumnName, vatTypeID, ControlChars.NewLine & errorRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)))
                        Else
                            'Update the processed row
                            gridData.Rows(gridData.Rows.IndexOf(oldRow(0))).ItemArray = errorRow.ItemArray
                        End If
                    Else
                        'Insert the new rows
                        Dim newRow = gridData.NewRow()
                        ' Inserting at index 0 puts unsaved new rows that failed above all fetched
                        ' rows.
                        newRow.ItemArray = errorRow.ItemArray
                        gridData.Rows.InsertAt(newRow, 0)
                    End If
                Next
                If unrefreshableErrorKeys.Count > 0 Then
                    ' Each affected row is listed as the ID column name, a colon and the ID,
                    ' followed on a new line by its error text. For example, ID 12 with error "X"
                    ' appears as that name, ": 12", then "X" on the next line.
                    MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", ControlChars.NewLine & ControlChars.NewLine, ControlChars.NewLine & ControlChars.NewLine, String.Join(ControlChars.NewLine, unrefreshableErrorKeys.ToArray())), False)
                End If
                ' The error button column is shown only if at least one error row reached the
                ' grid. For example, 3 error rows with 1 unrefreshable gives 3 > 1, so it is
                ' shown. 2 rows with both missing gives 2 > 2, which is false, so it is hidden.
                If .Grid.ErrorData.Rows.Count > unrefreshableErrorKeys.Count Then
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.View
                Else
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.None
                End If

                ' While error rows are shown, inserting is disabled and the sort-order buttons are
                ' view-only. The grid also stays dirty, so the next save retries the failed rows.
                .Grid.IsInsertable = False
                Fields.Grid_Columns.COLUMN_SORTORDERUPBUTTON.ControlPermissions.ModalPermissionType = PermissionType.View
                Fields.Grid_Columns.COLUMN_SORTORDERDOWNBUTTON.ControlPermissions.ModalPermissionType = PermissionType.View
                .Grid.IsDirty = .Grid.ErrorData.Rows.Count > unrefreshableErrorKeys.Count
            Else
                ' Without pending errors, inserting and sort ordering are fully enabled and the
                ' grid starts clean.
                Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.None
                .Grid.IsInsertable = True
                Fields.Grid_Columns.COLUMN_SORTORDERUPBUTTON.ControlPermissions.ModalPermissionType = PermissionType.All
                Fields.Grid_Columns.COLUMN_SORTORDERDOWNBUTTON.ControlPermissions.ModalPermissionType = PermissionType.All
                .Grid.IsDirty = False
            End If

            'To refresh the grid with the original data.
            .Grid.ErrorData = Nothing

            ' ErrorData has already been cleared here, so the errors now exist only in the rows of
            ' gridData.
            .Grid.RefreshGrid(gridData)
            .Grid.ControlPermissions.ApplyPermissionType()
        End With
    End Sub

    ''' <summary>
    ''' Does nothing unless Grid.IsDirty is set. The result comes from Grid.IsSuccess after the
    ''' success and error counts have been reset and then updated for each row.
    ''' </summary>
    Public Function Grid_Save() As Boolean
        With _cfg.Fields
            If .Grid.IsDirty Then
                .Grid.ResetCounts()

                'SAVE
                For Each deletedRow In (From row As DataRow In .Grid.Data Where row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName).GetValueOrDefault() Select row)
                    ' Deletes are processed before saves, and each delete is keyed only by the
                    ' row's VAT type ID.
                    Dim r = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.VATType.Delete(deletedRow.Field(Of Integer?)(silos.VATType.Fields.VATTYPEID))

                    ' Only non-validation failures are logged. Every failure marks its row with
                    ' the user message and the error flag before the row is copied.
                    If Not r.Success Then
                        If r.IsNotValidation Then MainForm.LogScreenProcResultError(r)
                        deletedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, r.UserErrorMessage) 'Set the error
                        deletedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)

                        ' Clone copies only the table's structure, so ErrorData starts empty. It
                        ' is created on the first failure in either loop.
                        If .Grid.ErrorData Is Nothing Then
                            .Grid.ErrorData = .Grid.Data.Clone()
                        End If

                        .Grid.ErrorData.ImportRow(deletedRow)
                        .Grid.ErrorCount += 1
                    Else
                        .Grid.SuccessCount += 1
                    End If
                Next

                ' Rows that are both changed and deleted are skipped here, because the delete loop
                ' has already handled them.
                For Each changedRow In (From row As DataRow In .Grid.Data Where (row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName) And Not row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName)) Select row)
                    ' A null active flag is sent as False. For new rows, the VAT type ID passed
                    ' here can be null.
                    Dim r = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.VATType.Save(ISACTIVE:=changedRow.Field(Of Boolean?)(silos.VATType.Fields.ISACTIVE).GetValueOrDefault(), SORTORDER:=changedRow.Field(Of Integer?)(silos.VATType.Fields.SORTORDER), VATTYPEID:=changedRow.Field(Of Integer?)(silos.VATType.Fields.VATTYPEID), VATTYPENAME:=changedRow.Field(Of String)(silos.VATType.Fields.VATTYPENAME))

                    If Not r.Success Then
                        If r.IsNotValidation Then MainForm.LogScreenProcResultError(r)
                        changedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, r.UserErrorMessage) 'Set the error
                        changedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)

                        If .Grid.ErrorData Is Nothing Then
                            .Grid.ErrorData = .Grid.Data.Clone()
                        End If

                        .Grid.ErrorData.ImportRow(changedRow)
                        .Grid.ErrorCount += 1
                    Else
                        .Grid.SuccessCount += 1
                    End If
                Next
            End If

            ' Also returned when the grid was not dirty; nothing is saved in that case.
            Return .Grid.IsSuccess
        End With
    End Function
End Class
End Namespace
