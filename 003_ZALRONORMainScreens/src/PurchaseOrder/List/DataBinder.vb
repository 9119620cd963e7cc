Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Components.Grids
Imports ZALRONOR.Common
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Structures
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Packaging.Spawn
Imports RalnoRo.WinForms.Security
Imports ZALRONOR.Common.Reports
Imports ZALRONOR.Common.Reports.PurchaseOrder.Excel

Namespace PurchaseOrder.List
    ''' <summary>
    ''' Loads the purchase order grid and its filter lists, validates the filters and builds the
    ''' report from the same filter values.
    ''' </summary>
    Public Class DataBinder

#Region " Dirty Checking "

        Private ReadOnly _cfg As Configuration
        Public Property IsDirty As Boolean = False

#End Region

#Region " Constructors "

        Public Sub New(configuration As Configuration)
            _cfg = configuration
        End Sub

#End Region

#Region " Data Management "

        ''' <summary>
        ''' Reloads the grid from the current filters and merges back any rows that failed to save,
        ''' along with their error text.
        ''' </summary>
        Public Sub Refresh_Grid()

            With _cfg.Fields

                'Main Grid Data Query
                Grid_DATA.CacheItem = RENNONOR.DataLayer.PurchaseOrder_List.Get(
                    .DeliveryFromDateFilterDatePicker.Value,
                    .DeliveryToDateFilterDatePicker.Value,
                    .OrderFromDateFilterDatePicker.Value,
                    .OrderToDateFilterDatePicker.Value,
                    False,
                    .OrderStatusIDFilterComboBox.SelectedValue,
                    .PurchaseByUIDFilterComboBox.SelectedValue,
                    .PurchaseorderNoFilterTextBox.Value,
                    .SupplierIDFilterComboBox.SelectedValue)


                ' A failed load throws before any columns are added or permissions changed,
                ' leaving the grid as it was.
                If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem, False)

                .Grid.ControlPermissions.RuntimePermissionType =
                    PermissionType.Write

                'Add Custom Dynamic Columns (Non-DAL)
                With Grid_DATA.CacheItem.Data
                    ' These columns must be added before the error rows are merged below, because
                    ' the error rows' ItemArray carries their values. Existing rows take each
                    ' column's DefaultValue, so freshly loaded rows start as valid, not deleted,
                    ' unchanged and without error.
                    .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {
                        .DefaultValue = True
                    })

                    .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {
                        .DefaultValue = False
                    })

                    .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {
                        .DefaultValue = False
                    })

                    .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {
                        .DefaultValue = False
                    })

                    .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {
                        .DefaultValue = ""
                    })
                End With

                'If there exists an error data table with error rows we'll merge those to the grid data
                'table after it has been freshly loaded with data. We'll do this with LINQ and find related
                'records based on the grid view's primary key (PurchaseOrderID) and replace those rows.
                'Note that currently no rows from the source data table (The grid's error data table) are
                'deleted, but it may be considered as a future enhancement that an argument "DeleteRowsOnError"
                'is created on the configuration, and based on the datagrid module - the developer may choose
                'to delete rows that throw an error.

                'If the error data table has rows where the primary ID can not be found in the cache table,
                'a message will be displayed to the user that those rows could not be displayed (they are
                'not merged into the grid's cache table where configurable metadata can not detect this as
                'an error row).

                If .Grid.ErrorData IsNot Nothing Then

                    'Holds a list of error text for each error row where the related row
                    'can no longer be found
                    Dim unbindableRowErrors = New List(Of String)

                    For Each errorRow As DataRow In .Grid.ErrorData.Rows

                        'Find the matching row - if exist, we replace it. Rows without a key
                        'are inserted at the top of the table.

                        Dim errorRowPrimaryKeyValue As Integer? = errorRow.Field(Of Integer?)(Fields.Grid_Columns.PurchaseOrderID.ColumnName)

                        ' Rows without a PurchaseOrderID have never been saved, so they can never
                        ' match and are always inserted rather than reported.
                        If errorRowPrimaryKeyValue IsNot Nothing Then

                            ' If several rows share the key, only the first is replaced; the rest
                            ' keep the freshly loaded values.
                            Dim MatchingGridRows = From row As DataRow In Grid_DATA.CacheItem.Data.Rows
                                                   Where row.Field(Of Integer?)(Fields.Grid_Columns.PurchaseOrderID.ColumnName) = errorRowPrimaryKeyValue
                                                   Select row

                            ' A keyed error row whose order is no longer in the loaded data is not
                            ' shown; it is only listed in the message below.
                            If Not MatchingGridRows.Any Then
                                'Key error row could not be mapped to a row in the source table
                                unbindableRowErrors.Add($"{Fields.Grid_Columns.PurchaseOrderID.ColumnName}: {errorRowPrimaryKeyValue}{vbCrLf & errorRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)}")
                            Else
                                'Replace the error row in the cache source data table
                                Dim matchIndex As Integer = Grid_DATA.CacheItem.Data.Rows.IndexOf(MatchingGridRows(0))
                                ' Copying ItemArray across tables needs the error table to have
                                ' the same columns in the same order as the cache table, including
                                ' the five columns added above; a longer array throws instead of
                                ' being trimmed.
                                Grid_DATA.CacheItem.Data.Rows(matchIndex).ItemArray = errorRow.ItemArray
                            End If

                        Else

                            'Insert the new item at the start of the data table. This ensures that
                            'the items don't get lost in case of sorting, paging, etc.

                            Dim newRow As DataRow = Grid_DATA.CacheItem.Data.NewRow
                            ' The values are copied into a row owned by the cache table because a
                            ' DataRow cannot be added to a second table.
                            newRow.ItemArray = errorRow.ItemArray

                            ' Each keyless row goes to index 0, so several of them end up in
                            ' reverse order of the error table.
                            Grid_DATA.CacheItem.Data.Rows.InsertAt(newRow, 0)

                        End If

                    Next

                    If unbindableRowErrors.Count > 0 Then
                        'Some error rows could not be mapped to rows in the source data table
                        MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}{String.Join(vbCrLf, unbindableRowErrors.ToArray)}", False)
                    End If

                    'Given that there is an error, the data binder should always be left in the dirty state
                    'I.e. the user can always save data when we know that there exists an error on the grid
                    'that must be resolved, and also as there may exist data that are considered valid

                    If .Grid.ErrorData.Rows.Count > unbindableRowErrors.Count Then
                        ' The error button shows only if at least one error row reached the grid.
                        ' For example, 3 error rows with 1 unbindable shows it; 3 with 3
                        ' unbindable hides it.
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Read
                    Else
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                    End If

                    ' Stays dirty even when every error row was unbindable, so the user can still
                    ' save.
                    .Grid.IsDirty = True

                Else

                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden

                    .Grid.IsDirty = False

                End If

                'Clean up the error data table
                .Grid.ErrorData = Nothing

                'Refresh the grid 
                .Grid.RefreshGrid(
                    Grid_DATA.CacheItem.Data,
                    Nothing
                )

                ' Applied after RefreshGrid so the Write permission set above takes effect on the
                ' newly bound grid.
                .Grid.ControlPermissions.ApplyPermissionType()
            End With

        End Sub

#End Region

#Region " Main Filter Panel "

        Public Sub RefreshMainFilters()

            With _cfg.Fields

                'Setup the Filter components. We take no dependencies here by allowing users to change
                'filters in any order.

                WFSV.IsSuppressEvents = True
                Try


                ' Filters are cleared only on the first load; later refreshes keep what the user
                ' has chosen.
                If Not _cfg.IsInitialised Then

                    .PurchaseorderNoFilterTextBox.Value = Nothing
                    .SupplierIDFilterComboBox.SelectedValue = Nothing
                    .PurchaseByUIDFilterComboBox.SelectedValue = Nothing
                    .OrderStatusIDFilterComboBox.SelectedValue = Nothing
                    .OrderFromDateFilterDatePicker.Value = Nothing
                    .OrderToDateFilterDatePicker.Value = Nothing
                    .DeliveryFromDateFilterDatePicker.Value = Nothing
                    .DeliveryToDateFilterDatePicker.Value = Nothing

                End If

                FILTER_PANEL_DATA.SupplierID_CACHEITEM = RENNONOR.DataLayer.Supplier_SimpleList.Get(True)
                If Not FILTER_PANEL_DATA.SupplierID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.SupplierID_CACHEITEM, False)
                .SupplierIDFilterComboBox.Initialize(
                    FILTER_PANEL_DATA.SupplierID_CACHEITEM.Data,
                    DAL.Silos.Supplier_SimpleList.Fields.SUPPLIERID,
                    DAL.Silos.Supplier_SimpleList.Fields.SUPPLIERNAME
                )


                FILTER_PANEL_DATA.PurchaseByUID_CACHEITEM = RENNONOR.DataLayer.DBUser_List.Get(Nothing,
                     False,
                     True,
                     Nothing,
                     False,
                     False
                )
                If Not FILTER_PANEL_DATA.PurchaseByUID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.PurchaseByUID_CACHEITEM, False)
                .PurchaseByUIDFilterComboBox.Initialize(
                    FILTER_PANEL_DATA.PurchaseByUID_CACHEITEM.Data,
                    DAL.Silos.DBUser_List.Fields.DBUSERID,
                    DAL.Silos.DBUser_List.Fields.DISPLAYNAME
                )

                FILTER_PANEL_DATA.OrderStatusID_CACHEITEM = RENNONOR.DataLayer.OrderStatus.Get
                If Not FILTER_PANEL_DATA.OrderStatusID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.OrderStatusID_CACHEITEM, False)
                .OrderStatusIDFilterComboBox.Initialize(
                    FILTER_PANEL_DATA.OrderStatusID_CACHEITEM.Data,
                    DAL.Silos.OrderStatus.Fields.ORDERSTATUSID,
                    DAL.Silos.OrderStatus.Fields.ORDERSTATUSNAME
                )

                If Not _cfg.IsInitialised Then
                    If Not _cfg.SpawnParameters.HasSpawnCallValue Then
                        ' The default status is set only on the first load, and only when the
                        ' screen was not given a spawn call value.
                        .OrderStatusIDFilterComboBox.SelectedValue = -2
                    End If
                End If

                Finally
                ' Events are switched back on only after all three lists are bound, so
                ' filter-change handlers do not run on half-loaded combos.
                WFSV.IsSuppressEvents = False
                End Try

                ' The filter button is hidden while any filter is out of range, so Refresh_Grid is
                ' not run with such values.
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Write
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                End If

            End With

        End Sub

        ''' <summary>
        ''' An empty filter always passes. Each value is checked only against its own control's
        ''' MinValue and MaxValue, with both bounds allowed, and From and To are not compared with
        ''' each other.
        ''' </summary>
        Public Function Filters_IsValid() As Boolean

            With _cfg.Fields
                'IDs - Min/Max
                If .PurchaseorderNoFilterTextBox.Value IsNot Nothing AndAlso .PurchaseorderNoFilterTextBox.Value < .PurchaseorderNoFilterTextBox.MinValue _
                        Then Return False
                If .PurchaseorderNoFilterTextBox.Value IsNot Nothing AndAlso .PurchaseorderNoFilterTextBox.Value > .PurchaseorderNoFilterTextBox.MaxValue _
                        Then Return False


                'Date Ys - Min/Max
                If .OrderFromDateFilterDatePicker.Value IsNot Nothing AndAlso .OrderFromDateFilterDatePicker.Value < .OrderFromDateFilterDatePicker.MinValue _
                        Then Return False
                If .OrderFromDateFilterDatePicker.Value IsNot Nothing AndAlso .OrderFromDateFilterDatePicker.Value > .OrderFromDateFilterDatePicker.MaxValue _
                        Then Return False
                If .OrderToDateFilterDatePicker.Value IsNot Nothing AndAlso .OrderToDateFilterDatePicker.Value < .OrderToDateFilterDatePicker.MinValue _
                        Then Return False
                If .OrderToDateFilterDatePicker.Value IsNot Nothing AndAlso .OrderToDateFilterDatePicker.Value > .OrderToDateFilterDatePicker.MaxValue _
                        Then Return False
                If .DeliveryFromDateFilterDatePicker.Value IsNot Nothing AndAlso .DeliveryFromDateFilterDatePicker.Value < .DeliveryFromDateFilterDatePicker.MinValue _
                        Then Return False
                If .DeliveryFromDateFilterDatePicker.Value IsNot Nothing AndAlso .DeliveryFromDateFilterDatePicker.Value > .DeliveryFromDateFilterDatePicker.MaxValue _
                        Then Return False
                If .DeliveryToDateFilterDatePicker.Value IsNot Nothing AndAlso .DeliveryToDateFilterDatePicker.Value < .DeliveryToDateFilterDatePicker.MinValue _
                        Then Return False
                If .DeliveryToDateFilterDatePicker.Value IsNot Nothing AndAlso .DeliveryToDateFilterDatePicker.Value > .DeliveryToDateFilterDatePicker.MaxValue _
                        Then Return False


            End With

            Return True
        End Function

#End Region

#Region " Report Tab Panel "

        Public Sub ReportTab_BindReport()

            With _cfg.Fields
                Try
                    ' Uses the same filters as the grid, but in a different argument order than
                    ' the grid query.
                    .Report_TabReport = New Report(.PurchaseorderNoFilterTextBox.Value, .SupplierIDFilterComboBox.SelectedValue, .PurchaseByUIDFilterComboBox.SelectedValue, .OrderStatusIDFilterComboBox.SelectedValue, .OrderFromDateFilterDatePicker.Value, .OrderToDateFilterDatePicker.Value, .DeliveryFromDateFilterDatePicker.Value, .DeliveryToDateFilterDatePicker.Value)
                Catch ex As CacheItemException
                    ' The old report is cleared so it cannot stay on screen for filters it was not
                    ' built from. Only CacheItemException is caught; other errors propagate.
                    .Report_TabReport = Nothing
                    MessageBoxHelper.ShowOK(ex.UserErrorMessage, False)
                End Try
            End With

        End Sub

#End Region

    End Class
End Namespace
