' Loads team roles into an editable grid and writes the user's deletes and edits back through the
' data layer. Refresh_Grid fetches the rows, adds status columns, merges in rows that failed the
' last save from Grid.ErrorData, then binds the grid and applies permissions. Grid_Save runs the
' flagged deletes and then the flagged saves, copying each failed row with its message into
' Grid.ErrorData. Grid.ErrorData is the shared state that carries failures from a save into the
' next refresh, so a save is expected to be followed by Refresh_Grid, which shows the failures and
' then clears them.
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Security
Imports ZALRONOR.Common.DAL
Imports System.Data.EnumerableRowCollectionExtensions
Imports System.Data.DataRowExtensions
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.DAL.Framework
Imports RalnoRo.WinForms.Helpers

Namespace TeamRole.List
Partial Public Class DataBinder

    Private ReadOnly _cfg As Configuration
    Public Property IsDirty As Boolean = False

    Public Sub New(configuration As Configuration)
        _cfg = configuration
    End Sub

#Region "Public Methods -- Data"

    Public Sub Refresh_Grid()

        With _cfg.Fields

            'get data
            Grid_DATA.CacheItem = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.TeamRole.Get(False)
            ' A failed fetch throws before any grid state changes, so ErrorData from the last save
            ' is kept for a later refresh.
            If Not Grid_DATA.CacheItem.Success Then Throw New Common.Structures.ScreenDataException(Grid_DATA.CacheItem)

            'pre-add the error columns to the data table
            'conversely, this grid cannot inherit the ScreensGridBaseData.tt in .tson
            .Grid.ControlPermissions.RuntimePermissionType = PermissionType.Edit
            ' The ItemArray copies below need ErrorData to have the same columns in the same order
            ' as this table, including the status columns added here.
            Dim table As DataTable = Grid_DATA.CacheItem.Data
            With table
                With .Columns
                    ' The defaults make each fetched row start as valid, not deleted, unchanged
                    ' and without an error.
                    .Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                    .Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    .Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    .Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    .Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})
                End With
            End With

            'Add or insert (maybe remove) previously failed rows
            If .Grid.ErrorData IsNot Nothing Then
                Dim failedToAddList As New List(Of String)
                For Each ErrorRow As DataRow In .Grid.ErrorData.Rows
                    ' A null ID marks a row that never got one because its insert failed.
                    Dim I = ErrorRow.Field(Of Integer?)(Fields.Grid_Columns.TeamRoleID.ColumnName)
                    If I.HasValue Then
                        'try to find the row and change it
                        Dim ExistingRows = From row As DataRow In table.Rows Where row.Field(Of Integer?)(Fields.Grid_Columns.TeamRoleID.ColumnName) = I Select row
                        If ExistingRows.Any Then
                            ' Replaces the fetched values with the user's failed edit, so the user
                            ' sees their own values and the error text.
                            table.Rows.Item(table.Rows.IndexOf(ExistingRows(0))).ItemArray = ErrorRow.ItemArray
                        Else
                            ' Each entry is the ID column name, a colon and the ID, with the saved
                            ' error text on the next line.
                            failedToAddList.Add(String.Format("{0}: {1}{2}", Fields.Grid_Columns.TeamRoleID.ColumnName, I, vbCrLf & ErrorRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)))
                        End If
                    Else
                        'the row didn't exist (it failed an insert)
                        Dim NewRow As DataRow = table.NewRow
                        NewRow.ItemArray = ErrorRow.ItemArray
                        ' Failed inserts go to the top of the grid.
                        table.Rows.InsertAt(NewRow, 0)
                    End If
                Next
                If failedToAddList.Count > 0 Then
                    MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}",
                                        vbCrLf & vbCrLf, vbCrLf & vbCrLf, String.Join(vbCrLf, failedToAddList.ToArray)))
                End If

                'set error button and insert status based on if all failed entries were able to be added back to the grid
                If .Grid.ErrorData.Rows.Count > failedToAddList.Count Then
                    ' For example, with 3 error rows of which 1 could not be matched, 3 > 1 shows
                    ' the button as read-only. If all 3 are unmatched, it is hidden.
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Read
                Else
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                End If
                ' New rows can't be added while the last save's failures are being shown.
                .Grid.IsInsertable = False
                ' The grid stays dirty when any failed row was restored, so the next Grid_Save
                ' tries those rows again.
                .Grid.IsDirty = .Grid.ErrorData.Rows.Count > failedToAddList.Count
            Else
                Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                .Grid.IsInsertable = True
                .Grid.IsDirty = False
            End If
            ' Cleared so this round's failures are not merged twice. Grid_Save builds a new
            ' ErrorData only when a row fails.
            .Grid.ErrorData = Nothing

            'databind to grid
            .Grid.RefreshGrid(table)
            .Grid.ControlPermissions.ApplyPermissionType()
        End With
    End Sub

    Public Function Grid_Save() As Boolean
        With _cfg.Fields
            ' When nothing is dirty, nothing is written and only IsSuccess is returned.
            If .Grid.IsDirty Then
                'reset counts
                .Grid.ResetCounts()

                'run deletes
                For Each RowToDelete As DataRow In (From deletedRow In .Grid.Data Where deletedRow.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName).GetValueOrDefault Select deletedRow)
                    ' Deletes run before saves. A row marked deleted is left out of the save loop
                    ' whether or not its delete succeeded.
                    Dim result As ProcResult = RENNONOR.DataLayer.TeamRole.Delete(RowToDelete.Field(Of Integer?)(Silos.TeamRole.Fields.TEAMROLEID))
                    If Not result.Success Then
                        ' Only failures that are not validation errors are logged. Every failure's
                        ' message is still written to the row.
                        If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                        RowToDelete.SetField(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage)
                        RowToDelete.SetField(Of Boolean)(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                        If .Grid.ErrorData Is Nothing Then
                            ' Clone copies only the columns, so ErrorData ends up holding just the
                            ' failed rows.
                            .Grid.ErrorData = .Grid.Data.Clone
                        End If
                        .Grid.ErrorData.ImportRow(RowToDelete)
                        .Grid.ErrorCount += 1
                    Else
                        .Grid.SuccessCount += 1
                    End If
                Next

                'run saves
                For Each RowToSave As DataRow In (From changedRow In .Grid.Data Where changedRow.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName) AndAlso Not changedRow.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName) Select changedRow)
                    ' A new row passes a null ID, and a null IsActive is sent as False.
                    Dim result As ProcResult = RENNONOR.DataLayer.TeamRole.Save(RowToSave.Field(Of Decimal?)(Silos.TeamRole.Fields.HOURLYRATE), RowToSave.Field(Of Boolean?)(Silos.TeamRole.Fields.ISACTIVE).GetValueOrDefault, RowToSave.Field(Of Integer?)(Silos.TeamRole.Fields.TEAMROLEID), RowToSave.Field(Of String)(Silos.TeamRole.Fields.TEAMROLENAME))
                    If Not result.Success Then
                        ' Failure handling matches the delete loop, so failed saves and failed
                        ' deletes share one ErrorData table and one ErrorCount.
                        If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                        RowToSave.SetField(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage)
                        RowToSave.SetField(Of Boolean)(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                        If .Grid.ErrorData Is Nothing Then
                            .Grid.ErrorData = .Grid.Data.Clone
                        End If
                        .Grid.ErrorData.ImportRow(RowToSave)
                        .Grid.ErrorCount += 1
                    Else
                        .Grid.SuccessCount += 1
                    End If
                Next
            End If
            'return if saved all rows in grid
            Return .Grid.IsSuccess
        End With
    End Function

#End Region

End Class
End Namespace
