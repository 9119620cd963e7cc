' Binds a user-role list grid to rows loaded through the data layer and writes the grid's edits
' back. Refresh_Grid loads the rows, adds bookkeeping columns, and merges in any rows a previous
' save left in the grid's ErrorData, which decides whether the error button shows and whether the
' grid stays dirty. Grid_Save sends deletes first, then saves, and copies every failed row with
' its message into ErrorData so that the next Refresh_Grid shows it again. RefreshMainFilters sets
' the filter mode before initialisation and shows the filter button when Filters_IsValid passes.
Imports ZALRONOR.Common
Imports ZALRONOR.Common.Framework.DAL.SQLBuilder
Imports DAL = ZALRONOR.Common.DAL
Imports Silo = ZALRONOR.Common.DAL.Silos
Imports Security = RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers

Namespace DBUserRole.List
  Public Class DataBinder

    ''' <summary>
    ''' Supplies Fields, SpawnParameters, the initialisation state and the DataBinder that every
    ''' method works through; it is set once, in the constructor.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    Public Property IsDirty As Boolean = False

    Public Sub New(configuration As Configuration)
      _cfg = configuration
    End Sub

    Public Sub Refresh_Grid()
      Dim f = _cfg.Fields
      Grid_DATA.CacheItem = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBUserRole.Get(False, False, f.IsUserDefinedFilter)
      ' A failed load stops here, before any column is added to the returned table.
      If Not Grid_DATA.CacheItem.Success Then Throw New Structures.ScreenDataException(Grid_DATA.CacheItem, False)

      Dim table As DataTable = Grid_DATA.CacheItem.Data
      f.Grid.ControlPermissions.RuntimePermissionType = Security.PermissionType.Optional
      ' Adds five bookkeeping columns, so each fetched row starts valid, not deleted, unchanged,
      ' with no error flag and empty error text. They must exist before error rows are merged,
      ' because ItemArray assignment copies values by position.
      table.Columns.Add(New DataColumn(ZALRONOR.Main.Screens.DBUserRole.List.Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
      table.Columns.Add(New DataColumn(ZALRONOR.Main.Screens.DBUserRole.List.Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
      table.Columns.Add(New DataColumn(ZALRONOR.Main.Screens.DBUserRole.List.Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
      table.Columns.Add(New DataColumn(ZALRONOR.Main.Screens.DBUserRole.List.Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
      table.Columns.Add(New DataColumn(ZALRONOR.Main.Screens.DBUserRole.List.Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

      If f.Grid.ErrorData IsNot Nothing Then
        Dim unmatchedKeys As New List(Of String)
        For Each row As DataRow In f.Grid.ErrorData.Rows
          ' An error row without a UserRoleID never reached the database, so it goes back in at
          ' the top of the grid.
          Dim UserRoleID As Integer? = row.Field(Of Integer?)(Fields.Grid_Columns.UserRoleID.ColumnName)
          If Not UserRoleID.HasValue Then
            Dim newRow = table.NewRow()
            newRow.ItemArray = row.ItemArray
            table.Rows.InsertAt(newRow, 0)
          Else
            ' A table row whose id is null never matches, because nullable equality then yields
            ' Nothing, which the Where clause treats as false.
            Dim targetRows As IEnumerable(Of DataRow) = From n As DataRow In table.Rows Where n.Field(Of Integer?)(Fields.Grid_Columns.UserRoleID.ColumnName) = UserRoleID Select n
            If Not targetRows.Any Then
              ' Each unmatched row adds the key column name and its id, then a line break and the
              ' row's error text, to the message shown below.
              unmatchedKeys.Add($"{Fields.Grid_Columns.UserRoleID.ColumnName}: {UserRoleID}" & vbCrLf & row.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName))
            Else
              ' Only the first matching row is overwritten, which brings in the error flag and
              ' error text from the failed save.
              Dim targetRow = targetRows.ElementAtOrDefault(0)
              table.Rows(table.Rows.IndexOf(targetRow)).ItemArray = row.ItemArray
            End If
          End If
        Next

        If unmatchedKeys.Count > 0 Then MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}" & String.Join(vbCrLf, unmatchedKeys.ToArray()), False)

        ' With 3 error rows and 3 unmatched, the error button is hidden and the grid is not dirty.
        ' With 3 rows and 1 unmatched, the button stays visible as read-only and the grid stays
        ' dirty, so the next save retries the merged rows.
        If f.Grid.ErrorData.Rows.Count > unmatchedKeys.Count Then
          Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.ReadOnly
        Else
          Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
        End If

        ' Inserting stays blocked while failed rows are on show.
        f.Grid.IsInsertable = False
        f.Grid.IsDirty = f.Grid.ErrorData.Rows.Count > unmatchedKeys.Count
      Else
        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
        f.Grid.IsInsertable = True
        f.Grid.IsDirty = False
      End If
      ' ErrorData is cleared, so each set of errors is merged only once. Grid_Save builds a new
      ' one on the next failure.
      f.Grid.ErrorData = Nothing
      f.Grid.RefreshGrid(table, Nothing)

      f.Grid.ControlPermissions.ApplyPermissionType()

    End Sub

    Public Sub RefreshMainFilters()
      Dim f = _cfg.Fields
      ' Events are held off while the filter flag is set.
      WFSV.IsSuppressEvents = True

      ' Before initialisation, the filter is user-defined only when the screen was not spawned
      ' with a call value.
      If Not _cfg.IsInitialised Then f.IsUserDefinedFilter = False

      If Not _cfg.IsInitialised Then If Not _cfg.SpawnParameters.HasSpawnCallValue Then f.IsUserDefinedFilter = True
      WFSV.IsSuppressEvents = False

      ' Filters_IsValid returns True in every case, so the filter button is always given the
      ' Optional permission.
      If _cfg.DataBinder.Filters_IsValid() Then
        f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Optional
      Else
        f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Hidden
      End If
      f = Nothing
    End Sub

    Public Function Filters_IsValid() As Boolean
      Dim f = _cfg.Fields
      Return True
    End Function

    Public Function Grid_Save() As Boolean
      Dim f = _cfg.Fields
      ' When the grid is not dirty, nothing is sent and the counters are not reset. The result
      ' then rests on IsSuccess alone.
      If f.Grid.IsDirty Then
        f.Grid.ResetCounts()
        ' A null IsDeleted value counts as not deleted.
        For Each deletedRow As DataRow In f.Grid.Data.AsEnumerable().Where(Function(r) r.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName).GetValueOrDefault).Select(Function(r) r)
          Dim delprocresult As DAL.Framework.ProcResult = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBUserRole.Delete(deletedRow.Field(Of Integer?)(DAL.Silos.DBUserRole.Fields.USERROLEID))
          If Not delprocresult.Success Then
            If delprocresult.IsNotValidation Then MainForm.LogScreenProcResultError(delprocresult)
            deletedRow.SetField(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, delprocresult.UserErrorMessage)
            deletedRow.SetField(Of Boolean)(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
            ' ErrorData is made on the first failure as an empty clone of the grid data. This
            ' keeps the column layout that Refresh_Grid copies back by position.
            If f.Grid.ErrorData Is Nothing Then f.Grid.ErrorData = f.Grid.Data.Clone
            f.Grid.ErrorData.ImportRow(deletedRow)
            f.Grid.ErrorCount += 1
          Else
            f.Grid.SuccessCount += 1
          End If
        Next
        ' Picks changed rows that are not deleted. A null flag on either column makes the
        ' condition Nothing, which GetValueOrDefault turns into False, so the row is skipped.
        For Each changedRow As DataRow In f.Grid.Data.AsEnumerable().Where(Function(r)
                                                                             Dim hasChanged As Boolean? = r.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName)
                                                                             Dim isNonDelete As Boolean? = r.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName)
                                                                             isNonDelete = Not isNonDelete
                                                                             Return (hasChanged AndAlso isNonDelete).GetValueOrDefault()
                                                                           End Function).[Select](Function(r As DataRow) r)
          ' The id is Nothing for rows added in the grid that have not been saved yet.
          Dim ProcResult As DAL.Framework.ProcResult = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBUserRole.Save(changedRow.Field(Of Integer?)(DAL.Silos.DBUserRole.Fields.USERROLEID), changedRow.Field(Of String)(DAL.Silos.DBUserRole.Fields.USERROLENAME))
          If Not ProcResult.Success Then
            If ProcResult.IsNotValidation Then MainForm.LogScreenProcResultError(ProcResult)
            changedRow.SetField(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, ProcResult.UserErrorMessage)
            changedRow.SetField(Of Boolean)(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
            If f.Grid.ErrorData Is Nothing Then f.Grid.ErrorData = f.Grid.Data.Clone
            f.Grid.ErrorData.ImportRow(changedRow)
            f.Grid.ErrorCount += 1
          Else
            f.Grid.SuccessCount += 1
          End If
        Next
      End If

      ' IsSuccess is read after the counters were reset and then raised once for each row sent.
      Return f.Grid.IsSuccess
    End Function

  End Class
End Namespace
