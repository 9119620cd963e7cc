' Loads the data for the stock list screen: the filter combo lists, the current stock grid and the
' Excel report, all driven by the current filter values in the configuration's Fields. Each data
' layer call returns a cache item whose Success flag is checked. A failure throws
' ScreenDataException, which Configuration.Refresh catches and turns into abort-and-close.
' Refresh_Grid merges any rows held in Grid.ErrorData back into the freshly fetched table.
' RefreshMainFilters repopulates the combos with WFSV.IsSuppressEvents set, and on the first
' refresh it resets the filters and applies the spawn values.
Option Explicit On
Imports ZALRONOR.Common
Imports ZALRONOR.Common.DAL.Silos
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Structures
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Namespace Stock_Manage.List

    Public Class DataBinder

        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Configuration.Refresh reads this flag, and while it is True the filters are reloaded on
        ''' every refresh.
        ''' </summary>
        Public Property IsDirty As Boolean = False

        Public Sub New(ByVal configuration As Configuration)
            _cfg = configuration
        End Sub

        Public Sub Refresh_Grid()

            With _cfg.Fields
                ' The arguments go in this order: search text, Nothing, product, product type,
                ' stock location. The report constructor below takes the same filters in a
                ' different order.
                Grid_DATA.CacheItem = RENNONOR.DataLayer.Movement_CurrentStock.Get(.DBSearchTextFilterTextBox.Value, Nothing, .ProductIDFilterComboBox.SelectedValue, .ProductTypeIDFilterComboBox.SelectedValue, .StockLocationIDFilterComboBox.SelectedValue)
                If Not Grid_DATA.CacheItem.Success Then
                    Throw New ScreenDataException(Grid_DATA.CacheItem)
                End If

                .Grid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled

                Dim tbl = Grid_DATA.CacheItem.Data


                'NOTE
                ' Add grid columns that are not set in search proc


                tbl.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                tbl.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                tbl.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                tbl.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                tbl.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                ' Each held error row is handled in one of three ways. A row with a ProductID
                ' found in the fresh table overwrites that row's values. A row with a ProductID
                ' that is no longer present is only listed in the message. A row with a null
                ' ProductID is inserted at the top.
                If .Grid.ErrorData IsNot Nothing Then
                    Dim errorMsgs As New List(Of String)
                    For Each errorRow As DataRow In .Grid.ErrorData.Rows
                        Dim productID? As Int32 = errorRow.Field(Of Int32?)(Fields.Grid_Columns.ProductID.ColumnName)
                        If productID IsNot Nothing Then

                            ' This query is deferred, so it is evaluated again for Any and again
                            ' for tableRow(0).
                            Dim tableRow = From row As DataRow In tbl.Rows Where row.Field(Of Int32?)(Fields.Grid_Columns.ProductID.ColumnName) = productID Select row
                            If Not tableRow.Any() Then
                                errorMsgs.Add($"{Fields.Grid_Columns.ProductID.ColumnName}: {productID}{vbCrLf + errorRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)}")
                            Else
                                ' Copying ItemArray requires the error row to share the table's
                                ' column layout, including the five columns added above.
                                tbl.Rows(tbl.Rows.IndexOf(tableRow(0))).ItemArray = errorRow.ItemArray
                            End If
                        Else
                            Dim newRow As DataRow
                            newRow = tbl.NewRow
                            newRow.ItemArray = errorRow.ItemArray
                            tbl.Rows.InsertAt(newRow, 0)
                        End If

                    Next
                    If errorMsgs.Count > 0 Then
                        MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf + vbCrLf}Rows affected:{vbCrLf + vbCrLf}{String.Join(vbCrLf, errorMsgs.ToArray())}", False)
                    End If
                    ' Example: with 3 error rows of which 1 is unmatched, 3 > 1, so the error
                    ' button column is shown disabled. If all 3 are unmatched, 3 > 3 is false, so
                    ' it is hidden, because no error row reached the grid.
                    If .Grid.ErrorData.Rows.Count > errorMsgs.Count Then
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                    Else
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
                    End If
                    ' When error rows were merged back, the grid is marked dirty.
                    .Grid.IsDirty = True
                Else
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
                    .Grid.IsDirty = False
                End If
                ' ErrorData is cleared after the merge, so the next refresh does not merge the
                ' same rows again.
                .Grid.ErrorData = Nothing

                .Grid.RefreshGrid(tbl)
                .Grid.ControlPermissions.ApplyPermissionType()
            End With

        End Sub

        Public Sub RefreshMainFilters()

            With _cfg.Fields

                WFSV.IsSuppressEvents = True
                Try

                ' The filter values are reset only before the first ShowScreen completes. Later
                ' refreshes keep the user's choices.
                If Not _cfg.IsInitialised Then
                    .StockLocationIDFilterComboBox.SelectedValue = Nothing
                    .ProductTypeIDFilterComboBox.SelectedValue = Nothing
                    .ProductIDFilterComboBox.SelectedValue = Nothing
                    .DBSearchTextFilterTextBox.Value = Nothing
                End If

                FILTER_PANEL_DATA.StockLocationID_CACHEITEM = RENNONOR.DataLayer.StockLocation.Get(False, Nothing)
                If Not FILTER_PANEL_DATA.StockLocationID_CACHEITEM.Success Then
                    Throw New ScreenDataException(FILTER_PANEL_DATA.StockLocationID_CACHEITEM)
                End If
                .StockLocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.StockLocationID_CACHEITEM.Data, ZALRONOR.Common.DAL.Silos.StockLocation.Fields.STOCKLOCATIONID, ZALRONOR.Common.DAL.Silos.StockLocation.Fields.STOCKLOCATIONNAME)

                FILTER_PANEL_DATA.ProductTypeID_CACHEITEM = RENNONOR.DataLayer.ProductType.Get(False, False)
                If Not FILTER_PANEL_DATA.ProductTypeID_CACHEITEM.Success Then
                    Throw New ScreenDataException(FILTER_PANEL_DATA.ProductTypeID_CACHEITEM)
                End If
                .ProductTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductTypeID_CACHEITEM.Data, ZALRONOR.Common.DAL.Silos.ProductType.Fields.PRODUCTTYPEID, ZALRONOR.Common.DAL.Silos.ProductType.Fields.PRODUCTTYPENAME)

                ' The spawn ProductTypeID is applied after the type list is loaded and before the
                ' product list is fetched, so the products come back filtered by it.
                If Not _cfg.IsInitialised Then
                    If _cfg.SpawnParameters.HasSpawnCallValue Then
                        .ProductTypeIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.ProductTypeID
                    End If
                End If

                ' The product list depends on the selected type. With no type selected, the
                ' product combo is disabled and its list is left as it is.
                If .ProductTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
                    FILTER_PANEL_DATA.ProductID_CACHEITEM = RENNONOR.DataLayer.Product_SimpleList.Get(False, .ProductTypeIDFilterComboBox.SelectedValue)
                    If Not FILTER_PANEL_DATA.ProductID_CACHEITEM.Success Then
                        Throw New ScreenDataException(FILTER_PANEL_DATA.ProductID_CACHEITEM)
                    End If
                    .ProductIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductID_CACHEITEM.Data, Product_SimpleList.Fields.PRODUCTID, Product_SimpleList.Fields.PRODUCTNAMEANDCODE)
                    If Not _cfg.IsInitialised Then
                        If _cfg.SpawnParameters.HasSpawnCallValue Then
                            .ProductIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.ProductID
                        End If
                    End If
                    .ProductIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                Else
                    .ProductIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                End If

                Finally
                ' Because this sits in a Finally, event suppression is lifted even when a load
                ' above throws.
                WFSV.IsSuppressEvents = False
                End Try

                ' _cfg.DataBinder is this same instance.
                If _cfg.DataBinder.Filters_IsValid() Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
                End If

            End With

        End Sub

        ''' <summary>
        ''' This returns True for every filter state, so the filter button is enabled and Refresh
        ''' never takes its invalid-filter branch.
        ''' </summary>
        Public Function Filters_IsValid() As Boolean

            With _cfg.Fields

                Return True

            End With

        End Function

        Public Sub ReportTab_BindReport()
            With _cfg.Fields
                Try
                    ' A CacheItemException leaves no report and shows its user message. Any other
                    ' exception propagates to the Catch in Configuration.Refresh.
                    .Report_TabReport = New ZALRONOR.Common.Reports.CurrentStock.Excel.Report(.StockLocationIDFilterComboBox.SelectedValue, .ProductTypeIDFilterComboBox.SelectedValue, .ProductIDFilterComboBox.SelectedValue, .DBSearchTextFilterTextBox.Value)
                Catch ex As CacheItemException
                    .Report_TabReport = Nothing
                    MessageBoxHelper.ShowOK(ex.UserErrorMessage, False)
                End Try
            End With
        End Sub

    End Class

End Namespace
