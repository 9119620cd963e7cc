' Loads data through RENNONOR.DataLayer into the FILTER_PANEL_DATA and Grid_DATA caches and binds
' it to the controls in the owning Configuration's Fields. Refresh_Grid queries the product list
' with the current filter values, adds bookkeeping columns, merges rows held in Grid.ErrorData and
' binds the table to the grid. RefreshMainFilters refills the product type and supplier combo
' boxes and sets the filter defaults before the screen is initialised. ReportTab_BindReport builds
' the Excel report from the same filter values. A failed data-layer result raises
' ScreenDataException.
Imports ZALRONOR.Common
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Structures
Imports RalnoRo
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings

Namespace Product.List
Public Class DataBinder

#Region "Member Variables"
    Private ReadOnly _cfg As Configuration
#End Region

#Region "Constructors"
    Public Sub New(ByVal configuration As Configuration)
        _cfg = configuration
    End Sub
#End Region

#Region "Queries"

    Public Sub Refresh_Grid()
        With _cfg.Fields
            Grid_DATA.CacheItem = RENNONOR.DataLayer.Product_List.Get(.DBSearchTextFilterTextBox.Value, .IsActiveFilterCheckBox.IsChecked, .IsConsumableFilterCheckBox.IsChecked, .IsNotProductSelectionFilter, False, .ProductTypeIDFilterComboBox.SelectedValue, .SupplierIDFilterComboBox.SelectedValue)
            ' A failed result is thrown as a ScreenDataException carrying the cache item, before
            ' any permission or column change is made.
            If Not Grid_DATA.CacheItem.Success Then
                Throw New ScreenDataException(Grid_DATA.CacheItem, False)
            End If

            'Data security
            .Grid.ControlPermissions.RuntimePermissionType = WinForms.Security.PermissionType.Enabled

            Dim gridTable As DataTable = CType(Grid_DATA.CacheItem.Data, DataTable)

            'Grid non field columns
            gridTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
            gridTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            gridTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            gridTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            gridTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

            'Re-add any rows in error
            If .Grid.ErrorData IsNot Nothing Then
                Dim listOfRowsError As New List(Of String)
                For Each rowWithError As DataRow In .Grid.ErrorData.Rows
                    Dim productID = rowWithError.Field(Of Int32?)(Fields.Grid_Columns.ProductID.ColumnName)
                    If productID.HasValue Then
                        'Get row from selected data table
                        Dim results = From row As DataRow In gridTable.Rows Where row.Field(Of Int32?)(Fields.Grid_Columns.ProductID.ColumnName) = productID Select row
                        If Not results.Any Then
                            'Show message if no row found
                            listOfRowsError.Add(String.Format("{0}: {1}{2}", Fields.Grid_Columns.ProductID.ColumnName, productID, vbNewLine & rowWithError.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)))
                        Else
                            'Update row from selected data table with error row values
                            gridTable.Rows(gridTable.Rows.IndexOf(results(0))).ItemArray = rowWithError.ItemArray
                        End If
                    Else
                        'Copy new row from error data and add it to the selected data table
                        Dim row As DataRow = gridTable.NewRow
                        row.ItemArray = rowWithError.ItemArray
                        gridTable.Rows.InsertAt(row, 0)
                    End If

                Next

                If listOfRowsError.Count > 0 Then
                    MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbNewLine & vbNewLine, vbNewLine & vbNewLine, String.Join(vbNewLine, listOfRowsError.ToArray)), False)
                End If

                ' Example: with 3 error rows of which 1 was not found, 3 > 1 and the error button
                ' column is Disabled; if all 3 were missing it would be Hidden. Rows without a
                ' ProductID count as shown.
                If .Grid.ErrorData.Rows.Count > listOfRowsError.Count Then
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Disabled
                Else
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Hidden
                End If

                ' The grid is marked dirty whenever error rows were merged back, and clean
                ' otherwise.
                .Grid.IsDirty = True
            Else
                Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Hidden
                .Grid.IsDirty = False
            End If

            ' Cleared after the merge so that a later refresh does not apply the same error rows
            ' again.
            .Grid.ErrorData = Nothing

            'Bind collection to grid control
            .Grid.RefreshGrid(gridTable, Nothing)

            'Set grid and dependent control permissions
            .Grid.ControlPermissions.ApplyPermissionType()

        End With
    End Sub


    ''' <summary>
    ''' Refresh the main filter controls. 
    ''' </summary>
    ''' <remarks>
    ''' This method should be called from the Refresh method.
    ''' </remarks>
    Public Sub RefreshMainFilters()
        With _cfg.Fields
            ' The suppress flag is raised while filter values and combo contents change. The
            ' Finally lowers it even when a data-layer call throws.
            WFSV.IsSuppressEvents = True
            Try

            'Set default values on intial load
            If Not _cfg.IsInitialised Then
                .ProductTypeIDFilterComboBox.SelectedValue = Nothing
                .SupplierIDFilterComboBox.SelectedValue = Nothing
                .IsConsumableFilterCheckBox.IsChecked = False
                .DBSearchTextFilterTextBox.Value = Nothing
                .IsActiveFilterCheckBox.IsChecked = False
                .IsNotProductSelectionFilter = False
            End If

            'Refresh the child controls of the parent filter settings and reset values if first load
            FILTER_PANEL_DATA.ProductTypeID_CACHEITEM = RENNONOR.DataLayer.ProductType.Get(False, True)
            If Not FILTER_PANEL_DATA.ProductTypeID_CACHEITEM.Success Then
                Throw New ScreenDataException(FILTER_PANEL_DATA.ProductTypeID_CACHEITEM, False)
            End If
            .ProductTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductTypeID_CACHEITEM.Data, DAL.Silos.ProductType.Fields.PRODUCTTYPEID, DAL.Silos.ProductType.Fields.PRODUCTTYPENAME)

            FILTER_PANEL_DATA.SupplierID_CACHEITEM = RENNONOR.DataLayer.Supplier_SimpleList.Get(True)
            If Not FILTER_PANEL_DATA.SupplierID_CACHEITEM.Success Then
                Throw New ScreenDataException(FILTER_PANEL_DATA.SupplierID_CACHEITEM, False)
            End If
            .SupplierIDFilterComboBox.Initialize(FILTER_PANEL_DATA.SupplierID_CACHEITEM.Data, DAL.Silos.Supplier_SimpleList.Fields.SUPPLIERID, DAL.Silos.Supplier_SimpleList.Fields.SUPPLIERNAME)

            'Set initial values
            If Not _cfg.IsInitialised Then
                ' Example: a first load without a spawn call value ends with IsConsumable False,
                ' IsActive True and IsNotProductSelectionFilter True; with a spawn call value, all
                ' three keep the False set above.
                If Not _cfg.SpawnParameters.HasSpawnCallValue Then
                    .IsConsumableFilterCheckBox.IsChecked = False
                End If
            End If
            If Not _cfg.IsInitialised Then
                If Not _cfg.SpawnParameters.HasSpawnCallValue Then
                    .IsActiveFilterCheckBox.IsChecked = True
                End If
            End If
            If Not _cfg.IsInitialised Then
                If Not _cfg.SpawnParameters.HasSpawnCallValue Then
                    .IsNotProductSelectionFilter = True
                End If
            End If

            Finally
            WFSV.IsSuppressEvents = False
            End Try

            ' Runs after events are restored. The Filter button is Enabled when Filters_IsValid is
            ' True and Hidden otherwise.
            If _cfg.DataBinder.Filters_IsValid Then
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Enabled
            Else
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Hidden
            End If

        End With
    End Sub

    ''' <summary>
    ''' Returns True on every call and reads no field. Refresh and RefreshMainFilters use it to
    ''' decide whether the content and the Filter button show.
    ''' </summary>
    Public Function Filters_IsValid() As Boolean
        With _cfg.Fields

            Return True
        End With
    End Function

#End Region

#Region "Reports"
    Public Sub ReportTab_BindReport()
        With _cfg.Fields
            ' A CacheItemException leaves no report and shows its user message. Any other
            ' exception propagates to Configuration.Refresh, which aborts the screen.
            Try
                .Report_TabReport = New Reports.Product.Excel.Report(.ProductTypeIDFilterComboBox.SelectedValue, .SupplierIDFilterComboBox.SelectedValue, .IsConsumableFilterCheckBox.IsChecked, .DBSearchTextFilterTextBox.Value, .IsActiveFilterCheckBox.IsChecked, .IsNotProductSelectionFilter)
            Catch cse As CacheItemException
                .Report_TabReport = Nothing
                MessageBoxHelper.ShowOK(cse.UserErrorMessage, False)
            End Try
        End With
    End Sub
#End Region

#Region "Calculations"

#End Region

    Public Property IsDirty As Boolean = False

End Class
End Namespace
