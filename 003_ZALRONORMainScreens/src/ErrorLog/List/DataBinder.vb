Imports ZALRONOR.Common
Imports RalnoRo.WinForms.Settings

Namespace ErrorLog.List

    ''' <summary>
    ''' This class loads the error log into the grid, merges server errors returned after a save,
    ''' sets the filter defaults, and checks the filter ranges.
    ''' </summary>
    Public Class DataBinder

        Private ReadOnly _cfg As Configuration
        Public Property IsDirty As Boolean = False

        Public Sub New(configuration As Configuration)
            _cfg = configuration
        End Sub

        Public Sub Refresh_Grid()

            Dim fields As Fields = _cfg.Fields

            Grid_DATA.CacheItem = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ErrorLog.Get(fields.DateFromFilterDatePicker.Value,
                                                                               fields.DateToFilterDatePicker.Value,
                                                                               fields.DBSearchTextFilterTextBox.Value,
                                                                               Nothing,
                                                                               fields.ErrorNoFilterTextBox.Value,
                                                                               fields.ErrorTypeIDFilterComboBox.SelectedValue,
                                                                               fields.IsErrorFilterCheckBox.IsChecked.Value,
                                                                               fields.MajorVersionFilterTextBox.Value,
                                                                               fields.MinorVersionFilterTextBox.Value,
                                                                               fields.UserNameFilterTextBox.Value,
                                                                               fields.WebUserNameFilterTextBox.Value)

            ' This throws before any columns are added, so a failed fetch leaves the grid
            ' unchanged.
            If Not Grid_DATA.CacheItem.Success Then Throw New Structures.ScreenDataException(Grid_DATA.CacheItem, False)

            fields.Grid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Unrestricted

            ' Commence adding extra required columns to CACHEITEM.DATA
            ' for the grid to bind to. This allows for the grid columns
            ' to be bound to a non-strongly typed schema:

            Dim dtGridData = Grid_DATA.CacheItem.Data

            ' These columns must be added before the server rows are merged below, because
            ' ItemArray copies values by position, so each error row needs a slot for every grid
            ' column, including the error text.
            dtGridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
            dtGridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            dtGridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})

            dtGridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            dtGridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

            ' Show any errors returned from the server as row errors after a save operation:

            If fields.Grid.ErrorData IsNot Nothing Then

                Dim missingErrorRows = New List(Of String)

                For Each dataRow As DataRow In fields.Grid.ErrorData.Rows

                    ' A row with an ErrorLogID is updated in place if that row is still in the
                    ' grid. A row without an ErrorLogID is inserted at the top of the grid.
                    Dim errorLogID As Int32? = dataRow.Field(Of Int32?)(Fields.Grid_Columns.ErrorLogID.ColumnName)

                    If errorLogID.HasValue Then

                        ' Only the first matching row (gridRow(0)) is overwritten. If no row has
                        ' this ErrorLogID, the error is listed as missing instead of being added.
                        Dim gridRow = dtGridData.Rows.Cast(Of Object).Select(Function(row As DataRow) row).Where(Function(row) row.Field(Of Int32?)(Fields.Grid_Columns.ErrorLogID.ColumnName) = errorLogID).Select(Function(row) row)

                        If Not gridRow.Any Then

                            ' Each entry reads as "ErrorLogID: 42", a line break, then the
                            ' server's error text. The entries are joined into a single message.
                            missingErrorRows.Add($"{Fields.Grid_Columns.ErrorLogID.ColumnName}: {errorLogID}{vbCrLf}{dataRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)}")
                        Else

                            ' Update the appropriate grid row:

                            ' Overwrite with the grid row from the fields.Grid.ErrorData (server)'s row.
                            dtGridData.Rows(dtGridData.Rows.IndexOf(gridRow(0))).ItemArray = dataRow.ItemArray

                        End If

                    Else

                        ' FIRST create a data row and load append it to the top of the DT:

                        ' Create new row from table structure:
                        Dim newRow As DataRow = dtGridData.NewRow

                        ' Load it with the values from the dataRow returned from the server:
                        newRow.ItemArray = dataRow.ItemArray

                        ' Add in the new row into the existing DataTable:
                        dtGridData.Rows.InsertAt(newRow, 0)

                    End If
                Next

                If missingErrorRows.Count > 0 Then

                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf}{vbCrLf}Rows affected:{vbCrLf}{vbCrLf}{String.Join(vbCrLf, missingErrorRows.ToArray)}", False)

                End If

                ' Assume the errors are failed deletes and therefore since
                ' the rows return - still exist - allow the user to attempt
                ' an additional delete on a row(s) OR if the user mixes
                ' rows with errors and without then DELETE should be discabled:
                If fields.Grid.ErrorData.Rows.Count > missingErrorRows.Count Then
                    ' This is enabled when at least one error row reached the grid, whether
                    ' updated or inserted. For example, 3 error rows with 1 missing enables it,
                    ' and 3 error rows with 3 missing disables it.
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.FullAccess
                Else
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                End If

                ' The merged error rows hold unsaved state, so the grid stays dirty until a
                ' refresh with no server errors.
                fields.Grid.IsDirty = True

            Else

                Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                fields.Grid.IsDirty = False

            End If

            ' Clearing this stops the same server errors from being merged again on the next
            ' refresh.
            fields.Grid.ErrorData = Nothing

            fields.Grid.RefreshGrid(dtGridData, Nothing)

            fields.Grid.ControlPermissions.ApplyPermissionType()

        End Sub

        Public Sub RefreshMainFilters()

            Dim fields As Fields = _cfg.Fields

            ' Set-up the data that the filter panel comobo-boxes etc
            ' bind to (set ITEMSOURCE for databinding etc):
            WFSV.IsSuppressEvents = True
            Try

            If Not _cfg.IsInitialised Then

                ' Reset all filters to default parameters if the data module is not in the
                ' INITIALISED state, so that subsequent spawn filters are not able to be
                ' made to appear the same as if the module has been filtered prior to spawning:

                fields.ErrorTypeIDFilterComboBox.SelectedValue = Nothing
                fields.ErrorNoFilterTextBox.Value = Nothing
                fields.UserNameFilterTextBox.Value = Nothing
                fields.WebUserNameFilterTextBox.Value = Nothing
                fields.MajorVersionFilterTextBox.Value = Nothing
                fields.MinorVersionFilterTextBox.Value = Nothing
                ' Both dates are left empty for a spawned screen. They default to the system date
                ' only when there is no spawn value.
                fields.DateFromFilterDatePicker.Value = Nothing
                fields.DateToFilterDatePicker.Value = Nothing
                ' This is cleared here and set back to True below only when there is no spawn
                ' value. A spawned screen therefore starts unchecked unless its spawn sets the
                ' filter.
                fields.IsErrorFilterCheckBox.IsChecked = False
                fields.DBSearchTextFilterTextBox.Value = Nothing

            End If

            FILTER_PANEL_DATA.ErrorTypeID_CACHEITEM = ZALRONOR.common.helpers.RENNONOR.DataLayer.ErrorType.Get

            If Not FILTER_PANEL_DATA.ErrorTypeID_CACHEITEM.Success Then Throw New Structures.ScreenDataException(FILTER_PANEL_DATA.ErrorTypeID_CACHEITEM, False)

            fields.ErrorTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ErrorTypeID_CACHEITEM.Data, DAL.Silos.ErrorType.Fields.ERRORTYPEID, DAL.Silos.ErrorType.Fields.ERRORTYPENAME)

            ' Defaults apply only on the first load without spawn parameters. Later refreshes keep
            ' whatever the user entered.
            If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then
                fields.DateFromFilterDatePicker.Value = Helpers.RENNONOR.SysDateTime
            End If
            If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then
                fields.DateToFilterDatePicker.Value = Helpers.RENNONOR.SysDateTime
            End If

            If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then
                fields.IsErrorFilterCheckBox.IsChecked = True
            End If

            Finally
            ' Re-enable: normal operation.
            WFSV.IsSuppressEvents = False
            End Try

            ' LET THE FILTER BUTTON FLASH FOR VERY OBVIOUS FILTER CHANGE!
            If _cfg.DataBinder.Filters_IsValid Then
                ' The filter button is usable only while every filter value is within its own
                ' range.
                fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Unrestricted
            Else
                fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
            End If

        End Sub

        ''' <summary>
        ''' Each filter is checked against its own MinValue and MaxValue. An empty filter (Nothing)
        ''' always passes, and the limits are inclusive. For example, with MinValue 1, a value of 0
        ''' fails and a value of 1 passes.
        ''' </summary>
        Public Function Filters_IsValid() As Boolean

            Dim fields As Fields = _cfg.Fields

            If fields.ErrorNoFilterTextBox.Value IsNot Nothing AndAlso fields.ErrorNoFilterTextBox.Value < fields.ErrorNoFilterTextBox.MinValue Then
                Return False
            ElseIf fields.ErrorNoFilterTextBox.Value IsNot Nothing AndAlso fields.ErrorNoFilterTextBox.Value > fields.ErrorNoFilterTextBox.MaxValue Then
                Return False
            ElseIf fields.MajorVersionFilterTextBox.Value IsNot Nothing AndAlso fields.MajorVersionFilterTextBox.Value < fields.MajorVersionFilterTextBox.MinValue Then
                Return False
            ElseIf fields.MajorVersionFilterTextBox.Value IsNot Nothing AndAlso fields.MajorVersionFilterTextBox.Value > fields.MajorVersionFilterTextBox.MaxValue Then
                Return False
            ElseIf fields.MinorVersionFilterTextBox.Value IsNot Nothing AndAlso fields.MinorVersionFilterTextBox.Value < fields.MinorVersionFilterTextBox.MinValue Then
                Return False
            ElseIf fields.MinorVersionFilterTextBox.Value IsNot Nothing AndAlso fields.MinorVersionFilterTextBox.Value > fields.MinorVersionFilterTextBox.MaxValue Then
                Return False
            ElseIf fields.DateFromFilterDatePicker.Value IsNot Nothing AndAlso fields.DateFromFilterDatePicker.Value < fields.DateFromFilterDatePicker.MinValue Then
                Return False
            ElseIf fields.DateFromFilterDatePicker.Value IsNot Nothing AndAlso fields.DateFromFilterDatePicker.Value > fields.DateFromFilterDatePicker.MaxValue Then
                Return False
            ElseIf fields.DateToFilterDatePicker.Value IsNot Nothing AndAlso fields.DateToFilterDatePicker.Value < fields.DateToFilterDatePicker.MinValue Then
                Return False
            ElseIf fields.DateToFilterDatePicker.Value IsNot Nothing AndAlso fields.DateToFilterDatePicker.Value > fields.DateToFilterDatePicker.MaxValue Then
                Return False
            Else
                Return True
            End If

        End Function

    End Class

End Namespace
