' Loads filter state and data for the product kit list. RefreshMainFilters sets the filter
' controls and the Filter button's permission. Refresh_Grid fetches products for the current
' filters and merges any pending row errors into the grid. ReportTab_BindReport builds the Excel
' report from the same three filter values. All state lives in the Fields of the owning
' Configuration, and data failures are raised as exceptions for the caller.
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers
Imports ZALRONOR.Common.Helpers

Namespace ProductSelection.List
Public Class DataBinder
  Private ReadOnly _cfg As Configuration

  Public Sub New(configuration As Configuration)
    _cfg = configuration
  End Sub
  Public Property IsDirty As Boolean = False

  Public Sub Refresh_Grid()
    With _cfg.Fields
      Grid_DATA.CacheItem = RENNONOR.DataLayer.Product_List.Get(.DBSearchTextFilterTextBox.Value, .IsActiveFilterCheckBox.IsChecked, False, False, .IsProductSelectionFilter, Nothing, Nothing)
      ' A failed fetch stops here with ScreenDataException, before the grid is touched.
      If Not Grid_DATA.CacheItem.Success Then Throw New Common.Structures.ScreenDataException(Grid_DATA.CacheItem, False)
      .Grid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
      Dim t As DataTable = Grid_DATA.CacheItem.Data

      ' Bookkeeping columns are added to the fetched table, with defaults marking every row valid,
      ' unchanged and error-free. Error rows copied in below must share this column layout, since
      ' whole ItemArrays are assigned.
      t.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
      t.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
      t.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
      t.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
      t.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

      If .Grid.ErrorData IsNot Nothing Then
        Dim rowsNotFound As New List(Of String)
        For Each errorDataRow As DataRow In .Grid.ErrorData.Rows
          Dim id As Integer? = errorDataRow.Field(Of Integer?)(Fields.Grid_Columns.ProductID.ColumnName)
          ' A row with a ProductID replaces the first fetched row with that ID, or is listed as
          ' not found; a row without one is inserted at the top as a new row.
          If id.HasValue Then
            Dim selectedRow = From row As DataRow In t.Rows Where row.Field(Of Integer?)(Fields.Grid_Columns.ProductID.ColumnName) = id Select row

            If Not selectedRow.Any Then
              rowsNotFound.Add(String.Format("{0}: {1}{2}", Fields.Grid_Columns.ProductID.ColumnName, id, vbCrLf & errorDataRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)))
            Else
              t.Rows(t.Rows.IndexOf(selectedRow(0))).ItemArray = errorDataRow.ItemArray
            End If
          Else
            Dim newRow As DataRow = t.NewRow()
            newRow.ItemArray = errorDataRow.ItemArray
            t.Rows.InsertAt(newRow, 0)
          End If
        Next

        If rowsNotFound.Count > 0 Then MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbCrLf & vbCrLf, vbCrLf & vbCrLf, String.Join(vbCrLf, rowsNotFound.ToArray())), False)
        ' For example, 3 error rows with 1 not found gives 3 > 1, so the error button column is
        ' read-only; 2 rows with both not found gives 2 > 2, which is false, so it is hidden.
        If .Grid.ErrorData.Rows.Count > rowsNotFound.Count Then Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly Else Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
        .Grid.IsDirty = True
      Else
        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
        .Grid.IsDirty = False
      End If

      ' Cleared after merging so the same errors are not applied again on the next refresh.
      .Grid.ErrorData = Nothing
      .Grid.RefreshGrid(t, Nothing)
      .Grid.ControlPermissions.ApplyPermissionType()
    End With
  End Sub
  Public Sub RefreshMainFilters()
    With _cfg.Fields
      WFSV.IsSuppressEvents = True
      If Not _cfg.IsInitialised Then
        .DBSearchTextFilterTextBox.Value = Nothing
        .IsActiveFilterCheckBox.IsChecked = False
        .IsProductSelectionFilter = False
      End If
      ' Only on the first load without a spawn value do Active and the product selection filter
      ' default to on; a spawned screen keeps both off.
      If Not _cfg.IsInitialised Then If Not _cfg.SpawnParameters.HasSpawnCallValue Then .IsActiveFilterCheckBox.IsChecked = True
      If Not _cfg.IsInitialised Then If Not _cfg.SpawnParameters.HasSpawnCallValue Then .IsProductSelectionFilter = True
      WFSV.IsSuppressEvents = False

      If _cfg.DataBinder.Filters_IsValid Then .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Else .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
    End With
  End Sub
  Public Function Filters_IsValid() As Boolean
    With _cfg.Fields
      Return True
    End With
  End Function
  Public Sub ReportTab_BindReport()
    With _cfg.Fields
      Try
        .Report_TabReport = New Common.Reports.ProductSelection.Excel.Report(.DBSearchTextFilterTextBox.Value, .IsActiveFilterCheckBox.IsChecked, .IsProductSelectionFilter)
      Catch ex As Common.Structures.CacheItemException
        .Report_TabReport = Nothing
        MessageBoxHelper.ShowOK(ex.UserErrorMessage, False)
      End Try
    End With
  End Sub
End Class
End Namespace
