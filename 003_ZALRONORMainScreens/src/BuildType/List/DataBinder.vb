' Loads build type records into a grid and writes the grid's pending deletes and edits back
' through the data layer. Refresh_Grid fetches the table, adds bookkeeping columns, and merges in
' any rows left in the grid's ErrorData so earlier failed edits reappear with their error text.
' Grid_Save sends a delete for each flagged row and a save for each changed row, copying every
' failed row into ErrorData. The two methods share state only through the configuration's
' Fields.Grid, so failures from a save appear on screen after the next refresh, which then clears
' ErrorData.
Imports ZALRONOR.Common.Helpers
Imports RalnoRo.WinForms.Helpers

Namespace BuildType.List
Public Class DataBinder

    Private ReadOnly _cfg As Configuration

    Public Property IsDirty As Boolean = False

    Public Sub New(configuration As Configuration)
        _cfg = configuration
    End Sub

    Public Sub Refresh_Grid()

        Dim screenFields As Fields = _cfg.Fields

        'attempt to get the data
        Grid_DATA.CacheItem = RENNONOR.DataLayer.BuildType.Get(False)
        ' A failed fetch stops here, before the grid's permissions or data are touched.
        If Not Grid_DATA.CacheItem.Success Then Throw New Common.Structures.ScreenDataException(Grid_DATA.CacheItem, False)

        'reset permission level to normal
        screenFields.Grid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Normal

        'add metadata columns
        Dim dt As DataTable = Grid_DATA.CacheItem.Data
        ' The defaults mark each fetched row as valid, not deleted, unchanged and error free;
        ' ErrorData rows carry these same columns in the same order, which the ItemArray copies
        ' below depend on.
        dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
        dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
        dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
        dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
        dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

        'add error rows
        If screenFields.Grid.ErrorData IsNot Nothing Then
            Dim badRows As New List(Of String)
            For Each errorRow As DataRow In screenFields.Grid.ErrorData.Rows
                'find the corresponding id cell's row
                Dim pk_BuildTypeID = errorRow.Field(Of Integer?)(Fields.Grid_Columns.BuildTypeID.ColumnName)
                ' A row with an ID is an existing record whose save or delete failed; a row
                ' without one is a new row that failed to insert.
                If pk_BuildTypeID.HasValue Then
                    'check for the row in the grid
                    Dim matchingRow = dt.Rows.Cast(Of Object)().Select(Function(row) DirectCast(row, DataRow)).Where(Function(row) row.Field(Of Integer?)(Fields.Grid_Columns.BuildTypeID.ColumnName) = pk_BuildTypeID).Select(Function(row) row)
                    ' The stale fetched copy is replaced by the user's failed version, including
                    ' its flags and error text.
                    If matchingRow.Any Then
                        'overwrite the grid's corresponding row with the error row.
                        dt.Rows(dt.Rows.IndexOf(matchingRow(0))).ItemArray = errorRow.ItemArray
                    Else
                        ' No fetched row has this ID, so the error cannot be placed on the grid
                        ' and is only reported in the message below.
                        badRows.Add($"{Fields.Grid_Columns.BuildTypeID.ColumnName}: {pk_BuildTypeID}{vbCrLf}{errorRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)}")
                    End If
                Else
                    'if we get here we're assuming the row is an "add new" type of error row
                    Dim newErrorRow As DataRow = dt.NewRow()
                    ' Each new error row goes to the top, so their order is reversed: ErrorData
                    ' new rows A then B show on the grid as B, A.
                    newErrorRow.ItemArray = errorRow.ItemArray
                    dt.Rows.InsertAt(newErrorRow, 0)
                End If
            Next
            If badRows.Count > 0 Then
                MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf}{vbCrLf}Rows affected:{vbCrLf}{vbCrLf}{String.Join(vbCrLf, badRows.ToArray())}", False)
            End If
            ' The error button is enabled when at least one error row landed on the grid; for
            ' example 3 error rows with 1 unmatched gives 3 > 1, so it is enabled.
            If screenFields.Grid.ErrorData.Rows.Count > badRows.Count Then
                'are there still error rows that are able to be shown as errors?
                Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Admin
            Else
                Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
            End If
            ' Inserts stay blocked while errors are shown, and the grid is marked dirty so a
            ' following save resends the restored rows with their flags.
            screenFields.Grid.IsInsertable = False
            screenFields.Grid.IsDirty = screenFields.Grid.ErrorData.Rows.Count > badRows.Count
        Else
            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
            screenFields.Grid.IsInsertable = True
            screenFields.Grid.IsDirty = False
        End If
        ' Cleared so the same errors are merged only once.
        screenFields.Grid.ErrorData = Nothing

        screenFields.Grid.RefreshGrid(dt, Nothing)

        'adjust permissions as appropriate outside of the refresh.
        screenFields.Grid.ControlPermissions.ApplyPermissionType()

    End Sub

    ''' <summary>
    ''' Returns the grid's own IsSuccess; when the grid is not dirty nothing is sent and the counts
    ''' are not reset.
    ''' </summary>
    Public Function Grid_Save() As Boolean
        Try

            Dim screenFields As Fields = _cfg.Fields

            If screenFields.Grid.IsDirty Then

                ' Counts start from zero so they reflect this save only; ErrorData is not reset
                ' here and is created on the first failure.
                screenFields.Grid.ResetCounts()

                'delete any deleted row records
                For Each deletedRow As DataRow In screenFields.Grid.Data.AsEnumerable().Where(Function(row) row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName).GetValueOrDefault()).Select(Function(row) row)
                    ' Rows whose deleted flag is null are treated as not deleted and skipped by
                    ' this loop.
                    Dim response = RENNONOR.DataLayer.BuildType.Delete(deletedRow.Field(Of Integer?)(ZALRONOR.Common.DAL.Silos.BuildType.Fields.BuildTypeID))
                    If Not response.Success Then
                        ' Only non-validation failures are logged; validation messages are just
                        ' shown on the row.
                        If response.IsNotValidation Then MainForm.LogScreenProcResultError(response)
                        deletedRow.SetField(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, response.UserErrorMessage)
                        deletedRow.SetField(Of Boolean)(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)

                        If screenFields.Grid.ErrorData Is Nothing Then
                            ' Clone copies the schema without rows, so ImportRow keeps every
                            ' column value, including the flags and error text.
                            screenFields.Grid.ErrorData = screenFields.Grid.Data.Clone()
                        End If
                        screenFields.Grid.ErrorData.ImportRow(deletedRow)
                        screenFields.Grid.ErrorCount += 1
                    Else
                        screenFields.Grid.SuccessCount += 1
                    End If
                Next

                'update any changed row records
                For Each changedRow As DataRow In screenFields.Grid.Data.AsEnumerable().Where(Function(row) row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName) And Not row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName)).Select(Function(row) row)
                    ' Rows that are also flagged deleted are left out, since their delete was
                    ' already attempted above; a null IsActive is saved as False.
                    Dim response = RENNONOR.DataLayer.BuildType.Save(changedRow.Field(Of Integer?)(ZALRONOR.Common.DAL.Silos.BuildType.Fields.BuildTypeID), changedRow.Field(Of String)(ZALRONOR.Common.DAL.Silos.BuildType.Fields.BuildTypeName), changedRow.Field(Of Boolean?)(ZALRONOR.Common.DAL.Silos.BuildType.Fields.IsActive).GetValueOrDefault())
                    If Not response.Success Then
                        If response.IsNotValidation Then MainForm.LogScreenProcResultError(response)
                        changedRow.SetField(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, response.UserErrorMessage)
                        changedRow.SetField(Of Boolean)(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)

                        If screenFields.Grid.ErrorData Is Nothing Then
                            screenFields.Grid.ErrorData = screenFields.Grid.Data.Clone()
                        End If
                        screenFields.Grid.ErrorData.ImportRow(changedRow)
                        screenFields.Grid.ErrorCount += 1
                    Else
                        screenFields.Grid.SuccessCount += 1
                    End If
                Next

            End If

            ' Success is decided by the grid from the counts gathered above.
            Return screenFields.Grid.IsSuccess
        Finally
        End Try
    End Function

End Class
End Namespace
