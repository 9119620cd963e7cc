' Loads the job cost list screen: grid rows fetched for the three filter combo boxes, the filter
' lists themselves, and a PDF report built from the current filter choices. Every method works
' through the controls on the shared Configuration's Fields, and loaded results are kept in
' Grid_DATA and FILTER_PANEL_DATA. RefreshMainFilters fills the client and cost type lists, fills
' the job list only when a client is chosen, and then sets the filter button from Filters_IsValid.
' Refresh_Grid merges any pending error rows held by the grid into the freshly loaded table before
' binding it. A failed load is raised as a ScreenDataException.
Imports ZALRONOR.Common.Helpers
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Helpers
Imports System.ComponentModel

Namespace Job_Cost.List 
    Public Class DataBinder 
        Private ReadOnly _cfg As Configuration 
        Public Property IsDirty As Boolean = False 
        Public Sub New(ByVal configuration As Configuration) 
            _cfg = configuration 
        End Sub 
        Public Sub Refresh_Grid() 
            With _cfg.Fields 
            ' Rows are fetched for the current client, cost type and job selections, and the
            ' result stays in Grid_DATA.CacheItem for other code to read.
            Grid_DATA.CacheItem =  RENNONOR.DataLayer.Job_Cost.Get(.ClientIDFilterComboBox.SelectedValue, .CostTypeIDFilterComboBox.SelectedValue, .JobIDFilterComboBox.SelectedValue) 
            ' A failed load throws before the grid, its error data or its dirty flag are touched,
            ' so the previous display stays as it was.
            If Not Grid_DATA.CacheItem.Success Then Throw New Common.Structures.ScreenDataException(Grid_DATA.CacheItem, False) 
            .Grid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWride 
            Dim dataTable As DataTable = Grid_DATA.CacheItem.Data 
            ' These tracking columns are added with defaults, so each loaded row starts valid, not
            ' deleted, unchanged and with empty error text. Merged error rows overwrite all of
            ' them through ItemArray.
            dataTable.Columns.Add(New DataColumn(List.Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True}) 
            dataTable.Columns.Add(New DataColumn(List.Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False}) 
            dataTable.Columns.Add(New DataColumn(List.Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False}) 
            dataTable.Columns.Add(New DataColumn(List.Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False}) 
            dataTable.Columns.Add(New DataColumn(List.Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""}) 

            'append to result grid error found in others tabs 
            If .Grid.ErrorData IsNot Nothing Then 
                ' This collects a description of each error row whose JobID is no longer in the
                ' loaded data.
                Dim errRowsAppended As New List(Of String) 
                For Each row As DataRow In .Grid.ErrorData.Rows 
                    ' Error rows with a JobID are matched against the loaded rows. Rows with no
                    ' JobID are treated as new and are inserted at the top instead.
                    If row.Field(Of Integer?)(List.Fields.Grid_Columns.JobID.ColumnName) IsNot Nothing Then 
                        Dim existingRow = From row1 As DataRow In dataTable.Rows 
                         Where row1.Field(Of Integer?)(List.Fields.Grid_Columns.JobID.ColumnName) = row.Field(Of Integer?)(List.Fields.Grid_Columns.JobID.ColumnName) 
                         Select row1 
                        If Not existingRow.Any Then 
                            errRowsAppended.Add($"{List.Fields.Grid_Columns.JobID.ColumnName}: {row.Field(Of Integer?)(List.Fields.Grid_Columns.JobID.ColumnName)}{vbNewLine & row.Field(Of String)(List.Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)}") 
                            Continue For 
                        Else 
                            ' The whole loaded row is replaced in place by the error row's values,
                            ' error flag and text included. For example, an error row for JobID 12
                            ' overwrites the loaded JobID 12 row at the same index. This relies on
                            ' both tables having the same column order.
                            Dim insertAt = dataTable.Rows.IndexOf(existingRow(0)) 
                            dataTable.Rows(insertAt).ItemArray = row.ItemArray 
                        End If 
                    Else 
                        Dim rowAdd As DataRow = dataTable.NewRow() 
                        rowAdd.ItemArray = row.ItemArray 
                        ' Position 0 puts new error rows first, in front of every loaded row.
                        dataTable.Rows.InsertAt(rowAdd, 0) 
                    End If 
                Next 

                'show error message if some rows cannot be appended 
                If errRowsAppended.Count > 0 Then 
                    ' Each orphaned row is listed as the JobID column name and value, then its
                    ' error text on the next line.
                    MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine & vbNewLine}Rows affected:{vbNewLine & vbNewLine }{String.Join(vbNewLine, errRowsAppended.ToArray())}", False) 
                End If 

                'enable 'Grid Has Error' button check 
                If .Grid.ErrorData.Rows.Count > errRowsAppended.Count Then 
                    List.Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled 
                Else 
                    List.Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled 
                End If 
                ' The grid is marked dirty whenever error data existed, even when every error row
                ' was orphaned.
                .Grid.IsDirty = True 
            Else 
                List.Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled 
                .Grid.IsDirty = False 
            End If 
            ' Error data is cleared so that a later refresh does not merge the same rows again.
            .Grid.ErrorData = Nothing 

            .Grid.RefreshGrid(dataTable, Nothing) 
            ' Permissions are applied after binding, so the ReadWride setting and the error button
            ' state set above take effect on the new rows.
            .Grid.ControlPermissions.ApplyPermissionType() 
            End With 
        End Sub 

        Public Sub RefreshMainFilters() 
            With _cfg.Fields 
            ' Filter values are set in code from here on. Events are turned back on once all
            ' lists are filled or a load fails.
            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True 
            Try
            ' On first load, the selections are cleared before the lists are filled.
            If Not _cfg.IsInitialised Then 
                .ClientIDFilterComboBox.SelectedValue = Nothing 
                .JobIDFilterComboBox.SelectedValue = Nothing 
                .CostTypeIDFilterComboBox.SelectedValue = Nothing 

            End If 

            FILTER_PANEL_DATA.ClientID_CACHEITEM = RENNONOR.DataLayer.Client_SimpleList.Get(False)  
            If Not FILTER_PANEL_DATA.ClientID_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.ClientID_CACHEITEM, False)  

            .ClientIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ClientID_CACHEITEM.Data, Common.DAL.Silos.Client_SimpleList.Fields.CLIENTID, Common.DAL.Silos.Client_SimpleList.Fields.CLIENTNAME)  

            ' The spawn client is preset only on first load and only after the client list exists,
            ' so the value can match an item.
            If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then _cfg.Fields.ClientIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.ClientID  

            FILTER_PANEL_DATA.CostTypeID_CACHEITEM = RENNONOR.DataLayer.CostType.Get 
            If Not FILTER_PANEL_DATA.CostTypeID_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.CostTypeID_CACHEITEM, False) 

            .CostTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.CostTypeID_CACHEITEM.Data, Common.DAL.Silos.CostType.Fields.COSTTYPEID, Common.DAL.Silos.CostType.Fields.COSTTYPENAME) 

            ' The job list depends on the chosen client. With no client, the job combo becomes
            ' read-only and its list is not reloaded.
            If _cfg.Fields.ClientIDFilterComboBox.SelectedValue IsNot Nothing Then 
                FILTER_PANEL_DATA.JobID_CACHEITEM = RENNONOR.DataLayer.Job_SimpleList.Get(.ClientIDFilterComboBox.SelectedValue, True) 
                If Not FILTER_PANEL_DATA.JobID_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.JobID_CACHEITEM, False) 

                .JobIDFilterComboBox.Initialize(FILTER_PANEL_DATA.JobID_CACHEITEM.Data, Common.DAL.Silos.Job_SimpleList.Fields.JOBID, Common.DAL.Silos.Job_SimpleList.Fields.JOBFULLNAME) 


            ' The spawn job is preset only on first load, after the job list for the spawn client
            ' has been filled.
            If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then _cfg.Fields.JobIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.JobID 
                .JobIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWride 
            Else 
                .JobIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly 
            End If 
            Finally
            ' Finally turns events back on even when one of the loads above throws.
            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False 
            End Try
            ' The filter button is usable only when both client and job are chosen. Cost type may
            ' be left empty.
            If _cfg.DataBinder.Filters_IsValid Then 
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWride 
            Else 
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled 
            End If 
        End With 
        End Sub 
        Public Function Filters_IsValid() As Boolean 
            With _cfg.Fields 
            If Not .ClientIDFilterComboBox.SelectedValue.HasValue Then Return False 
            If Not .JobIDFilterComboBox.SelectedValue.HasValue Then Return False 

            Return True 
            End With 
        End Function 

        Public Sub ReportTab_BindReport() 
            With _cfg.Fields 
            Try 
                ' The report takes both the display text and the value of each filter. A
                ' CacheItemException clears the report and shows its user message instead of
                ' propagating; any other exception still propagates.
                .Report_TabReport = New  ZALRONOR.Common.Reports.Job_Cost.PDF.Report(.ClientIDFilterComboBox.SelectedText, .ClientIDFilterComboBox.SelectedValue, .JobIDFilterComboBox.SelectedText, .JobIDFilterComboBox.SelectedValue, .CostTypeIDFilterComboBox.SelectedText, .CostTypeIDFilterComboBox.SelectedValue) 
            Catch ex As Common.Structures.CacheItemException 
                .Report_TabReport = Nothing 
                MessageBoxHelper.ShowOK(ex.UserErrorMessage, False) 
            End Try 
        End With 
        End Sub 
    End Class 
End Namespace 
