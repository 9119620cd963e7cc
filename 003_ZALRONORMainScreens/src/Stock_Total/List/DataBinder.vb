' Drives the current-total-stock list screen: it fills the filter controls, loads stock rows for
' the chosen filters into the grid and builds an Excel report from the same filter values. Every
' method reaches the screen's controls through the shared configuration's Fields.
' RefreshMainFilters prepares the filters, and sets their defaults on first load, before
' Refresh_Grid and ReportTab_BindReport read them. Refresh_Grid also merges rows held in the
' grid's ErrorData back into the freshly loaded table, so earlier row errors stay visible, and
' then clears ErrorData.
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.DAL.Silos
Imports ZALRONOR.Common.Structures

Namespace Stock_Total.List
Public Class DataBinder

#Region " Private "

    ''' <summary>
    ''' Supplies the screen's Fields, spawn parameters and initialisation flag, and also this binder
    ''' itself, which RefreshMainFilters calls back through.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

#End Region

#Region " Public "

    Property IsDirty As Boolean = False

#End Region

    Public Sub New(ByVal configuration As Configuration)

        _cfg = configuration

    End Sub
    ''' <summary>
    ''' Reloads the grid from the data layer using the current filter values, then re-applies any
    ''' pending error rows before binding.
    ''' </summary>
    Public Sub Refresh_Grid()
        With _cfg.Fields

            GRID_DATA.CacheItem =
                RENNONOR.DataLayer.Movement_CurrentTotalStock.Get(
                .DBSearchTextFilterTextBox.Value,
                .HasUnAllocatedStockFilterCheckBox.IsChecked,
                .LocationIDFilter,
                .ProductIDFilterComboBox.SelectedValue,
                .ProductTypeIDFilterComboBox.SelectedValue
                )
            ' A failed load raises ScreenDataException carrying the cache item, so nothing is
            ' bound to the grid.
            If Not GRID_DATA.CacheItem.Success Then Throw New ScreenDataException(GRID_DATA.CacheItem)
            .Grid.ControlPermissions.RuntimePermissionType = PermissionType.Write
            Dim table As Data.DataTable = GRID_DATA.CacheItem.Data
            ' These bookkeeping columns are added after the load, so each fresh row starts valid,
            ' not deleted, unchanged and with no error. They must exist before the ItemArray
            ' copies below, which fill the columns by position.
            table.Columns.Add(New Data.DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
            table.Columns.Add(New Data.DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            table.Columns.Add(New Data.DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            table.Columns.Add(New Data.DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            table.Columns.Add(New Data.DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})
            If .Grid.ErrorData IsNot Nothing Then
                Dim errorRows As New List(Of String)
                For Each row As Data.DataRow In .Grid.ErrorData.Rows
                    ' Error rows are matched to fresh rows by ProductID; a row with no ProductID
                    ' is treated as new.
                    Dim id As Integer? = row.Field(Of Integer?)(Fields.Grid_Columns.ProductID.ColumnName)
                    If id.HasValue Then
                        Dim rowMatch = From r As Data.DataRow In table.Rows Where r.Field(Of Integer?)(Fields.Grid_Columns.ProductID.ColumnName) = id Select r
                        If rowMatch.Any = False Then
                            ' The row has vanished from the fresh data, so a line such as
                            ' "ProductID: 12" followed by its error text is queued for the message
                            ' shown after the loop.
                            errorRows.Add(String.Format("{0}: {1}{2}", Fields.Grid_Columns.ProductID.ColumnName, id, vbNewLine & row.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)))
                        Else
                            ' Overwrites the fresh row with the error row's values, so the user's
                            ' edits and error flags reappear.
                            table.Rows(table.Rows.IndexOf(rowMatch(0))).ItemArray = row.ItemArray
                        End If
                    Else
                        ' Rows without an ID cannot be matched, so they are inserted at the top of
                        ' the grid.
                        Dim new_row = table.NewRow
                        new_row.ItemArray = row.ItemArray
                        table.Rows.InsertAt(new_row, 0)
                    End If
                Next
                If errorRows.Count > 0 Then RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbNewLine & vbNewLine, vbNewLine & vbNewLine, String.Join(vbNewLine, errorRows.ToArray)))
                ' For example, with 3 error rows of which 1 was unmatched, 3 > 1 holds, so at
                ' least one error is on the grid and the error button becomes StaticText. If all 3
                ' were unmatched, it is set to Modal instead.
                If .Grid.ErrorData.Rows.Count > errorRows.Count Then
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.StaticText
                Else
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Modal
                End If
                ' The grid now holds restored, unsaved rows.
                .Grid.IsDirty = True
            Else
                Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Modal
                .Grid.IsDirty = False
            End If
            ' Cleared so the next refresh does not apply the same errors again.
            .Grid.ErrorData = Nothing

            .Grid.RefreshGrid(table, Nothing)
            ' Applied after binding, so the Write permission set earlier takes effect on the new
            ' rows.
            .Grid.ControlPermissions.ApplyPermissionType()


        End With
    End Sub

#Region " Filters Panel "

    Public Sub RefreshMainFilters()

        With _cfg.Fields

            'This is the earliest we can safely start to suppress events
            WFSV.IsSuppressEvents = True
            Try

            ' On first load every filter is reset before the lookups are bound.
            If Not _cfg.IsInitialised Then
                .ProductTypeIDFilterComboBox.SelectedValue = Nothing
                .ProductIDFilterComboBox.SelectedValue = Nothing
                .DBSearchTextFilterTextBox.Value = Nothing
                .HasUnAllocatedStockFilterCheckBox.IsChecked = False
                .LocationIDFilter = Nothing
            End If


            FILTER_PANEL_DATA.ProductTypeID_CACHEITEM = RENNONOR.DataLayer.ProductType.Get(False, False)
            If Not FILTER_PANEL_DATA.ProductTypeID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ProductTypeID_CACHEITEM)
            .ProductTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductTypeID_CACHEITEM.Data, Common.DAL.Silos.ProductType.Fields.PRODUCTTYPEID, Common.DAL.Silos.ProductType.Fields.PRODUCTTYPENAME)
            ' When the screen is spawned with a value, the product type is preselected. Otherwise
            ' the first load defaults to allocated-only stock at the depot location.
            If Not _cfg.IsInitialised Then If _cfg.SpawnParameters.HasSpawnCallValue Then .ProductTypeIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.ProductTypeID
            If Not _cfg.IsInitialised Then If Not _cfg.SpawnParameters.HasSpawnCallValue Then .HasUnAllocatedStockFilterCheckBox.IsChecked = False
            If Not _cfg.IsInitialised Then If Not _cfg.SpawnParameters.HasSpawnCallValue Then .LocationIDFilter = ZALRONOR.Common.DAL.Constants.Enums.Location.ZALRONORDepot

            ' The product list depends on the product type, so it is only loaded and made writable
            ' once a type is selected. Otherwise it is shown as static text.
            If .ProductTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
                FILTER_PANEL_DATA.ProductID_CACHEITEM = RENNONOR.DataLayer.Product_SimpleList.Get(False, .ProductTypeIDFilterComboBox.SelectedValue)
                If Not FILTER_PANEL_DATA.ProductID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ProductID_CACHEITEM)
                .ProductIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductID_CACHEITEM.Data, Common.DAL.Silos.Product_SimpleList.Fields.PRODUCTID, Common.DAL.Silos.Product_SimpleList.Fields.PRODUCTNAMEANDCODE)
                If Not _cfg.IsInitialised Then If _cfg.SpawnParameters.HasSpawnCallValue Then .ProductIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.ProductID
                .ProductIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Write
            Else
                .ProductIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.StaticText
            End If

            Finally
            ' Events are turned back on even if a lookup throws.
            WFSV.IsSuppressEvents = False
            End Try

            ' Filters_IsValid returns True, so the filter button always gets Write.
            If _cfg.DataBinder.Filters_IsValid Then
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Write
            Else
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Modal
            End If


        End With

    End Sub
    ''' <summary>
    ''' Returns True unconditionally; the With block reads no field.
    ''' </summary>
    Public Function Filters_IsValid() As Boolean

        With _cfg.Fields

            Return True

        End With

    End Function

#End Region

#Region " Report "

    Public Sub ReportTab_BindReport()

        With _cfg.Fields

            Try
                ' The report takes the same five filter values as the grid query, but the product
                ' type comes first here.
                .Report_TabReport = New Common.Reports.StockTotal.Excel.Report(.ProductTypeIDFilterComboBox.SelectedValue,
                                                                             .ProductIDFilterComboBox.SelectedValue,
                                                                             .DBSearchTextFilterTextBox.Value,
                                                                        .HasUnAllocatedStockFilterCheckBox.IsChecked,
                                                                        .LocationIDFilter
                                                                             )
            Catch ex As CacheItemException
                ' Only CacheItemException is caught: the report is cleared and the user sees its
                ' message. Other exceptions propagate.
                .Report_TabReport = Nothing
                RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(ex.UserErrorMessage)
            End Try

        End With


    End Sub

#End Region


End Class
End Namespace
