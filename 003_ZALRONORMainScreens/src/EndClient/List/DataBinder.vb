' Loads end-client rows into the list grid and saves the user's grid edits back. Refresh_Grid
' fetches the data into Grid_DATA.CacheItem and adds tracking columns. It then merges in any rows
' that failed during the last save, taken from Grid.ErrorData. Grid_Save first deletes rows
' flagged as deleted, then saves changed rows that are not deleted. Each failed row is copied,
' with its error text, into Grid.ErrorData. The next Refresh_Grid reads those rows back, shows
' them on the grid and then clears ErrorData, so save-then-refresh is the expected order.
Imports ZALRONOR.Common
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Structures
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports System.ComponentModel
Imports ZALRONOR.Common.DAL.Silos

Namespace EndClient.List
Public Class DataBinder
    Private ReadOnly _cfg As Configuration

    Public Property IsDirty As Boolean = False
    Public Sub New(configuration As Configuration)
        _cfg = configuration
    End Sub


#Region "Grid"

    Public Sub Refresh_Grid()

        With _cfg.Fields
            Grid_DATA.CacheItem = RENNONOR.DataLayer.EndClient.Get(False)
            ' A failed fetch becomes a ScreenDataException, which Configuration.Refresh catches
            ' and turns into an abort of the screen.
            If Grid_DATA.CacheItem.Success = False Then Throw New ScreenDataException(Grid_DATA.CacheItem, False)

            .Grid.ControlPermissions.RuntimePermissionType = PermissionType.Normal

            Dim Table As DataTable = Grid_DATA.CacheItem.Data

            ' Columns.Add throws if a column of the same name already exists, so the fetched table
            ' must not already contain these names. Rows already in the table take each column's
            ' default value.
            With Table.Columns
                Dim col As New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean))
                col.DefaultValue = True
                .Add(col)

                col = New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean))
                col.DefaultValue = False
                .Add(col)

                col = New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean))
                col.DefaultValue = False
                .Add(col)

                col = New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean))
                col.DefaultValue = False
                .Add(col)

                col = New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String))
                col.DefaultValue = ""
                .Add(col)
            End With

            'reinstate deleted rows with errors
            If .Grid.ErrorData IsNot Nothing Then
                Dim rowErrors As List(Of String) = New List(Of String)()
                For Each dataRow As DataRow In .Grid.ErrorData.Rows
                    'insert error deleted row at TOP of grid

                    Dim EndClientID As Integer? = dataRow.Field(Of Integer?)(Fields.Grid_Columns.EndClientID.ColumnName)

                    ' A row with an id is an existing record: its fresh copy is overwritten with
                    ' the failed version so the user's edit and error text reappear. A row without
                    ' an id failed as a new row and is inserted at the top.
                    If EndClientID.HasValue = True Then
                        Dim originalRows = From row As DataRow In Table.Rows Where row.Field(Of Integer?)(Fields.Grid_Columns.EndClientID.ColumnName) = EndClientID Select row

                        If originalRows.Any = False Then
                            rowErrors.Add(String.Format("{0}: {1}{2}", Fields.Grid_Columns.EndClientID.ColumnName, EndClientID, vbCrLf & dataRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)))
                        Else
                            ' ItemArray is copied by position, which works because ErrorData is
                            ' cloned from Grid.Data in Grid_Save and so has the same column order
                            ' as this table.
                            Table.Rows(Table.Rows.IndexOf(originalRows.ElementAtOrDefault(0))).ItemArray = dataRow.ItemArray
                        End If
                    Else
                        Dim row As DataRow = Table.NewRow()
                        row.ItemArray = dataRow.ItemArray
                        Table.Rows.InsertAt(row, 0)
                    End If
                Next

                ' Rows whose record no longer exists are listed in one message box, one
                ' "EndClientID: id" entry each, followed by its error text.
                If rowErrors.Count > 0 Then
                    MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbCrLf & vbCrLf, vbCrLf & vbCrLf, String.Join(vbCrLf, rowErrors.ToArray())), False)
                End If

                ' For example, 3 error rows with 1 missing record leave 2 shown: the error button
                ' column becomes available and the grid stays dirty. If all 3 were missing, the
                ' button is hidden and the grid is clean.
                If .Grid.ErrorData.Rows.Count > rowErrors.Count Then
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.FindScreenPermission
                Else
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.NoSearchScreenAccess
                End If

                ' New rows cannot be added while failed rows are on show.
                .Grid.IsInsertable = False
                .Grid.IsDirty = .Grid.ErrorData.Rows.Count > rowErrors.Count
            Else
                Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.NoSearchScreenAccess

                .Grid.IsInsertable = True
                .Grid.IsDirty = False
            End If

            ' Cleared after merging, so each set of save errors is shown on one refresh only.
            .Grid.ErrorData = Nothing
            .Grid.RefreshGrid(Table, Nothing)
            .Grid.ControlPermissions.ApplyPermissionType()
        End With
    End Sub

    Public Function Grid_Save() As Boolean
        Try
            With _cfg.Fields
                If .Grid.IsDirty = True Then
                    ' Counters are zeroed so that IsSuccess reflects only this save; a grid that
                    ' is not dirty is left untouched.
                    .Grid.ResetCounts()

                    ' A null delete flag counts as not deleted.
                    For Each deletedRow As DataRow In .Grid.Data.AsEnumerable().Where(Function(row) row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName).GetValueOrDefault()).Select(Function(row) row)
                        Dim Result = RENNONOR.DataLayer.EndClient.Delete(deletedRow.Field(Of Integer?)(ZALRONOR.Common.DAL.Silos.EndClient.Fields.ENDCLIENTID))
                        If Result.Success = False Then
                            ' Only non-validation failures are logged; validation messages are
                            ' shown only on the row.
                            If Result.IsNotValidation = True Then MainForm.LogScreenProcResultError(Result)
                            deletedRow.SetField(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, Result.UserErrorMessage)
                            deletedRow.SetField(Of Boolean)(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                            ' ErrorData is created on the first failure as an empty copy of the
                            ' grid's schema; ImportRow then copies the row with the error text and
                            ' flag just set.
                            If .Grid.ErrorData Is Nothing Then .Grid.ErrorData = .Grid.Data.Clone
                            .Grid.ErrorData.ImportRow(deletedRow)
                            .Grid.ErrorCount += 1
                        Else
                            .Grid.SuccessCount += 1
                        End If
                    Next

                    ' Only rows that are changed and not deleted are saved, so a row both edited
                    ' and deleted is only deleted.
                    For Each changedRow As DataRow In .Grid.Data.AsEnumerable().Where(Function(row) row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName) AndAlso Not row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName)).Select(Function(row) row)
                        ' A new row may pass a null id; a null active flag is saved as False.
                        Dim Result = RENNONOR.DataLayer.EndClient.Save(changedRow.Field(Of Integer?)(ZALRONOR.Common.DAL.Silos.EndClient.Fields.ENDCLIENTID), changedRow.Field(Of String)(ZALRONOR.Common.DAL.Silos.EndClient.Fields.ENDCLIENTNAME), changedRow.Field(Of Boolean?)(ZALRONOR.Common.DAL.Silos.EndClient.Fields.ISACTIVE).GetValueOrDefault)
                        If Result.Success = False Then
                            If Result.IsNotValidation = True Then MainForm.LogScreenProcResultError(Result)
                            changedRow.SetField(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, Result.UserErrorMessage)
                            changedRow.SetField(Of Boolean)(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                            If .Grid.ErrorData Is Nothing Then .Grid.ErrorData = .Grid.Data.Clone
                            .Grid.ErrorData.ImportRow(changedRow)
                            .Grid.ErrorCount += 1
                        Else
                            .Grid.SuccessCount += 1
                        End If
                    Next
                End If
                Return .Grid.IsSuccess
            End With
        Finally

        End Try
    End Function

#End Region

End Class
End Namespace
