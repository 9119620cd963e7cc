' Loads the manufacturer list into an editable grid and writes the user's grid edits back through
' the data layer. Refresh_Grid fetches fresh rows and adds bookkeeping columns. It then merges any
' rows left in Grid.ErrorData by the last save, so failed edits reappear with their messages.
' Grid_Save deletes flagged rows first, then saves changed ones, and on each failure stamps the
' row with its error and copies it into Grid.ErrorData. The two methods share that error table
' through the configuration's Fields, and Refresh_Grid consumes and clears it.
Imports ZALRONOR.Common.DAL.Framework

Namespace Manufacturer.List
    Public Class DataBinder
        ''' <summary>
        ''' Gives both methods access to the Fields holder, whose Grid they read and update; it is
        ''' set once in the constructor.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Property IsDirty As Boolean = False

        Public Sub New(ByVal configuration As Configuration)
            _cfg = configuration
        End Sub

        Public Sub Refresh_Grid()
            With _cfg.Fields
                ' The fetched result is kept in Grid_DATA.CacheItem, and its Data table becomes
                ' the grid's source after the merge below.
                Grid_DATA.CacheItem = Common.Helpers.RENNONOR.DataLayer.Manufacturer.Get(False)

                ' A failed fetch throws before any column, flag or permission on the grid has been
                ' changed.
                If Not Grid_DATA.CacheItem.Success Then
                    Throw New Common.Structures.ScreenDataException(Grid_DATA.CacheItem, False)
                End If

                .Grid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Permit

                Dim table As DataTable = Grid_DATA.CacheItem.Data
                With table
                    'add these columns to the table
                    .Columns.Add(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)).DefaultValue = True
                    ' These bookkeeping columns travel with every row; Grid_Save picks rows by
                    ' ISDELETED and HASCHANGED and writes ERRORFLAG and ERRORTEXT, and the
                    ' defaults apply to rows created later, such as the orphaned error rows made
                    ' with NewRow below.
                    .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    .Columns.Add(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)).DefaultValue = False
                    .Columns.Add(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)).DefaultValue = False
                    .Columns.Add(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)).DefaultValue = ""

                    ' Grid_Save creates ErrorData on its first failed row, so this branch restores
                    ' the rows that the last save could not write.
                    If _cfg.Fields.Grid.ErrorData IsNot Nothing Then
                        Dim lRowIDsInError As New List(Of String)
                        For Each lErrorRow As DataRow In _cfg.Fields.Grid.ErrorData.Rows
                            'Does this error relate to an existing row on the grid?
                            'Find the row id in the current grid
                            Dim lRelatedRowID As Integer? = lErrorRow.Field(Of Integer?)(Fields.Grid_Columns.ManufacturerID.ColumnName)


                            ' A non-null ManufacturerID is matched against the freshly fetched
                            ' rows; a null ID comes from a row that had no stored ID when it was
                            ' saved, so it has nothing to match.
                            If lRelatedRowID IsNot Nothing Then
                                'Find the row in the grid
                                'Find key column values
                                Dim lMatchingRows As IEnumerable(Of DataRow) = _
                                    From row As DataRow In .Rows.Cast(Of Object) _
                                    Where row.Field(Of Integer?)(Fields.Grid_Columns.ManufacturerID.ColumnName) = _
                                        lRelatedRowID _
                                    Select row

                                ' With no match, the row is gone from the fresh data, so the ID
                                ' column name, a colon, the ID (for example 7), a line break and
                                ' the saved error text are collected for the message box.
                                ' Otherwise the first match is overwritten wholesale with the
                                ' error row, restoring the user's values and error flags. This
                                ' relies on ErrorData sharing the table's column order, and
                                ' Grid_Save creates ErrorData by cloning Grid.Data.
                                If Not lMatchingRows.Any Then
                                    lRowIDsInError.Add( _
                                        String.Format("{0}: {1}{2}", _
                                                      Fields.Grid_Columns.ManufacturerID.ColumnName, _
                                                      lRelatedRowID, _
                                                      vbCrLf & lErrorRow.Field(Of String) _
                                                        (Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)))
                                Else
                                    'Copy the values into the matching row.

                                    .Rows(.Rows.IndexOf(lMatchingRows(0))).ItemArray = lErrorRow.ItemArray
                                End If
                            Else
                                'Import the error data into the matching column whether or not we can find the row on the grid
                                Dim lOrphanedErrorRow As DataRow = .NewRow
                                ' A failed new row is placed at the top of the grid with all its
                                ' values, including its error text, so the user can correct it and
                                ' save again.
                                lOrphanedErrorRow.ItemArray = lErrorRow.ItemArray
                                .Rows.InsertAt(lOrphanedErrorRow, 0)
                            End If
                        Next

                        ' One message lists every error that could not be attached to a row, each
                        ' entry separated by a line break.
                        If lRowIDsInError.Count > 0 Then
                            RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format( _
                                    "Some row error(s) could not be displayed on the grid as the " & _
                                    "related grid row no longer exists. The related grid row may have been " & _
                                    "updated or deleted by another user.{0}Rows affected:{1}{2}", vbCrLf & vbCrLf, _
                                    vbCrLf & vbCrLf, String.Join(vbCrLf, lRowIDsInError.ToArray)), False)
                        End If

                        ' Error rows that were shown on the grid are those not in the unmatched
                        ' list. For example, 3 error rows with 1 unmatched gives 3 > 1, so the
                        ' error button is Optional and the grid is dirty. With 2 rows both
                        ' unmatched the button is Deny and the grid is clean.
                        If _cfg.Fields.Grid.ErrorData.Rows.Count > lRowIDsInError.Count Then
                            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Optional
                        Else
                            'If there are no rows in the error data display that has not yet been reloaded or resaved, or flagged : no need for the button
                            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Deny
                        End If

                        'Because there are error rows in the error data, don't want
                        'to be able to add new rows and the grid should be dirty
                        _cfg.Fields.Grid.IsInsertable = False
                        ' Marking the grid dirty keeps the restored rows eligible for the next
                        ' Grid_Save, which does nothing unless IsDirty is set.
                        _cfg.Fields.Grid.IsDirty = _cfg.Fields.Grid.ErrorData.Rows.Count > lRowIDsInError.Count
                    Else
                        'There are no error rows in the error data
                        'so don't show the button and the grid should not be dirty
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Deny
                        ' With no pending errors, the user may add rows again and nothing is
                        ' waiting to be saved.
                        _cfg.Fields.Grid.IsInsertable = True
                        _cfg.Fields.Grid.IsDirty = False
                    End If

                    'load the data into the grid, but let the grid define all the column
                    'properties not the Grid.Data table. The Grid.Data table is pre-layed
                    'out and controller via the Fields module.
                    _cfg.Fields.Grid.ErrorData = Nothing
                    ' ErrorData was cleared just above, so a later refresh cannot merge the same
                    ' errors a second time; the table passed here already holds the merged rows.
                    _cfg.Fields.Grid.RefreshGrid(table, Nothing)
                End With

                ' Permissions are applied only after the table is bound and the error button's
                ' permission has been decided.
                .Grid.ControlPermissions.ApplyPermissionType()
            End With
        End Sub

        ''' <summary>
        ''' Returns Grid.IsSuccess. When the grid is not dirty, no data-layer call is made and the
        ''' counts are left as they were.
        ''' </summary>
        Public Function Grid_Save() As Boolean
            Try
                With _cfg.Fields
                    If .Grid.IsDirty Then
                        ' Resetting the counts makes SuccessCount and ErrorCount describe this
                        ' save alone. Deletes run before saves, so a row flagged both deleted and
                        ' changed is only deleted.
                        .Grid.ResetCounts()

                        'First we delete all the rows that the user has chosen to delete
                        For Each _deleted As DataRow In (From deletedRow In .Grid.Data _
                            Where deletedRow.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName) _
                                .GetValueOrDefault Select deletedRow)

                            'delete the item
                            Dim Result As ProcResult = _
                                Common.Helpers.RENNONOR.DataLayer.Manufacturer.Delete _
                                (_deleted.Field(Of Integer?)(Common.DAL.Silos.Manufacturer.Fields.MANUFACTURERID))

                            ' Only non-validation failures are logged. Every failure, validation
                            ' or not, still marks the row and copies it to ErrorData for the next
                            ' Refresh_Grid.
                            If Not Result.Success Then
                                If Result.IsNotValidation Then
                                    MainForm.LogScreenProcResultError(Result, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Manufacturer\Manufacturer.List\DataBinder.vb", "Grid_Save")
                                End If

                                _deleted.SetField(Of String) _
                                    (Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, Result.UserErrorMessage)

                                _deleted.SetField(Of Boolean) _
                                    (Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)

                                If .Grid.ErrorData Is Nothing Then
                                    ' Clone copies the column layout without rows, so the first
                                    ' failure creates an empty table with the grid's columns.
                                    ' ImportRow then adds a copy of the row with its values and
                                    ' the error fields just set.
                                    .Grid.ErrorData = .Grid.Data.Clone
                                End If

                                .Grid.ErrorData.ImportRow(_deleted)

                                .Grid.ErrorCount += 1
                            Else
                                ' Each successful delete counts once, as does each successful save
                                ' in the loop below.
                                .Grid.SuccessCount += 1
                            End If
                        Next

                        'Then we save all the rows that the user has chosen to save
                        For Each changedRow As DataRow In (From changedItem In .Grid.Data _
                            Where changedItem.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName) _
                                AndAlso Not _
                                    changedItem.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName) _
                                Select changedItem)

                            'Save the item
                            Dim Result As ProcResult = _
                                Common.Helpers.RENNONOR.DataLayer.Manufacturer.Save( _
                                    changedRow.Field(Of Boolean?)(Common.DAL.Silos.Manufacturer.Fields.ISACTIVE) _
                                        .GetValueOrDefault(), _
                                    changedRow.Field(Of Integer?)(Common.DAL.Silos.Manufacturer.Fields.MANUFACTURERID), _
                                    changedRow.Field(Of String)(Common.DAL.Silos.Manufacturer.Fields.MANUFACTURERNAME) _
                                    )

                            ' Save receives ISACTIVE with null read as False, plus the row's ID
                            ' and name. A failure is handled exactly as a failed delete is: logged
                            ' when not a validation error, flagged on the row, and copied to
                            ' ErrorData.
                            If Not Result.Success Then
                                If Result.IsNotValidation Then
                                    MainForm.LogScreenProcResultError(Result, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Manufacturer\Manufacturer.List\DataBinder.vb", "Grid_Save")
                                End If

                                changedRow.SetField(Of String) _
                                    (Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, Result.UserErrorMessage)

                                changedRow.SetField(Of Boolean) _
                                    (Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)

                                If .Grid.ErrorData Is Nothing Then
                                    .Grid.ErrorData = .Grid.Data.Clone
                                End If

                                ' Later failures reuse the ErrorData table created by the first
                                ' failure, whether that failure came from a delete or a save.
                                .Grid.ErrorData.ImportRow(changedRow)

                                .Grid.ErrorCount += 1
                            Else
                                .Grid.SuccessCount += 1
                            End If
                        Next
                    End If

                    ' Read after both loops, so it reflects the grid's state once every delete and
                    ' save of this call has been attempted.
                    Return .Grid.IsSuccess
                End With
            Finally
            End Try
        End Function
    End Class
End Namespace
