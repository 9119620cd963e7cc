' Loads client types into the grid and merges back rows that failed on the previous save. It also
' saves grid edits through the data layer, running deletes before updates. Rows that fail to save
' are copied into the grid's ErrorData, and the next Refresh_Grid merges them back onto the
' fetched rows with their error text.
Imports System.Windows.Forms
Imports ZALRONOR.Main.Support
Imports ZALRONOR.Common.Helpers
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security

Namespace ClientType.List
    Public Class DataBinder
        ''' <summary>
        ''' Gives access to the screen's Fields and grid.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Sub New(ByVal configuration As Configuration)
            Me.IsDirty = False
            _cfg = configuration
        End Sub

        ''' <summary>
        ''' Starts False, and Configuration clears it again when a refresh aborts.
        ''' </summary>
        Property IsDirty As Boolean

#Region " Refresh Grid "

        ''' <summary>
        ''' Fetches all client types, adds the row-state columns and overlays any pending error
        ''' rows. It then hands the table to the grid and applies its permissions.
        ''' </summary>
        Public Sub Refresh_Grid()
            With _cfg.Fields

                Grid_DATA.CacheItem = RENNONOR.DataLayer.ClientType.Get(False)
                ' A failed fetch is thrown as a ScreenDataException, which Configuration.Refresh
                ' turns into an abort-and-close.
                If Not Grid_DATA.CacheItem.Success Then Throw New Common.Structures.ScreenDataException(Grid_DATA.CacheItem, False)
                .Grid.ControlPermissions.RuntimePermissionType = PermissionType.Enabled

                Dim gridData As DataTable = Grid_DATA.CacheItem.Data
                With gridData
                    ' These defaults make every fetched row start as valid, not deleted, unchanged
                    ' and error-free, with empty error text.
                    .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                    .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                    ' ErrorData is non-null only when the last save left failed rows.
                    If _cfg.Fields.Grid.ErrorData IsNot Nothing Then
                        Dim errDataUnhandled As New List(Of String)

                        For Each errDataRow As DataRow In _cfg.Fields.Grid.ErrorData.Rows
                            ' A row with no ClientTypeID has no fetched counterpart, so it is
                            ' inserted at the top of the grid instead.
                            Dim rowKey As Integer? = errDataRow.Field(Of Integer?)(Fields.Grid_Columns.ClientTypeID.ColumnName)
                            If rowKey.HasValue Then

                                ' Matches on ClientTypeID; for example, a failed row with ID 7
                                ' overwrites fetched row 7 with its own values, including the
                                ' error flag and text.
                                Dim affectedRows = From row As DataRow In .Rows
                                                   Where row.Field(Of Integer?)(Fields.Grid_Columns.ClientTypeID.ColumnName) = rowKey
                                                   Select row

                                ' No match means the row is no longer in the fetched data, so its
                                ' ID and error text are listed in the message shown below.
                                If Not affectedRows.Any Then
                                    errDataUnhandled.Add(String.Format("{0}: {1}{2}", Fields.Grid_Columns.ClientTypeID.ColumnName, rowKey, String.Concat(ControlChars.NewLine, errDataRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName))))
                                Else
                                    ' Only the first matching row is overwritten.
                                    .Rows(.Rows.IndexOf(affectedRows.ElementAtOrDefault(0))).ItemArray = errDataRow.ItemArray
                                End If
                            Else
                                Dim newRow As DataRow = .NewRow
                                newRow.ItemArray = errDataRow.ItemArray
                                .Rows.InsertAt(newRow, 0)
                            End If
                        Next

                        If errDataUnhandled.Count > 0 Then
                            MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", ControlChars.NewLine & ControlChars.NewLine, ControlChars.NewLine & ControlChars.NewLine, String.Join(ControlChars.NewLine, errDataUnhandled.ToArray)), False)
                        End If

                        ' Example: with 3 error rows and 1 unhandled, 3 > 1 shows the error button
                        ' read-only and marks the grid dirty; with 2 rows both unhandled, 2 > 2 is
                        ' false and the button is hidden.
                        If _cfg.Fields.Grid.ErrorData.Rows.Count > errDataUnhandled.Count Then
                            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
                        Else
                            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                        End If

                        ' New rows cannot be added while earlier save errors are being shown.
                        _cfg.Fields.Grid.IsInsertable = False
                        _cfg.Fields.Grid.IsDirty = _cfg.Fields.Grid.ErrorData.Rows.Count > errDataUnhandled.Count
                    Else
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                        _cfg.Fields.Grid.IsInsertable = True
                        _cfg.Fields.Grid.IsDirty = False
                    End If
                    ' Errors are cleared once merged, so the next refresh shows plain data unless
                    ' a new save fails.
                    _cfg.Fields.Grid.ErrorData = Nothing

                    _cfg.Fields.Grid.RefreshGrid(gridData, Nothing)
                End With
                .Grid.ControlPermissions.ApplyPermissionType()
            End With
        End Sub

#End Region


        ''' <summary>
        ''' Sends deleted rows first, then changed rows that are not deleted. Each failure is marked
        ''' on its row and copied into ErrorData, and the function returns the grid's IsSuccess.
        ''' </summary>
        Function Grid_Save() As Boolean

            With _cfg.Fields
                ' When the grid is not dirty, nothing is sent, and the result is whatever
                ' IsSuccess already holds.
                If .Grid.IsDirty Then
                    'DB HAS BEEN MODIFIED
                    .Grid.ResetCounts()

                    'DELETES
                    For Each deletedRow In (From r In .Grid.Data Where r.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName).GetValueOrDefault Select r)

                        Dim result As Common.DAL.Framework.ProcResult = RENNONOR.DataLayer.ClientType.Delete(deletedRow.Field(Of Integer?)(Common.DAL.Silos.ClientType.Fields.CLIENTTYPEID))

                        If Not result.Success Then
                            ' Only non-validation failures are logged, while validation failures
                            ' appear only as the row's error text.
                            If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                            deletedRow.SetField(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage)
                            deletedRow.SetField(Of Boolean)(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                            ' Clone copies the table's columns without its rows, so ErrorData
                            ' holds only failed rows.
                            If .Grid.ErrorData Is Nothing Then .Grid.ErrorData = .Grid.Data.Clone
                            .Grid.ErrorData.ImportRow(deletedRow)
                            .Grid.ErrorCount += 1
                        Else
                            .Grid.SuccessCount += 1
                        End If

                    Next

                    'CHANGES
                    For Each changedRow In (From r In .Grid.Data Where r.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName) AndAlso Not r.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName) Select r)

                        ' A null active flag is saved as False.
                        Dim result As Common.DAL.Framework.ProcResult = RENNONOR.DataLayer.ClientType.Save(changedRow.Field(Of Integer?)(Common.DAL.Silos.ClientType.Fields.CLIENTTYPEID),
                                                                                               changedRow.Field(Of String)(Common.DAL.Silos.ClientType.Fields.CLIENTTYPENAME),
                                                                                               changedRow.Field(Of Boolean?)(Common.DAL.Silos.ClientType.Fields.ISACTIVE).GetValueOrDefault)
                        If Not result.Success Then
                            If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                            changedRow.SetField(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage)
                            changedRow.SetField(Of Boolean)(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                            If .Grid.ErrorData Is Nothing Then .Grid.ErrorData = .Grid.Data.Clone
                            .Grid.ErrorData.ImportRow(changedRow)
                            .Grid.ErrorCount += 1
                        Else
                            .Grid.SuccessCount += 1
                        End If
                    Next
                End If

                Grid_Save = .Grid.IsSuccess

            End With
        End Function

    End Class
End Namespace
