' Loads the data shown by the Role Permissions list. RefreshMainFilters fills the user role and
' security group combo boxes from the data layer. Refresh_Grid fetches the rows for those
' selections, adds bookkeeping columns, merges in any rows held in the grid's ErrorData, and
' passes the table to the grid. Results are cached in FILTER_PANEL_DATA and Grid_DATA. A failed
' fetch throws ScreenDataException, which Configuration turns into abort-and-close.
' Configuration.Refresh reads IsDirty to force a filter reload.
Imports ZALRONOR.Common
Imports ZALRONOR.Common.Helpers
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Namespace DBUserRoleSecurity.List

#Region "DataBinder Class"

Public Class DataBinder
  Public Sub New(ByVal configuration As Configuration)
    _cfg = configuration
  End Sub
  Private ReadOnly _cfg As Configuration

  Public Property IsDirty As Boolean = False

#Region "Grid - Tab"

  Public Sub Refresh_Grid()
    With _cfg.Fields

      Grid_DATA.CacheItem = RENNONOR.DataLayer.DBUserRoleSecurity_List.Get(.IsUserDefinedFilter,
                                                                       .SecurityGroupIDFilterComboBox.SelectedValue, .UserRoleIDFilterComboBox.SelectedValue)
      ' The throw happens before the grid is touched, so on failure the grid keeps its previous
      ' rows.
      If Grid_DATA.CacheItem.Success = False Then Throw New Structures.ScreenDataException(Grid_DATA.CacheItem, False)
      .Grid.ControlPermissions.RuntimePermissionType = Security.PermissionType.Enabled

      Dim table As DataTable = Grid_DATA.CacheItem.Data
      With table
        ' Add in columns that will display row errors or flag to display errors
        .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
        .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
        .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
        .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
        .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

        ' Error rows are copied whole through ItemArray, so they must share this table's column
        ' layout.
        If _cfg.Fields.Grid.ErrorData IsNot Nothing Then
          ' Move the errors to the main grid data
          Dim errors As New List(Of String)

          For Each errorRow As DataRow In _cfg.Fields.Grid.ErrorData.Rows
            ' Find the main grid record we want to put the data back in to 

            Dim userRoleSecurityID As Nullable(Of Integer) = errorRow.Field(Of Nullable(Of Integer))(
              Fields.Grid_Columns.UserRoleSecurityID.ColumnName)
            ' A row with a UserRoleSecurityID replaces the fetched row with the same ID. For
            ' example, error row 42 overwrites fetched row 42. If row 42 was not fetched, its ID
            ' and error text go into the warning list instead.
            If userRoleSecurityID IsNot Nothing Then
              Dim foundRows = (From row As DataRow In .Rows Where
                               (row.Field(Of Nullable(Of Integer))(Fields.Grid_Columns.UserRoleSecurityID.ColumnName) = userRoleSecurityID)
                               Select row)
              If Not foundRows.Any() Then
                ' Warn the user the row we want to update is no longer there
                errors.Add($"{Fields.Grid_Columns.UserRoleSecurityID.ColumnName}: {userRoleSecurityID}" + _
                           vbNewLine + errorRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName))
              Else
                ' Overwrite the row in the table with the error data
                .Rows(.Rows.IndexOf(foundRows(0))).ItemArray = errorRow.ItemArray
              End If
            Else
              ' Add any row that has been inserted with an error
              Dim row As DataRow = .NewRow()
              row.ItemArray = errorRow.ItemArray
              ' Each row without an ID is a new row and is inserted at the top. With several such
              ' rows, the last one processed ends up first.
              .Rows.InsertAt(row, 0)
            End If
          Next
          If errors.Count > 0 Then
            MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine & vbNewLine}Rows affected:{vbNewLine & vbNewLine}{String.Join(vbNewLine, errors.ToArray)}", False)
          End If

          ' If there are error rows the allow the display error dialogue to display
          If _cfg.Fields.Grid.ErrorData.Rows.Count > errors.Count Then
            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.ViewEnsureEnabled
          Else
            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.ViewEnsureDisabled
          End If
          ' The grid is marked dirty because it now holds the merged error rows.
          _cfg.Fields.Grid.IsDirty = True
        Else
          Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.ViewEnsureDisabled

          _cfg.Fields.Grid.IsDirty = False
        End If
      End With
      ' ErrorData is cleared after the merge, so a later refresh does not merge the same rows
      ' again.
      .Grid.ErrorData = Nothing
      .Grid.RefreshGrid(table, Nothing)
      .Grid.ControlPermissions.ApplyPermissionType()
    End With
  End Sub

#End Region

  Public Sub RefreshMainFilters()
    With _cfg.Fields
      ' Events are suppressed while the combo boxes are reset and reloaded. The Finally restores
      ' them even when a fetch throws.
      WFSV.IsSuppressEvents = True
      Try
      ' On the first load, both selections are cleared and the user-defined flag is turned off.
      ' Later refreshes skip this reset.
      If Not _cfg.IsInitialised Then
        .UserRoleIDFilterComboBox.SelectedValue = Nothing
        .SecurityGroupIDFilterComboBox.SelectedValue = Nothing
        .IsUserDefinedFilter = False
      End If

      FILTER_PANEL_DATA.UserRoleID_CACHEITEM = RENNONOR.DataLayer.DBUserRole.Get(Nothing, Nothing, True)
      If FILTER_PANEL_DATA.UserRoleID_CACHEITEM.Success = False Then _
        Throw New Structures.ScreenDataException(FILTER_PANEL_DATA.UserRoleID_CACHEITEM, False)
      .UserRoleIDFilterComboBox.Initialize(FILTER_PANEL_DATA.UserRoleID_CACHEITEM.Data,
                                           ZALRONOR.Common.DAL.Silos.DBUserRole.Fields.USERROLEID,
                                           ZALRONOR.Common.DAL.Silos.DBUserRole.Fields.USERROLENAME)


      FILTER_PANEL_DATA.SecurityGroupID_CACHEITEM = RENNONOR.DataLayer.DBSecurityGroup.Get(True)
      If FILTER_PANEL_DATA.SecurityGroupID_CACHEITEM.Success = False Then
        Throw New Structures.ScreenDataException(FILTER_PANEL_DATA.SecurityGroupID_CACHEITEM, False)
      End If
      .SecurityGroupIDFilterComboBox.Initialize(FILTER_PANEL_DATA.SecurityGroupID_CACHEITEM.Data,
                                                ZALRONOR.Common.DAL.Silos.DBSecurityGroup.Fields.SECURITYGROUPID,
                                                ZALRONOR.Common.DAL.Silos.DBSecurityGroup.Fields.SECURITYGROUPNAME)

      ' On the first load, IsUserDefinedFilter is turned on unless the screen was spawned with a
      ' call value. Refresh_Grid passes this flag to the data layer.
      If Not _cfg.IsInitialised Then
        If Not _cfg.SpawnParameters.HasSpawnCallValue Then
          ' This is not a spawn call therefore set up for the initial load
          .IsUserDefinedFilter = True
        End If
      End If
      Finally
      WFSV.IsSuppressEvents = False
      End Try

      ' Filters_IsValid always returns True, so this leaves the filter button enabled.
      If _cfg.DataBinder.Filters_IsValid Then
        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
      Else
        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.ViewEnsureDisabled
      End If
    End With
  End Sub

  ''' <summary>
  ''' Always returns True, so every caller treats the current filters as valid.
  ''' </summary>
  Public Function Filters_IsValid() As Boolean
    With _cfg.Fields
      Return True
    End With
  End Function

End Class

#End Region
End Namespace
