Imports ZALRONOR.Common.DAL.Silos
Imports ZALRONOR.Common.DAL
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Structures
Imports ZALRONOR.Common.Structures.Grid.Columns
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Main.Screens.SupplierType.List.Fields.Grid_Columns
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Security

Namespace SupplierType.List
Public Class DataBinder
    Private ReadOnly _cfg As Configuration
    Public Property IsDirty As Boolean = False

    Public Sub New(configuration As Configuration)
        Me._cfg = configuration
    End Sub

    Public Sub Refresh_Grid()
        With _cfg.Fields
            Grid_DATA.CacheItem = RENNONOR.DataLayer.SupplierType.Get(False)
            If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem, False)

            'Set this to refresh so column changes will be applied.
            .Grid.ControlPermissions.RuntimePermissionType = PermissionType.Refresh

            Dim supplierTypeData As DataTable = Grid_DATA.CacheItem.Data

            'SET UP COLUMNS DO NOT OVERRIDE UNLESS NEEDED
            With supplierTypeData
                'VALIDATION STATUS - ICON - DATABINDING AS BOOLEAN
                .Columns.Add(New DataColumn(COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})

                'DELETED - ICON - DATABINDING AS BOOLEAN
                .Columns.Add(New DataColumn(COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})

                'HAS CHANGED - ICON - DATABINDING AS BOOLEAN
                .Columns.Add(New DataColumn(COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})

                'HAS ERROR - ICON - DATABINDING AS BOOLEAN
                .Columns.Add(New DataColumn(COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})

                'ERROR BUTTON - BUTTON - HAS NO DATABINDING UNLESS NEEDED
                .Columns.Add(New DataColumn(COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})
            End With

            ' ErrorData holds the rows whose last save failed, as copied by Grid_Save. They are
            ' merged over freshly loaded data so the user sees their own failed values and error
            ' text, not the database copy.
            If .Grid.ErrorData IsNot Nothing Then
                Dim duplicateRowKeys As New List(Of String)
                For Each errorRow As DataRow In .Grid.ErrorData.Rows
                    'APPLY ERROR RESULTS TO PRIMARY GRID DATSOURCE
                    Dim errorSupplierTypeID As Integer? = errorRow.Field(Of Integer?)(SupplierTypeID.ColumnName)
                    If errorSupplierTypeID.HasValue Then
                        ' The nullable comparison never matches a row with a null ID, so only rows
                        ' already saved can be matched here.
                        Dim existingRow = From row As DataRow In supplierTypeData.Rows Where row.Field(Of Integer?)(SupplierTypeID.ColumnName) = errorSupplierTypeID Select row
                        ' Release builds collect unmatched rows and list them in one message after
                        ' the loop. Debug builds throw on the first one.
                        If Not existingRow.Any Then
                            'Intentionally suppressing these exceptions on production if this actually happens it will be very hard to debug when compared against the DB on our end
                            duplicateRowKeys.Add($"{SupplierTypeID.ColumnName}: {errorSupplierTypeID}{vbNewLine & errorRow.Field(Of String)(COLUMN_ERRORTEXT.ColumnName)}")
#If DEBUG Then
                            Throw New Exception("Logic Error: In 'Refresh_Grid', one or more rows returned by the database in the 'Get_Broker_Grid' command could not be matched to rows in the client grid. This should be impossible.")
#End If
                        Else
                            'UPDATE THE GRID WITH THE ERROR COLUMN VALUES
                            Dim dataIndex As Integer = supplierTypeData.Rows.IndexOf(existingRow(0))
#If DEBUG Then
                            If dataIndex = -1 Then Throw New Exception("Error: Something went wrong loading the supplierTypeObject.")
#End If
                            ' The whole row is overwritten by position. This relies on ErrorData
                            ' being a Clone of the grid data, which has the same five extra
                            ' columns added in the same order.
                            supplierTypeData.Rows(dataIndex).ItemArray = errorRow.ItemArray
                        End If
                    Else
                        'ADD NEW ERROR ROWS TO THE DATASOURCE
                        Dim add As DataRow = supplierTypeData.NewRow
                        add.ItemArray = errorRow.ItemArray
                        ' A row without an ID was never inserted, so there is nothing to match. It
                        ' is re-added at the top so failed new rows appear first.
                        supplierTypeData.Rows.InsertAt(add, 0)
                    End If
                Next

                If duplicateRowKeys.Count > 0 Then
                    MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine & vbNewLine}Rows affected:{vbNewLine & vbNewLine}{String.Join(vbNewLine, duplicateRowKeys.ToArray)}", False)
                End If

                ' Show the error button only if at least one error row reached the grid. For
                ' example, 3 error rows with 3 unmatched hides it, while 3 with 1 unmatched shows
                ' it.
                If .Grid.ErrorData.Rows.Count > duplicateRowKeys.Count Then
                    COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.None
                Else
                    COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                End If

                'Disable insert rows if the user clicked the error button.
                .Grid.IsInsertable = False

                'Force the save button to enable if at least one error row reached the grid.
                .Grid.IsDirty = .Grid.ErrorData.Rows.Count > duplicateRowKeys.Count
            Else
                COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden

                'Reenable insert rows just in case there was a previous error and then the user cleared it by clicking [SAVE]
                .Grid.IsInsertable = True

                'Turn off the persisted save button.  If the user made changes before clicking the error button then saved with no error the save button would remain visible.
                .Grid.IsDirty = False

            End If
            'reset for future calls in the event of a controlled error triggered by the user from an onscreen option.
            .Grid.ErrorData = Nothing

            'SET UP THE GRID ROWS
            .Grid.RefreshGrid(supplierTypeData, Nothing)
            'Hide all of the columns that shouldn't be displayed given the current user permissions and roles
            .Grid.ControlPermissions.ApplyPermissionType()
        End With
    End Sub

    Public Function Grid_Save() As Boolean
        With _cfg.Fields
            If .Grid.IsDirty Then

                'GET READY FOR A SAVE BY CLEARING PROGRESS BAR AND SET UP ERRORDATA
                .Grid.ResetCounts()

                'SAVE DELETED ROWS FROM GRID IF ANY EXIST
                For Each deletedRow As DataRow In .Grid.Data.AsEnumerable.Where(Function(dr) dr.Field(Of Boolean?)(COLUMN_ISDELETED.ColumnName).GetValueOrDefault).Select(Function(dr) dr)
                    Dim result As ProcResult = RENNONOR.DataLayer.SupplierType.Delete(deletedRow.Field(Of Integer?)(ZALRONOR.Common.DAL.Silos.SupplierType.Fields.SUPPLIERTYPEID))
                    If Not result.Success Then
                        'CREATE AN EXCEPTION FOR IT VIA PROCRESULT, unless it is a validation issue which a user should be made aware of.
                        If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)

                        ' The error text and flag are set before ImportRow so the copied row
                        ' carries them into the next Refresh_Grid.
                        deletedRow.SetField(COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage)
                        deletedRow.SetField(Of Boolean)(COLUMN_ERRORFLAG.ColumnName, True)
                        ' ErrorData is created only on the first failure, and Clone copies the
                        ' schema without rows. It stays Nothing when every call succeeds, which
                        ' makes Refresh_Grid take its no-error branch.
                        If .Grid.ErrorData Is Nothing Then .Grid.ErrorData = .Grid.Data.Clone
                        .Grid.ErrorData.ImportRow(deletedRow)
                        .Grid.ErrorCount += 1
                    Else
                        .Grid.SuccessCount += 1
                    End If
                Next

                'SAVE NEW AND SAVED ROWS FROM GRID
                For Each changedRow As DataRow In .Grid.Data.AsEnumerable.Where(Function(cr) (cr.Field(Of Boolean?)(COLUMN_HASCHANGED.ColumnName) = True AndAlso cr.Field(Of Boolean?)(COLUMN_ISDELETED.ColumnName) = False) = True).Select(Function(cr) cr)
                    ' A null IsActive is sent as False. A null ID is passed through as Nothing for
                    ' rows not yet saved.
                    Dim result As ProcResult = RENNONOR.DataLayer.SupplierType.Save(changedRow.Field(Of Boolean?)(ZALRONOR.Common.DAL.Silos.SupplierType.Fields.IsActive).GetValueOrDefault, changedRow.Field(Of Integer?)(ZALRONOR.Common.DAL.Silos.SupplierType.Fields.SupplierTypeID), changedRow.Field(Of String)(ZALRONOR.Common.DAL.Silos.SupplierType.Fields.SUPPLIERTYPENAME))
                    If Not result.Success Then
                        'CREATE AN EXCEPTION FOR IT VIA PROCRESULT, unless it is a validation issue which a user should be made aware of.
                        If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)

                        changedRow.SetField(COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage)
                        changedRow.SetField(Of Boolean)(COLUMN_ERRORFLAG.ColumnName, True)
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
    End Function

End Class
End Namespace
