' Loads cab type rows into the list grid and saves the grid's deletions, inserts and updates
' through the data layer. Grid_Save marks each failed row with error text and copies it into the
' grid's ErrorData. The next Refresh_Grid puts those rows back onto the freshly loaded table, so
' the user sees the errors and can resubmit. The bookkeeping columns added on load are the flags
' the save loops read.
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms
Imports ZALRONOR.Common
Imports ZALRONOR.Common.DAL

Namespace CabType.List

Public Class DataBinder

    Private ReadOnly _cfg As Configuration

    Public Property IsDirty As Boolean = False

    Sub New(ByVal configuration As Configuration)
        _cfg = configuration
    End Sub

#Region "Grid"

    Public Sub Refresh_Grid()
        With _cfg.Fields
            ' The loaded result is also kept in Grid_DATA.CacheItem. A failed load throws a
            ' ScreenDataException instead of binding partial data.
            Grid_DATA.CacheItem = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.CabType.Get(False)
            If Not Grid_DATA.CacheItem.Success Then Throw New Structures.ScreenDataException(Grid_DATA.CacheItem, False)
            .Grid.ControlPermissions.RuntimePermissionType = Security.PermissionType.Edit

            Dim data As DataTable = Grid_DATA.CacheItem.Data
            'ADD COLUMNS USED BY GRID EDIT FUNCTIONALITY
            data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(System.Boolean)) With {.DefaultValue = True})
            data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(System.Boolean)) With {.DefaultValue = False})
            data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(System.Boolean)) With {.DefaultValue = False})
            data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(System.Boolean)) With {.DefaultValue = False})
            data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(System.String)) With {.DefaultValue = ""})
            If .Grid.ErrorData IsNot Nothing Then
                Dim errorRowDescription = New List(Of String)
                For Each errorRow As DataRow In .Grid.ErrorData.Rows
                    ' When ErrorData comes from Grid_Save, it is a clone of the grid's table. Its
                    ' rows therefore line up column for column, and their whole ItemArray can be
                    ' copied across.
                    Dim ID = CType(errorRow, DataRow).Field(Of Int32?)(Fields.Grid_Columns.CabTypeID.ColumnName)
                    If ID Is Nothing Then
                        'ROWS WITHOUT ROW ID ARE INSERTS - THESE CAN BE INSERTED AS ERROR RESUBMIT ROWS
                        Dim insertedRow = data.NewRow
                        insertedRow.ItemArray = errorRow.ItemArray
                        ' Every insert goes to index 0, so unsaved new rows appear above the
                        ' loaded rows in reverse order. For example, error rows A then B end up as
                        ' B, A, followed by the database rows.
                        data.Rows.InsertAt(insertedRow, 0)
                    Else
                        'ROWS WITH A POPULATED ROW ID ARE UPDATES - FOR THESE WE CHECK THAT THE DATA ROW STILL EXISTS
                        Dim errorResubmitRow = (From row As DataRow In DirectCast(data.Rows, IEnumerable) Where row.Field(Of Int32?)(Fields.Grid_Columns.CabTypeID.ColumnName) = ID).Select(Function(row) row)
                        If Not errorResubmitRow.Any Then
                            'DATA ROW NO LONGER EXISTS ON THE GRID, CANNOT DISPLAY ERROR
                            errorRowDescription.Add(String.Format("{0}: {1}{2}", Fields.Grid_Columns.CabTypeID.ColumnName, ID, vbNewLine & errorRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)))
                        Else
                            'DATA ROW STILL EXISTS ON THE GRID, RE-POPULATE ERROR DATA IN THAT ROW
                            Dim index = data.Rows.IndexOf(errorResubmitRow(0))
                            ' Overwriting the whole row restores the user's unsaved values
                            ' together with the error flag and text set during the save.
                            data.Rows(index).ItemArray = errorRow.ItemArray
                        End If
                    End If
                Next
                If errorRowDescription.Count > 0 Then MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbNewLine & vbNewLine, vbNewLine & vbNewLine, String.Join(vbNewLine, errorRowDescription.ToArray)), False)
                ' For example, three error rows with one no longer found gives 3 > 1, so the error
                ' column is limited to View and the grid stays dirty. If all three were lost, 3 >
                ' 3 is false, which gives FullControl and a clean grid.
                If .Grid.ErrorData.Rows.Count > errorRowDescription.Count Then
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.View
                Else
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.FullControl
                End If
                ' New rows cannot be added while resubmitted error rows are on the grid.
                .Grid.IsInsertable = False
                .Grid.IsDirty = .Grid.ErrorData.Rows.Count > errorRowDescription.Count 'THIS IS KEY TO RE-TRIGGERING A SAVE IN THE BUSINESS LAYER AFTER THE CONFIRMATION PROMPT
                '.Grid.IsDirty is normally set to True on first data change and then stays true unless grid data is refreshed or grid is re-saved
            Else
                Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.FullControl
                .Grid.IsInsertable = True
                .Grid.IsDirty = False
            End If
            ' Clearing ErrorData means each set of errors is replayed only once, on this refresh.
            .Grid.ErrorData = Nothing
            .Grid.RefreshGrid(data, Nothing)
            .Grid.ControlPermissions.ApplyPermissionType()
        End With
    End Sub

    Public Function Grid_Save() As Boolean
        Try
            With _cfg.Fields
                ' A clean grid sends nothing. In that case the counts are not reset, and IsSuccess
                ' is read from whatever the grid already holds.
                If .Grid.IsDirty Then
                    .Grid.ResetCounts()
                    'DEALS WITH DELETES
                    For Each deletedRow As DataRow In (From dRow As DataRow In .Grid.Data Where dRow.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName).GetValueOrDefault() Select dRow)
                        Dim result = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.CabType.Delete(deletedRow.Field(Of Int32?)(Silos.CabType.Fields.CABTYPEID))
                        If Not result.Success Then
                            ' Validation failures are shown only on the row. Other failures are
                            ' also logged through the main form.
                            If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                            deletedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage)
                            deletedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                            If .Grid.ErrorData Is Nothing Then .Grid.ErrorData = .Grid.Data.Clone
                            .Grid.ErrorData.ImportRow(deletedRow)
                            .Grid.ErrorCount += 1
                        Else
                            .Grid.SuccessCount += 1
                        End If
                    Next
                    'DEALS WITH INSERTS AND UPDATES
                    For Each changedRow As DataRow In (From cRow As DataRow In .Grid.Data Where If(cRow.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName) Is Nothing, False, cRow.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName).GetValueOrDefault) AndAlso If(cRow.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName), Nothing) IsNot Nothing AndAlso Not cRow.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName).GetValueOrDefault Select cRow)
                        Dim result = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.CabType.Save(changedRow.Field(Of Int32?)(Silos.CabType.Fields.CABTYPEID), changedRow.Field(Of String)(Silos.CabType.Fields.CABTYPENAME), changedRow.Field(Of Boolean?)(Silos.CabType.Fields.ISACTIVE).GetValueOrDefault())
                        If Not result.Success Then
                            If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                            changedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage)
                            changedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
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
