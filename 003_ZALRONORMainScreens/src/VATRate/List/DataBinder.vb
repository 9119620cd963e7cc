Imports ZALRONOR.Common
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Structures
Imports ZALRONOR.Common.DAL.Framework
Imports RalnoRo.WinForms.Enums
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Controls.Grids

Namespace VATRate.List

    ''' <summary>
    ''' The Screen Business Object class that handles all business data ing.
    ''' </summary>
    Public Class DataBinder

#Region " Initialisation "

        ''' <summary>Holds the Screen Configuration reference.</summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Initialises an instance of the Screen DataBinder class. 
        ''' </summary>
        Public Sub New(ByVal configuration As Configuration)
            Me.IsDirty = False
            _cfg = configuration
        End Sub

#End Region

#Region " Public Properties "

        ''' <summary>Sets or gets the value indicating the screen content has changed.</summary>
        Public Property IsDirty As Boolean

#End Region

#Region " Public Screen Methods "

        ''' <summary>
        ''' Refresh Data on Grids.
        ''' </summary>
        Public Sub Refresh_Grid()
            ' Loads VAT type combo data, then the rates. Any saved row errors are merged back into
            ' the rates before the grid is redrawn.
            With _cfg.Fields

                'Grid Combos
                RefreshGridCombos_Grid()
                RefreshGridCombos_Grid()

                'Get Grid Data
                Grid_DATA.CacheItem = RENNONOR.DataLayer.VATRate.Get()
                ' Throws a ScreenDataException carrying the failed result. Configuration.Refresh
                ' catches it and aborts the screen.
                If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem)

                'Running Permission Mode
                .Grid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite

                'Add editing columns
                Dim data As DataTable = Grid_DATA.CacheItem.Data
                ' Editing-state columns are added to each newly fetched table. By default every
                ' loaded row is valid, not deleted, unchanged and error-free. Grid_Save selects
                ' rows to delete or save using these columns.
                data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                'Add in any row error data
                If .Grid.ErrorData IsNot Nothing Then
                    Dim errorList As New List(Of String)
                    For Each errorDataRow As DataRow In .Grid.ErrorData.Rows

                        ' Error rows with no VATRateID cannot be matched to a stored row. They are
                        ' added as new rows below.
                        Dim rowIndex = errorDataRow.Field(Of Integer?)(Fields.Grid_Columns.VATRateID.ColumnName)

                        If rowIndex IsNot Nothing Then
                            ' Matches each error row to the freshly loaded row with the same
                            ' VATRateID.
                            Dim rows = From row As DataRow In CType(data.Rows, IEnumerable) Where row.Field(Of Integer?)(Fields.Grid_Columns.VATRateID.ColumnName) = rowIndex Select row

                            ' If no loaded row has that ID, the error is listed in the message as
                            ' "<ID column name>: <id>" followed by its error text on the next
                            ' line.
                            If Not rows.Any() Then
                                'This is to handle a potential "edge" where a user may save a record in error (such that a row error exists)
                                'where the row is updated in the DB by another user. This results in version conflict on the grid row
                                '    that had the row error with no way to resolve the issue.
                                errorList.Add($"{Fields.Grid_Columns.VATRateID.ColumnName}: {rowIndex}{vbCrLf}{errorDataRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)}")
                            Else
                                ' The error row's values replace the stored ones, so the user sees
                                ' the failed edit with its error text. This relies on the error
                                ' table having the same columns in the same order as this table.
                                data.Rows(data.Rows.IndexOf(rows(0))).ItemArray = errorDataRow.ItemArray
                            End If
                        Else
                            Dim newRow = data.NewRow()
                            newRow.ItemArray = errorDataRow.ItemArray
                            ' Rows without an ID go at the top of the grid.
                            data.Rows.InsertAt(newRow, 0)
                        End If
                    Next

                    If errorList.Count > 0 Then
                        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(
                            $"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}{String.Join(vbCrLf, errorList.ToArray())}")
                    End If

                    ' The error button is shown only if at least one error row reached the grid.
                    ' For example, with 3 error rows of which 1 has no match, it is shown. With 3
                    ' error rows of which all 3 have no match, it is hidden.
                    If .Grid.ErrorData.Rows.Count > errorList.Count Then
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
                    Else
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hide
                    End If

                    'Don't allow adding new rows on the existing datatable while we have error rows present
                    .Grid.IsInsertable = False
                    'Set the grid as dirty to allow them to save the current error state
                    .Grid.IsDirty = .Grid.ErrorData.Rows.Count > errorList.Count
                Else
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hide
                    .Grid.IsInsertable = True
                    .Grid.IsDirty = False
                End If

                'Refresh Grid
                .Grid.ErrorData = Nothing
                ' ErrorData was cleared just before this, so each set of errors is merged only
                ' once. Grid_Save builds it again from the next failures.
                .Grid.RefreshGrid(data)
                .Grid.ControlPermissions.ApplyPermissionType()

            End With
        End Sub

        ''' <summary>
        ''' Fills the VATTypeID combo. If this load fails, it throws before any rate data is
        ''' fetched.
        ''' </summary>
        Private Sub RefreshGridCombos_Grid()
            With _cfg.Fields

                'Refresh Grid Combos
                Grid_DATA.VATTypeID_CACHEITEM = RENNONOR.DataLayer.VATType.Get()
                If Not Grid_DATA.VATTypeID_CACHEITEM.Success Then Throw New ScreenDataException(Grid_DATA.VATTypeID_CACHEITEM)
                .Grid.SetComboData(Fields.Grid_Columns.VATTypeID, Grid_DATA.VATTypeID_CACHEITEM?.Data)

            End With
        End Sub

#End Region

        ''' <summary>
        ''' Does nothing when the grid is not dirty. Deletes run before saves. A failure on one row
        ''' does not stop the others: each failed row gets its error flag and text and is copied
        ''' into ErrorData, so the next Refresh_Grid can show it again.
        ''' </summary>
        Public Function Grid_Save() As Boolean
            Try
                With _cfg.Fields

                    If .Grid.IsDirty Then

                        .Grid.ResetCounts()

                        ' Only rows flagged as deleted are sent for deletion.
                        For Each deletedRow As DataRow In .Grid.Data.AsEnumerable.Where(Function(row) row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName)).Select(Function(row) row)
                            Dim deleteResult As ProcResult = RENNONOR.DataLayer.VATRate.Delete(deletedRow.Field(Of Integer?)(DAL.Silos.VATRate.Fields.VATRATEID))
                            If Not deleteResult.Success Then
                                'Log if this is not deemed a user caused validation error
                                If deleteResult.IsNotValidation Then MainForm.LogScreenProcResultError(deleteResult, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\VATRate\VATRate.List\DataBinder.vb", "Grid_Save")
                                'Set the grid row error message field
                                deletedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, deleteResult.UserErrorMessage)
                                ' The flag and text are set before ImportRow so the copy in
                                ' ErrorData carries them.
                                deletedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                                'Copy the row contents to the grid error data table
                                If .Grid.ErrorData Is Nothing Then
                                    ' ErrorData is created on the first failure as an empty copy
                                    ' of the grid table's columns.
                                    .Grid.ErrorData = .Grid.Data.Clone
                                End If
                                .Grid.ErrorData.ImportRow(deletedRow)
                                'Increment the Error Count
                                .Grid.ErrorCount += 1
                            Else
                                'Increment the success count
                                .Grid.SuccessCount += 1
                            End If
                        Next

                        ' Rows that are both changed and deleted are skipped here, because the
                        ' delete loop has already handled them.
                        For Each changedRow As DataRow In .Grid.Data.AsEnumerable.Where(Function(row) row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName) = True And row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName) = False).Select(Function(row) row)
                            Dim saveResult As ProcResult = RENNONOR.DataLayer.VATRate.Save(changedRow.Field(Of DateTime?)(DAL.Silos.VATRate.Fields.DATEFROM), changedRow.Field(Of DateTime?)(DAL.Silos.VATRate.Fields.DATETO), changedRow.Field(Of Decimal?)(DAL.Silos.VATRate.Fields.VATRATE), changedRow.Field(Of Integer?)(DAL.Silos.VATRate.Fields.VATRATEID), changedRow.Field(Of Integer?)(DAL.Silos.VATRate.Fields.VATTYPEID))
                            If Not saveResult.Success Then
                                'Log if this is not deemed a user caused validation error
                                If saveResult.IsNotValidation Then MainForm.LogScreenProcResultError(saveResult, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\VATRate\VATRate.List\DataBinder.vb", "Grid_Save")
                                'Set the grid row error message field
                                changedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, saveResult.UserErrorMessage)
                                ' The flag and text are set before ImportRow so the copy in
                                ' ErrorData carries them.
                                changedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                                'Copy the row contents to the grid error data table
                                If .Grid.ErrorData Is Nothing Then
                                    ' ErrorData is created on the first failure, if no delete has
                                    ' already created it.
                                    .Grid.ErrorData = .Grid.Data.Clone
                                End If
                                .Grid.ErrorData.ImportRow(changedRow)
                                'Increment the Error Count
                                .Grid.ErrorCount += 1
                            Else
                                'Increment the success count
                                .Grid.SuccessCount += 1
                            End If
                        Next
                    End If

                    Return .Grid.IsSuccess
                End With

            Finally

            End Try
        End Function

    End Class

End Namespace
