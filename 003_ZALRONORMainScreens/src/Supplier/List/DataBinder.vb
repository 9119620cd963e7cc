Imports ZALRONOR.Common.Helpers.RENNONOR.DataLayer

Namespace Supplier.List

    ''' <summary>
    ''' Loads the supplier grid and the filter panel from the current filter values, and puts failed
    ''' updates back into the grid.
    ''' </summary>
    Public Class DataBinder

        Private ReadOnly _cfg As Configuration

        Public Property IsDirty As Boolean

        Public Sub New(configuration As Configuration)
            IsDirty = False
            _cfg = configuration
        End Sub

        Public Sub Refresh_Grid()

            With _cfg.Fields

                '#Disable Postback (for the rebind)
                '..Nothing


                '#Call the BLL functions to fetch your data
                Grid_DATA.CacheItem = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Supplier_List.Get(CStr(.DBSearchTextFilterTextBox.Value), .IsActiveFilterCheckBox.IsChecked.Value, .SupplierTypeIDFilterComboBox.SelectedValue)
                ' Throw before touching Data, because a failed fetch gives no table to add columns
                ' to.
                If Not Grid_DATA.CacheItem.Success Then Throw New ZALRONOR.Common.Structures.ScreenDataException(Grid_DATA.CacheItem, False)


                '#Set the 'RuntimePermissionLevel' to the base permission level
                .Grid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Visibility


                '#Add error columns (IsValid & IsDeleted & HasChanged & ErrorFlag & ErrorText)
                Dim table = Grid_DATA.CacheItem.Data
                ' The fetched table must not already hold these five columns, or Columns.Add
                ' throws a DuplicateNameException.
                table.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                table.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                table.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                table.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                table.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})


                '#Add any erroneous updates to the grid table ...
                Dim errors As List(Of String)
                If .Grid.ErrorData IsNot Nothing Then

                    '#Add the errors to the data table
                    errors = New List(Of String)
                    For Each row As DataRow In .Grid.ErrorData.Rows
                        ' A null SupplierID marks a row that was never saved, so there is no
                        ' fetched row to match it against.
                        Dim sID = row.Field(Of Integer?)(Fields.Grid_Columns.SupplierID.ColumnName)
                        If sID Is Nothing Then

                            '#Update was an insert ('new row') which failed
                            Dim newRow = table.NewRow
                            ' ItemArray copies values by position, so ErrorData must have the same
                            ' column order as this table, including the five added columns.
                            newRow.ItemArray = row.ItemArray
                            ' Each failed insert goes in at index 0, so they show in reverse
                            ' order: failed new rows A then B show as B above A.
                            table.Rows.InsertAt(newRow, 0)

                        Else

                            '#Check for existing row
                            Dim dRow = From tableRow As DataRow In table.Rows Where tableRow.Field(Of Integer?)(Fields.Grid_Columns.SupplierID.ColumnName) = sID Select tableRow
                            ' No match also happens when the current filters exclude the supplier,
                            ' not only when it was deleted.
                            If Not dRow.Any Then
                                errors.Add($"{Fields.Grid_Columns.SupplierID.ColumnName}: {sID}{vbCrLf}{row.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)}")
                            Else

                                '#Update detected row with error details
                                table.Rows(table.Rows.IndexOf(dRow.ElementAtOrDefault(0))).ItemArray = row.ItemArray

                            End If
                        End If
                    Next

                    '#Display any failed updates on a screen message
                    If errors.Count > 0 Then RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf}{vbCrLf}Rows affected:{vbCrLf}{vbCrLf}{String.Join(vbCrLf, errors.ToArray)}", False)


                    '#Clear error button permission if no errors remaining
                    If .Grid.ErrorData.Rows.Count > errors.Count Then
                        ' Keep the error button usable if at least one error row reached the grid:
                        ' for 3 error rows with 1 unmatched, 2 are shown.
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Interactive
                    Else
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                    End If
                    ' Rows with errors are still unsaved, so the grid stays dirty.
                    .Grid.IsDirty = True

                Else
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                    .Grid.IsDirty = False
                End If
                ' Clear the errors so a later refresh does not apply them again.
                .Grid.ErrorData = Nothing


                '#Update the BB.Grid
                .Grid.RefreshGrid(table, Nothing)
                ' Apply after RefreshGrid so the permission types set above take effect on the
                ' rebuilt grid.
                .Grid.ControlPermissions.ApplyPermissionType()

            End With
        End Sub


        Public Sub RefreshMainFilters()

            With _cfg.Fields

                '#Suppress all filters' SelectionChanged Events
                RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
                Try


                '#Re-initialise filters which ONLY get initialised when the screen opens
                If Not _cfg.IsInitialised Then
                    ' These resets run only on first open, so later refreshes keep the user's
                    ' filter values.
                    .SupplierTypeIDFilterComboBox.SelectedValue = Nothing
                    .DBSearchTextFilterTextBox.Value = Nothing
                    .IsActiveFilterCheckBox.IsChecked = False
                End If


                '#Fetch Primary Lookup Data (there will only be one primary filter - the one that always fetches all)
                FILTER_PANEL_DATA.SupplierTypeID_CACHEITEM = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.SupplierType.Get(True)
                If Not FILTER_PANEL_DATA.SupplierTypeID_CACHEITEM.Success Then Throw New ZALRONOR.Common.Structures.ScreenDataException(FILTER_PANEL_DATA.SupplierTypeID_CACHEITEM, False)


                '#Initialise the filters with their respective lookup lists ...
                .SupplierTypeIDFilterComboBox.Initialize(
                    FILTER_PANEL_DATA.SupplierTypeID_CACHEITEM.Data,
                    ZALRONOR.Common.DAL.Silos.SupplierType.Fields.SUPPLIERTYPEID,
                    ZALRONOR.Common.DAL.Silos.SupplierType.Fields.SUPPLIERTYPENAME)


                '#Set filters' Default Values

                '#Spawning ('SpawnCall')
                If Not _cfg.IsInitialised Then
                    ' A spawned screen keeps the active filter unchecked from above and shows
                    ' inactive suppliers too.
                    If Not _cfg.SpawnParameters.HasSpawnCallValue Then
                        '..apply filters (default is to show active only)
                        .IsActiveFilterCheckBox.IsChecked = True
                    End If
                End If


                Finally
                '#Re-enable all filters' SelectionChanged Events
                RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
                End Try


                '#Filters CHANGED ... now force a REFRESH of the main filter PERMISSION STATE
                '..Update the color of the MAIN filter button  ('BB.4')
                If _cfg.DataBinder.Filters_IsValid() Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Visibility
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                End If

            End With

        End Sub


        Public Function Filters_IsValid() As Boolean
            With _cfg.Fields
                Return True
            End With
        End Function

    End Class
End Namespace
