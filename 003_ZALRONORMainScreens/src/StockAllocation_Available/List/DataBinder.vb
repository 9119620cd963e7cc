' Loads the data behind the filter panel and the grid. RefreshMainFilters fills the product type
' and client lists, fills the product and job lists only when their parent filter has a value,
' applies spawn values on the first load, and sets the filter button's permission from
' Filters_IsValid. Refresh_Grid queries the list using the current filter values, adds bookkeeping
' columns, merges any error rows kept in Grid.ErrorData back into the fresh data, and rebinds the
' grid. An unsuccessful data layer result is thrown as a ScreenDataException, which Configuration
' catches.
Imports ZALRONOR.Common.Adapters
Imports ZALRONOR.Common.Structures
Imports ZALRONOR.Common.DAL.Silos
Imports ZALRONOR.Common.Helpers
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Grids

Namespace StockAllocation_Available.List
    Public Class DataBinder
#Region " Declarations "
        ''' <summary>
        ''' The owning configuration, which supplies Fields, the initialisation state and the spawn
        ''' parameters.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' When True, Configuration.Refresh reloads the filters even after the screen is
        ''' initialised.
        ''' </summary>
        Public Property IsDirty As Boolean = False
#End Region

#Region " Code "
        Public Sub New(ByVal configuration As Configuration)
            Me._cfg = configuration
        End Sub

        Public Sub Refresh_Grid()
            With Me._cfg.Fields
                ' The arguments are passed in the order search text, client, job, product and then
                ' product type. The result is cached in Grid_DATA.CacheItem, which ShowScreen
                ' clears.
                Grid_DATA.CacheItem = RENNONOR.DataLayer.StockAllocation_Available_List.Get(.DBSearchTextFilterTextBox.Value, .ClientIDFilterComboBox.SelectedValue, .JobIDFilterComboBox.SelectedValue, .ProductIDFilterComboBox.SelectedValue, .ProductTypeIDFilterComboBox.SelectedValue)
                ' A failure is thrown before the grid's permissions or data are touched.
                If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem)

                ' Enable Control
                .Grid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled

                '-------------------------------------------------------------
                ' BIND GRID TO DATA
                '-------------------------------------------------------------
                Dim dt As DataTable = (Grid_DATA.CacheItem.Data)
                ' add columns to datatable and set the default values
                dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                ' These columns must not already be in the returned table, because
                ' DataTable.Columns.Add throws on a duplicate name. Every existing row takes the
                ' defaults: valid True, the other flags False and empty error text.
                dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                ' ErrorData holds rows from an earlier error display that are reapplied to the
                ' fresh data. When it is Nothing, the error button column stays hidden and the
                ' grid is marked clean.
                If .Grid.ErrorData IsNot Nothing Then
                    ' Explanation: when DisplayErrors(rowErrors As DataTable) called and data no longer exist, We retrieve the error rows with 
                    ' the new data whenever possible then re-initialised(refresh) the grid with the new data and error data.
                    ' We then fills the dailogue controls with the error message if the error row still exist. 
                    ' a) If error row did not exists we prevent user from resolving or deleting rows.
                    ' b) We show user a warning and display information on the error row(s) 
                    Dim errorRowInfo As New List(Of String)
                    For Each errorRow As DataRow In .Grid.ErrorData.Rows
                        ' A Nothing RowID marks a row that was never saved, so it is re-added
                        ' instead of matched.
                        Dim rowid As Int32? = errorRow.Field(Of Int32?)(Fields.Grid_Columns.RowID.ColumnName)
                        If rowid IsNot Nothing Then
                            ' Update row if exists
                            Dim gridRows = From row As DataRow In dt.Rows
                                           Where row.Field(Of Int32?)(Fields.Grid_Columns.RowID.ColumnName) = rowid
                                           Select row
                            If gridRows.Any Then
                                ' The matched row is overwritten with the error row's values,
                                ' which relies on both tables having the same column layout.
                                ' Example: an error row with RowID 42 found at index 5 replaces
                                ' row 5.
                                Dim gridRowIndex = dt.Rows.IndexOf(gridRows(0))
                                dt.Rows(gridRowIndex).ItemArray = errorRow.ItemArray
                            Else
                                ' No current row matches this RowID, so the row is listed in the
                                ' warning instead. The line holds the RowID column name, the id, a
                                ' line break and the row's error text.
                                errorRowInfo.Add($"{Fields.Grid_Columns.RowID.ColumnName}: {rowid}{vbCrLf}{errorRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)}")
                            End If
                        Else
                            ' New row, add it to the top of the grid
                            Dim newRow As DataRow = dt.NewRow()
                            newRow.ItemArray = errorRow.ItemArray
                            ' Inserting at index 0 puts new rows at the top but reverses their
                            ' order. Error rows A then B end up as B at index 0 and A at index 1.
                            dt.Rows.InsertAt(newRow, 0)
                        End If
                    Next


                    If errorRowInfo.Count > 0 Then
                        ' Every unmatched row is reported together in one dialog.
                        MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf}{vbCrLf}Rows affected:{vbCrLf}{vbCrLf}{String.Join(vbCrLf, errorRowInfo.ToArray)}", False)
                    End If
                    ' The error button column is editable when at least one error row reached the
                    ' grid. Example: 3 error rows with 1 missing gives 3 > 1, so it is editable. 2
                    ' error rows with both missing gives 2 > 2, which is false, so it is hidden.
                    If .Grid.ErrorData.Rows.Count > errorRowInfo.Count Then
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable
                    Else
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
                    End If

                    ' The grid is marked dirty because it now shows restored, unsaved error rows.
                    .Grid.IsDirty = True
                Else
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
                    .Grid.IsDirty = False
                End If
                ' ErrorData is cleared so that a later refresh does not apply the same errors
                ' again.
                .Grid.ErrorData = Nothing
                .Grid.RefreshGrid(dt)
                ' enabled permissions
                .Grid.ControlPermissions.ApplyPermissionType()
            End With
        End Sub
        Public Sub RefreshMainFilters()
            With Me._cfg.Fields
                ' Events are suppressed while the combo boxes are cleared and refilled, so their
                ' SelectedValueChanged handlers do not fire. The Finally block turns events back
                ' on even if a load throws.
                WFSV.IsSuppressEvents = True
                Try
                ' only if not initialised
                If Not _cfg.IsInitialised Then
                    ' clear filters first, and reset them
                    .ProductTypeIDFilterComboBox.SelectedValue = Nothing
                    ' The filters are cleared only on the first load. Later refreshes keep the
                    ' user's selections.
                    .ProductIDFilterComboBox.SelectedValue = Nothing
                    .ClientIDFilterComboBox.SelectedValue = Nothing
                    .JobIDFilterComboBox.SelectedValue = Nothing
                    ' Clear the search textbox
                    .DBSearchTextFilterTextBox.Value = Nothing
                End If

                ' The product type list is cached in FILTER_PANEL_DATA and then bound with its id
                ' as the value and its name as the display.
                FILTER_PANEL_DATA.ProductTypeID_CACHEITEM = RENNONOR.DataLayer.ProductType.Get(False)
                If Not FILTER_PANEL_DATA.ProductTypeID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ProductTypeID_CACHEITEM)
                .ProductTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductTypeID_CACHEITEM.Data, ZALRONOR.Common.DAL.Silos.ProductType.Fields.PRODUCTTYPEID, ZALRONOR.Common.DAL.Silos.ProductType.Fields.PRODUCTTYPENAME)
                ' Spawn Filter(s)
                If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then
                    ' The spawn product type is set only on the first load and after Initialize,
                    ' so that the value is in the bound list. It then drives the product list
                    ' below.
                    .ProductTypeIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.ProductTypeID
                End If
                'Client
                FILTER_PANEL_DATA.ClientID_CACHEITEM = RENNONOR.DataLayer.Client_SimpleList.Get(False)
                If Not FILTER_PANEL_DATA.ClientID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ClientID_CACHEITEM)
                ' The client list is always reloaded and does not depend on any other filter.
                .ClientIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ClientID_CACHEITEM.Data, Client_SimpleList.Fields.CLIENTID, Client_SimpleList.Fields.CLIENTNAME)

                ' only populates if we have a selected value, else clear
                If .ProductTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
                    ' The product list is filtered by the selected product type, so it is loaded
                    ' only once a product type is set.
                    FILTER_PANEL_DATA.ProductID_CACHEITEM = RENNONOR.DataLayer.Product_SimpleList.Get(False, .ProductTypeIDFilterComboBox.SelectedValue)
                    If Not FILTER_PANEL_DATA.ProductID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ProductID_CACHEITEM)
                    .ProductIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductID_CACHEITEM.Data, Product_SimpleList.Fields.PRODUCTID, Product_SimpleList.Fields.PRODUCTNAMEANDCODE)
                    ' Spawn Filter(s)
                    If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then
                        ' The spawn product is applied after the filtered product list is bound,
                        ' so the product must belong to the spawned product type.
                        .ProductIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.ProductID
                    End If

                    ' Turn Control on!
                    .ProductIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                Else
                    ' Turn Control off!
                    .ProductIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable
                End If

                ' only populates if we have a selected value, else clear
                If .ClientIDFilterComboBox.SelectedValue IsNot Nothing Then
                    ' The job list is filtered by the selected client, so it is loaded only when a
                    ' client is chosen.
                    FILTER_PANEL_DATA.JobID_CACHEITEM = RENNONOR.DataLayer.Job_SimpleList.Get(.ClientIDFilterComboBox.SelectedValue, True)
                    If Not FILTER_PANEL_DATA.JobID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.JobID_CACHEITEM)
                    .JobIDFilterComboBox.Initialize(FILTER_PANEL_DATA.JobID_CACHEITEM.Data, Job_SimpleList.Fields.JOBID, Job_SimpleList.Fields.JOBFULLNAME)
                    ' Turn Control on!
                    .JobIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                Else
                    ' Turn Control off!
                    .JobIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable
                End If

                Finally
                ' Events are turned back on before the filter button's permission is set below.
                WFSV.IsSuppressEvents = False
                End Try
                ' Activate Filters
                If _cfg.DataBinder.Filters_IsValid Then
                    ' The filter button is enabled only while the filters are valid and hidden
                    ' otherwise.
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
                End If
            End With
        End Sub
        Public Function Filters_IsValid() As Boolean
            With Me._cfg.Fields
                ' Only the product type is required. Client, job, product and search text may all
                ' be empty, so a set client with no product type still returns False.
                If .ProductTypeIDFilterComboBox.SelectedValue Is Nothing Then
                    Return False
                End If
                Return True
            End With
        End Function

#End Region

    End Class
End Namespace
