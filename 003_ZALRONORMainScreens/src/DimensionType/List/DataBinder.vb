' Loads dimension types into the grid and writes the user's grid edits back through the data
' layer, one row per call. Refresh_Grid pulls fresh data, adds bookkeeping columns, and merges in
' any rows that failed on the last save. Grid_Save deletes flagged rows, then saves changed rows,
' and copies each failure into the grid's ErrorData with its error text. That shared ErrorData
' links the two methods: Grid_Save fills it and the next Refresh_Grid shows it and clears it.
Imports ZALRONOR.Common
Imports ZALRONOR.Common.Structures
Imports ZALRONOR.Common.DAL.Silos
Imports ZALRONOR.Common.DAL.Framework
Imports RalnoRo.WinForms.Helpers
Imports Security = RalnoRo.WinForms.Security

Namespace DimensionType.List
    Public Class DataBinder

#Region "Constructors"
        ''' <summary>
        ''' Supplies the Fields whose grid both methods read and update.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Sub New(configuration As Configuration)
            IsDirty = False
            _cfg = configuration
        End Sub

#End Region

#Region "Properties"
        Property IsDirty As Boolean

#End Region

#Region "Methods"

        Sub Refresh_Grid()
            Dim f As Fields = _cfg.Fields

            ' A failed load throws before any grid state is changed.
            Grid_DATA.CacheItem = Helpers.RENNONOR.DataLayer.DimensionType.Get()
            If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem, False)

            f.Grid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Update

            Dim dt As DataTable = Grid_DATA.CacheItem.Data
            With dt
                ' These five columns are added in the same order on every load. Error rows keep
                ' this layout, so their ItemArray can be copied straight onto a fresh row.
                .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                Dim errorRows As List(Of String)
                If f.Grid.ErrorData IsNot Nothing Then
                    errorRows = New List(Of String)

                    For Each errorRow As DataRow In f.Grid.ErrorData.Rows
                        ' A null id marks a row that was never inserted, so no row in the fresh
                        ' data can match it.
                        Dim errRowId = errorRow.Field(Of Integer?)(Fields.Grid_Columns.DimensionTypeID.ColumnName)
                        If errRowId Is Nothing Then
                            'record was newly inserted so insert it as well
                            Dim rowError As DataRow = .NewRow
                            rowError.ItemArray = errorRow.ItemArray
                            ' Unsaved new rows are put at the top of the grid.
                            .Rows.InsertAt(rowError, 0)
                        Else
                            ' Finds the fresh row with the same id as the failed row.
                            Dim matchingrows = From row In .Rows.Cast(Of Object)()
                                               Select typedRow = DirectCast(row, DataRow)
                                               Where typedRow.Field(Of Integer?)(Fields.Grid_Columns.DimensionTypeID.ColumnName) = errRowId
                                               Select typedRow

                            If Not matchingrows.Any Then
                                'the original record no longer exists in the data table. maybe it was updated or deleted by other user
                                errorRows.Add($"{Fields.Grid_Columns.DimensionTypeID.ColumnName}: {errRowId}{vbCrLf & errorRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)}")
                            Else
                                ' Overwrites the fresh values with the failed row's values, so the
                                ' user's edit and its error text and flag show again.
                                .Rows(.Rows.IndexOf(matchingrows(0))).ItemArray = errorRow.ItemArray
                            End If
                        End If
                    Next

                    ' Only error rows whose id is gone from the fresh data are listed here. Error
                    ' rows with a null id are always placed on the grid.
                    If errorRows.Count > 0 Then
                        MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}{String.Join(vbCrLf, errorRows.ToArray)}", False)
                    End If

                    ' Example: 3 error rows, 1 of them missing, gives 3 > 1, so the error button
                    ' shows and the grid stays dirty. If all 3 are missing, 3 > 3 is false and the
                    ' button is hidden.
                    If f.Grid.ErrorData.Rows.Count > errorRows.Count Then
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Search
                    Else
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Invisible
                    End If

                    ' New rows can't be added while pending error rows are shown.
                    f.Grid.IsInsertable = False
                    f.Grid.IsDirty = f.Grid.ErrorData.Rows.Count > errorRows.Count
                Else
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Invisible
                    f.Grid.IsInsertable = True
                    f.Grid.IsDirty = False
                End If
                ' Cleared so the same errors are not merged again on a later refresh.
                f.Grid.ErrorData = Nothing

                f.Grid.RefreshGrid(dt, Nothing)
            End With
            ' Applied after the refresh so the Update permission set above covers the new rows.
            f.Grid.ControlPermissions.ApplyPermissionType()
        End Sub

        Public Function Grid_Save() As Boolean
            Try
                Dim f As Fields = _cfg.Fields

                'Save Form
                If f.Grid.IsDirty Then
                    'Reset counters
                    f.Grid.ResetCounts()

                    ' Deletes run before saves. A flagged row that fails to delete is imported
                    ' into ErrorData.
                    For Each deletedRow As DataRow In f.Grid.Data.AsEnumerable.Where(Function(dr) dr.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName).GetValueOrDefault).Select(Function(dr) dr)
                        'Delete Code
                        Dim result As ProcResult
                        result = Helpers.RENNONOR.DataLayer.DimensionType.Delete(deletedRow.Field(Of Integer?)(Global.ZALRONOR.Common.DAL.Silos.DimensionType.Fields.DIMENSIONTYPEID))
                        If Not result.Success Then
                            ' Validation failures are not logged. They only reach the user through
                            ' the row's error text.
                            If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                            deletedRow.SetField(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage)
                            deletedRow.SetField(Of Boolean)(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                            ' The first failure creates ErrorData as a Clone of the grid's data,
                            ' which copies its schema so ImportRow keeps every column.
                            If f.Grid.ErrorData Is Nothing Then f.Grid.ErrorData = f.Grid.Data.Clone
                            f.Grid.ErrorData.ImportRow(deletedRow)
                            f.Grid.ErrorCount += 1
                        Else
                            f.Grid.SuccessCount += 1
                        End If
                    Next

                    ' The nullable test drops any row whose IsDeleted is True, so deleted rows are
                    ' never also saved. A row is saved only when the combined value is True.
                    For Each changedRow As DataRow In f.Grid.Data.AsEnumerable.Where(Function(cr) (cr.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName) AndAlso Not cr.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName)).GetValueOrDefault).Select(Function(cr) cr)
                        'Save Code
                        Dim result As ProcResult
                        ' The id is passed as a nullable value and the name as a string.
                        result = Helpers.RENNONOR.DataLayer.DimensionType.Save(changedRow.Field(Of Integer?)(Global.ZALRONOR.Common.DAL.Silos.DimensionType.Fields.DIMENSIONTYPEID), changedRow.Field(Of String)(Global.ZALRONOR.Common.DAL.Silos.DimensionType.Fields.DIMENSIONTYPENAME))
                        If Not result.Success Then
                            If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                            changedRow.SetField(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage)
                            changedRow.SetField(Of Boolean)(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                            If f.Grid.ErrorData Is Nothing Then f.Grid.ErrorData = f.Grid.Data.Clone
                            f.Grid.ErrorData.ImportRow(changedRow)
                            f.Grid.ErrorCount += 1
                        Else
                            f.Grid.SuccessCount += 1
                        End If
                    Next
                End If

                ' The result comes from the grid's IsSuccess. When the grid is not dirty, nothing
                ' is sent and the counters are not reset.
                Grid_Save = f.Grid.IsSuccess
            Finally

            End Try
        End Function

#End Region

#Region "Responses"

#End Region
    End Class
End Namespace
