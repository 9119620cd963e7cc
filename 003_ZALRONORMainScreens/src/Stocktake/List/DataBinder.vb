Namespace Stocktake.List
    Public Class DataBinder
        Public Property IsDirty As Boolean = False

        Private ReadOnly _cfg As Configuration

        Public Sub New(configuration As Configuration)
            _cfg = configuration
        End Sub

        ''' <summary>
        ''' Reloads the grid from the data layer using the current filters, then puts any rows kept
        ''' from a failed save back onto the fresh data. ErrorData is consumed by this call, so save
        ''' errors survive exactly one successful refresh.
        ''' </summary>
        Public Sub Refresh_Grid()

            With _cfg.Fields
                ' Get data from business layer
                Grid_DATA.CacheItem = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StockTake_List.Get(.DateFromFilterDatePicker.Value, .DateToFilterDatePicker.Value, .IsUnconfirmedFilterCheckBox.IsChecked.Value, .LocationIDFilter)
                ' Throwing here leaves Grid.ErrorData untouched, so the pending error rows are
                ' still there for the next refresh.
                If Not Grid_DATA.CacheItem.Success Then
                    Throw New Common.Structures.ScreenDataException(Grid_DATA.CacheItem, False)
                End If

                ' Set runtime permissions
                .Grid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Full

                ' Perform any UI-specific database data modifications (including adding virtual unpersisted columns)
                Dim gridData As DataTable = Grid_DATA.CacheItem.Data
                ' These columns must exist before the error rows are copied in below, because
                ' ItemArray copies values by position and the copied arrays follow this column
                ' layout. Adding a column with a DefaultValue also fills every fetched row with
                ' that default.
                With gridData
                    ' !!Note!! - Virtual columns for unpersistable grid column content should be added here
                    .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True}) ' For controlling button display
                    .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False}) ' For managing deleted rows
                    .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False}) ' For managing dirty rows
                    .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False}) ' For flagging rows with errors produced by save errors
                    .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""}) ' For holding the error message text
                End With

                ' If there are any errors ensure their rows remain present and in an error state
                If .Grid.ErrorData IsNot Nothing Then
                    Dim failureMessages As New List(Of String)

                    For Each errorRow As DataRow In .Grid.ErrorData.Rows
                        ' Add a cached row primary key value lookup here (local to this iteration) - this ensures the deleted row detection logic below will operate correctly
                        Dim primaryKeyValue As Integer?
                        primaryKeyValue = errorRow.Field(Of Integer?)(Fields.Grid_Columns.StocktakeID.ColumnName)

                        ' A missing StocktakeID means the row was never saved, so there is nothing
                        ' to match and it is inserted at index 0, above the fetched rows.
                        If primaryKeyValue Is Nothing Then
                            'New row which doesn't exist in the db data
                            Dim dr As DataRow
                            dr = gridData.NewRow
                            dr.ItemArray = errorRow.ItemArray
                            gridData.Rows.InsertAt(dr, 0)
                            Continue For
                        End If

                        ' We have a primary key from the cached error row value, so now we look for a matching row in the db data
                        Dim matchingRows = From row As DataRow In gridData.Rows
                                           Where row.Field(Of Integer?)(Fields.Grid_Columns.StocktakeID.ColumnName) = primaryKeyValue
                                           Select row

                        ' Handle the result depending on if matching data rows have been returned
                        If Not matchingRows.Any Then
                            '(this is a deleted case that cannot just be re-added as a 'new' row, e.g. it cannot be inserted into a parent table, due to permission denial)
                            ' The related data row no longer exists in the db data - add error message and do not add the error row back into the data table
                            failureMessages.Add($"{Fields.Grid_Columns.StocktakeID.ColumnName}: {primaryKeyValue}{vbCrLf}{errorRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)}")
                            Continue For

                        Else
                            ' The related data row still exists in the db data - replace the db data row with the error data row
                            gridData.Rows(gridData.Rows.IndexOf(matchingRows(0))).ItemArray = errorRow.ItemArray
                        End If
                    Next

                    ' Provide feedback on any errors which could not be reinjected into the grid (i.e. they have been deleted)
                    If failureMessages.Count > 0 Then
                        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf}{vbCrLf}Rows affected:{vbCrLf}{vbCrLf}{String.Join(vbCrLf, failureMessages.ToArray)}", False)
                    End If

                    ' Set the error button to visible if there is at least one row visible on the grid that has an error
                    If .Grid.ErrorData.Rows.Count > failureMessages.Count Then
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ViewOnly
                    Else
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None
                    End If

                    ' Set the grid to dirty to force the recalculate on the message panels, but do not update the db like a normal dirty row
                    .Grid.IsDirty = True
                Else
                    ' Set the error button to not visible
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None

                    ' Set the grid to not dirty as no errors
                    .Grid.IsDirty = False
                End If

                ' Cleared so the same errors are not reinjected on the next refresh.
                .Grid.ErrorData = Nothing

                ' Refresh grid from business layer DataTable
                .Grid.RefreshGrid(gridData, Nothing)

                ' Reset control permissions
                .Grid.ControlPermissions.ApplyPermissionType()
            End With
        End Sub

        Public Sub RefreshMainFilters()

            With _cfg.Fields

                ' Suppress events
                RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True

                ' Set default values on main filters
                If Not _cfg.IsInitialised Then
                    .DateFromFilterDatePicker.Value = Nothing
                    .DateToFilterDatePicker.Value = Nothing
                    .IsUnconfirmedFilterCheckBox.IsChecked = False
                    .LocationIDFilter = Nothing
                End If

                ' Applies only on first load without a spawn value; a spawned screen keeps the
                ' cleared values set above.
                If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then
                    .IsUnconfirmedFilterCheckBox.IsChecked = True
                End If

                If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then
                    .LocationIDFilter = ZALRONOR.Common.DAL.Constants.Enums.Location.ZALRONORDepot
                End If

                ' Enable event handling
                RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False

                ' Refresh filter state (managed by data binder) and set control permissions
                ' The relationship between multiple filters should be declared and managed solely as part of the data binder code
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Full
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.None
                End If
            End With
        End Sub

        ' Fields declared and managed in the data binder are validated in this function
        Public Function Filters_IsValid() As Boolean
            ' Each picker is checked against its own MinValue and MaxValue; the first value out of
            ' range makes the filters invalid.
            With _cfg.Fields
                ' Check for invalid filters
                If .DateFromFilterDatePicker.Value < .DateFromFilterDatePicker.MinValue Then
                    Return False
                End If

                If .DateFromFilterDatePicker.Value > .DateFromFilterDatePicker.MaxValue Then
                    Return False
                End If

                If .DateToFilterDatePicker.Value < .DateToFilterDatePicker.MinValue Then
                    Return False
                End If

                If .DateToFilterDatePicker.Value > .DateToFilterDatePicker.MaxValue Then
                    Return False
                End If

                Return True
            End With
        End Function
    End Class
End Namespace
