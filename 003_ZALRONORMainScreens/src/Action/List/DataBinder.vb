' Loads the data behind the actions list screen. RefreshMainFilters fills the four filter combo
' boxes from the data layer and shows or hides the Filter button. Refresh_Grid queries the list
' with the current filter values and shows the result in the grid. Grid rows that carried errors
' before the reload are merged back into the new table by ContactLogID. Each data layer result is
' checked for Success, and a failure is thrown as ScreenDataException, which Configuration turns
' into an abort.
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Controls.Grids

Imports ZALRONOR.Common
Imports ZALRONOR.Common.DAL.Silos
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Structures

Namespace Action.List
Public Class DataBinder
#Region " Properties "
  Public Property IsDirty As Boolean = False
#End Region
#Region " Methods "
  ''' <summary>
  ''' Unselected filters are passed to the query as Nothing, so only the action filter is required.
  ''' </summary>
  Public Sub Refresh_Grid()
    With _cfg.Fields
      'Use the current filters to retrieve the data.
      Grid_DATA.CacheItem = RENNONOR.DataLayer.ContactLog_ActionList.Get(.ActionByUIDFilterComboBox.SelectedValue,
                                                                     .ActionFilterIDFilterComboBox.SelectedValue, _
                                                                     .ClientIDFilterComboBox.SelectedValue, _
                                                                     .SubjectFilterTextBox.Value,
                                                                     .SupplierIDFilterComboBox.SelectedValue)
      ' A failed query throws before the grid or its permissions are changed.
      If Not Grid_DATA.CacheItem.Success Then _
        Throw New ScreenDataException(Grid_DATA.CacheItem, False)

      .Grid.ControlPermissions.RuntimePermissionType = PermissionType.ReadWrite

      Dim table As DataTable = Grid_DATA.CacheItem.Data
      'Add and populate the extra columns used on the screen.
      With table.Columns
        ' Adds the columns the grid uses to track validity, deletion, changes and error text,
        ' which the database query does not return.
        .Add(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType (Boolean)).DefaultValue = True
        .Add(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType (Boolean)).DefaultValue = False
        .Add(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType (Boolean)).DefaultValue = False
        .Add(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType (Boolean)).DefaultValue = False
        .Add(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType (String)).DefaultValue = ""
      End With

      ' Merges error rows back into the new table. For example, with error rows for ContactLogID 5
      ' (still present), ID 9 (gone) and one without an ID: row 5 is overwritten, ID 9 is listed
      ' in a message, the ID-less row goes to the top, and since 3 > 1 the error button column is
      ' shown read-only.
      If .Grid.ErrorData IsNot Nothing Then
        Dim errorList As New List(Of String)
        For Each row As DataRow In .Grid.ErrorData.Rows
          Dim contactLogID As Int32? = row.Field(Of Int32?)(Fields.Grid_Columns.ContactLogID.ColumnName)
          If contactLogID.HasValue Then
            Dim filterRows As IEnumerable(Of DataRow) = From filterRow As DataRow In table.Rows
                                                        Where _
                                                          filterRow.Field(Of Int32?)(
                                                            Fields.Grid_Columns.ContactLogID.ColumnName) =
                                                          contactLogID
                                                        Select filterRow
            If filterRows.Any Then
              ' Only the first matching row is replaced if the ID occurs more than once.
              Dim targetRow As DataRow = table.Rows(table.Rows.IndexOf(filterRows(0)))
              ' ItemArray copies values by position, so ErrorData must have the same column order
              ' as the fetched table with its added columns.
              targetRow.ItemArray = row.ItemArray
            Else
              errorList.Add(String.Format("{0}: {1}{2}", Fields.Grid_Columns.ContactLogID.ColumnName, contactLogID, vbCrLf & row.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)))
            End If
          Else
            Dim targetRow As DataRow = table.NewRow
            targetRow.ItemArray = row.ItemArray
            ' Rows without a ContactLogID have no match in the query result, so they are always
            ' inserted at the top.
            table.Rows.InsertAt(targetRow, 0)
          End If
        Next

        If errorList.Count > 0 Then _
          MessageBoxHelper.ShowOK(
            String.Format(
              "Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}",
              vbCrLf & vbCrLf, vbCrLf & vbCrLf, String.Join(vbCrLf, errorList.ToArray)), False)

        ' The error button column is shown when at least one error row made it into the grid, and
        ' hidden when every error row could only be listed in the message.
        If .Grid.ErrorData.Rows.Count > errorList.Count Then
          Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        Else
          Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
        End If
        ' The grid is marked dirty whenever error rows were merged, and clean after a plain
        ' reload.
        .Grid.IsDirty = True
      Else
        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
        .Grid.IsDirty = False
      End If

      ' Cleared so the same error rows are merged only once.
      .Grid.ErrorData = Nothing
      .Grid.RefreshGrid(table, Nothing)

      .Grid.ControlPermissions.ApplyPermissionType()
    End With
  End Sub

  Public Sub RefreshMainFilters()
    With _cfg.Fields
      ' Events are suppressed so setting and reloading the filters does not fire their change
      ' handlers; the Finally turns events back on even when a load throws.
      WFSV.IsSuppressEvents = True
      Try
      ' Selections are cleared only on the first load; on later refreshes this method does not
      ' clear them.
      If Not _cfg.IsInitialised Then
        'Set filters to nothing.
        .ActionFilterIDFilterComboBox.SelectedValue = Nothing
        .ActionByUIDFilterComboBox.SelectedValue = Nothing
        .ClientIDFilterComboBox.SelectedValue = Nothing
        .SupplierIDFilterComboBox.SelectedValue = Nothing
        .SubjectFilterTextBox.Value = Nothing
      End If

      Dim comboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox

      FILTER_PANEL_DATA.ActionFilterID_CACHEITEM = RENNONOR.DataLayer.ActionFilter.[Get]()
      If Not FILTER_PANEL_DATA.ActionFilterID_CACHEITEM.Success Then _
        Throw New ScreenDataException(FILTER_PANEL_DATA.ActionFilterID_CACHEITEM, False)

      comboBox = .ActionFilterIDFilterComboBox
      comboBox.Initialize(FILTER_PANEL_DATA.ActionFilterID_CACHEITEM.Data, ActionFilter.Fields.ACTIONFILTERID,
                          ActionFilter.Fields.ACTIONFILTERNAME)
      ' A fixed default action filter is preselected only on the first load, and only when the
      ' spawn parameters carry no call value.
      If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then
        comboBox.SelectedValue = 2
      End If

      FILTER_PANEL_DATA.ActionByUID_CACHEITEM = RENNONOR.DataLayer.DBUser_List.Get(Nothing, False, True, Nothing, False, False)
      If Not FILTER_PANEL_DATA.ActionByUID_CACHEITEM.Success Then _
        Throw New ScreenDataException(FILTER_PANEL_DATA.ActionByUID_CACHEITEM, False)
      .ActionByUIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ActionByUID_CACHEITEM.Data,
                                            DBUser_List.Fields.DBUSERID, DBUser_List.Fields.DISPLAYNAME)

      FILTER_PANEL_DATA.ClientID_CACHEITEM = RENNONOR.DataLayer.Client_SimpleList.Get(False)
      If Not FILTER_PANEL_DATA.ClientID_CACHEITEM.Success Then _
        Throw New ScreenDataException(FILTER_PANEL_DATA.ClientID_CACHEITEM, False)
      comboBox = .ClientIDFilterComboBox
      comboBox.Initialize(FILTER_PANEL_DATA.ClientID_CACHEITEM.Data, Client_SimpleList.Fields.CLIENTID,
                          Client_SimpleList.Fields.CLIENTNAME)

      FILTER_PANEL_DATA.SupplierID_CACHEITEM = RENNONOR.DataLayer.Supplier_SimpleList.Get(True)
      If Not FILTER_PANEL_DATA.SupplierID_CACHEITEM.Success Then _
        Throw New ScreenDataException(FILTER_PANEL_DATA.SupplierID_CACHEITEM, False)
      comboBox = .SupplierIDFilterComboBox
      comboBox.Initialize(FILTER_PANEL_DATA.SupplierID_CACHEITEM.Data, Supplier_SimpleList.Fields.SUPPLIERID,
                          Supplier_SimpleList.Fields.SUPPLIERNAME)

      Finally
      WFSV.IsSuppressEvents = False
      End Try
      ' Checked after events are back on. The Filter button is hidden while no action filter is
      ' selected, matching Refresh, which then hides the content.
      If _cfg.DataBinder.Filters_IsValid Then
        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ReadWrite
      Else
        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
      End If
    End With
  End Sub

  Public Function Filters_IsValid() As Boolean
    With _cfg.Fields
      ' The action filter is the only mandatory filter; the other filters may be left empty.
      Return .ActionFilterIDFilterComboBox.SelectedValue IsNot Nothing
    End With
  End Function
#End Region
#Region " Constructors "
  ''' <summary>
  ''' The Configuration shared with the other helpers, used to reach Fields, IsInitialised and
  ''' SpawnParameters.
  ''' </summary>
  Private ReadOnly _cfg As Configuration 'The configuration object linked to the User Control containing this data binder instance

  Public Sub New(ByVal configuration As Configuration)
    _cfg = configuration
  End Sub
#End Region
End Class
End Namespace
