Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings

Namespace EventLog.List
Public Class DataBinder
  Private ReadOnly _cfg As Configuration
  Public Property IsDirty As Boolean = False

#Region " Constructors "

  Public Sub New(configuration As Configuration)
    _cfg = configuration
  End Sub

#End Region

#Region " Methods "

  Public Sub Refresh_Grid()
    With _cfg.Fields
      Grid_DATA.CacheItem = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.EventLog_List.Get _
          (.DBSearchTextFilterTextBox.Value, _
           .EventDateFilterDatePicker.Value, _
           .FilterEventStatusIDFilterComboBox.SelectedValue, _
           .IsScheduledFilterCheckBox.IsChecked, _
           .JobIDFilterComboBox.SelectedValue, _
           .ScheduleIDFilterComboBox.SelectedValue, _
           .SchedulerIDFilterComboBox.SelectedValue _
          )
      ' A failed fetch throws before the grid or its columns are touched.
      If Not Grid_DATA.CacheItem.Success Then Throw New Common.Structures.ScreenDataException(Grid_DATA.CacheItem)

      .Grid.ControlPermissions.RuntimePermissionType = Security.PermissionType.Enable

      Dim table As DataTable = Grid_DATA.CacheItem.Data
      With table
        'validation columns
        .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
        .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
        .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
        .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
        .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})
      End With

      If .Grid.ErrorData Is Nothing Then
        'set a permission on the error button column that indicates all will be hidden
        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
        ' With no error rows to merge, the fetched data matches the store, so nothing is pending.
        .Grid.IsDirty = False
      Else
        'keep a list of itemids that are errored but no longer exist on the data table,
        'so we can inform the user afterwards
        Dim erroredItems_RowDeleted As New List(Of String)

        'iterate all the error table rows
        For Each row As DataRow In .Grid.ErrorData.Rows
          ' A null EventLogID marks a row that has never been saved, so it has no live row to
          ' match and is inserted at the top instead.
          Dim eventLogID As Integer? = row.Field(Of Integer?)(Fields.Grid_Columns.EventLogID.ColumnName)
          If eventLogID.HasValue Then
            'find the corresponding row on the screen datatable
            Dim matchingRows = (From row2 As DataRow In table.Rows _
                                  Where row2.Field(Of Integer?)(Fields.Grid_Columns.EventLogID.ColumnName) = eventLogID)
            'if we don't find a match
            If Not (matchingRows.Any) Then
              ' Each entry reads as "EventLogID: 42" followed by the saved error text on the next
              ' line.
              erroredItems_RowDeleted.Add(String.Format("{0}: {1}{2}", Fields.Grid_Columns.EventLogID.ColumnName, eventLogID, vbCrLf & row.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)))
            Else
              'overwrite the original row with the data from the error row
              With table
                ' ItemArray is copied by position, so the error table must have the same columns
                ' in the same order as this table, including the five columns added above. Those
                ' columns must therefore exist before this merge runs.
                .Rows(.Rows.IndexOf(matchingRows(0))).ItemArray = row.ItemArray
              End With
            End If
          Else
            'error row is a new one, so insert it at the top
            Dim newRow As DataRow = table.NewRow
            newRow.ItemArray = row.ItemArray
            table.Rows.InsertAt(newRow, 0)
          End If
        Next

        'inform the user
        If erroredItems_RowDeleted.Count > 0 Then
          MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbCrLf & vbCrLf, vbCrLf & vbCrLf, String.Join(vbCrLf, erroredItems_RowDeleted.ToArray)))
        End If

        'set the hidden error button column to visible if the related live grid row still exists
        If .Grid.ErrorData.Rows.Count > erroredItems_RowDeleted.Count Then
          Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Visible
        Else
          Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
        End If

        ' Merged error rows hold unsaved edits, so the grid stays dirty until they are saved or
        ' discarded.
        .Grid.IsDirty = True
      End If

      ' The error rows are consumed here, so a later refresh loads plain data and does not merge
      ' them again.
      .Grid.ErrorData = Nothing
      .Grid.RefreshGrid(table)

      ' This runs after RefreshGrid so the enable permission set above applies to the rebound
      ' grid.
      .Grid.ControlPermissions.ApplyPermissionType()
    End With
  End Sub

  Public Sub RefreshMainFilters()
    'note! controls are declared explicitly throughout to break automated 
    'dependancical refreshes, going to control by control removes the line required to invoke the events

    With _cfg.Fields
      'suppress events while we do the control bindings to null
      WFSV.IsSuppressEvents = True
      Try

      'no default values specified for filters, but we cant leave form to open with nothing filtered
      'and nothing selected, so force all filter/param defaults if screen hasnt been initialised
      'in which case the default filter values are inherited from the spawning source
      'and DONT reset to null
      If Not _cfg.IsInitialised Then
        .EventDateFilterDatePicker.Value = Nothing
        .FilterEventStatusIDFilterComboBox.SelectedValue = Nothing
        .SchedulerIDFilterComboBox.SelectedValue = Nothing
        .ScheduleIDFilterComboBox.SelectedValue = Nothing
        .JobIDFilterComboBox.SelectedValue = Nothing
        .IsScheduledFilterCheckBox.IsChecked = False
        .DBSearchTextFilterTextBox.Value = Nothing
      End If

      If Not _cfg.IsInitialised Then
        If Not _cfg.SpawnParameters.HasSpawnCallValue Then
          ' Without a spawn value the date would stay empty, and Filters_IsValid would then report
          ' the filters as invalid.
          .EventDateFilterDatePicker.Value = ZALRONOR.Common.Helpers.RENNONOR.SysDateTime
        End If
      End If

      FILTER_PANEL_DATA.FilterEventStatusID_CACHEITEM = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.EventStatus.Get _
                                 (Nothing, False)
      If Not FILTER_PANEL_DATA.FilterEventStatusID_CACHEITEM.Success Then _
                      Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.FilterEventStatusID_CACHEITEM)
      .FilterEventStatusIDFilterComboBox.Initialize(FILTER_PANEL_DATA.FilterEventStatusID_CACHEITEM.Data, Common.DAL.Silos.EventStatus.Fields.EVENTSTATUSID, Common.DAL.Silos.EventStatus.Fields.EVENTSTATUSNAME)


      'setup the scheduler id combo
      FILTER_PANEL_DATA.SchedulerID_CACHEITEM = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBScheduler_List.Get()
      If Not FILTER_PANEL_DATA.SchedulerID_CACHEITEM.Success Then _
                      Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.SchedulerID_CACHEITEM)
      ' The schedule and job lookups below read this combo's SelectedValue, so it has to be bound
      ' before they run.
      .SchedulerIDFilterComboBox.Initialize(FILTER_PANEL_DATA.SchedulerID_CACHEITEM.Data, Common.DAL.Silos.DBScheduler_List.Fields.SCHEDULERID, Common.DAL.Silos.DBScheduler_List.Fields.SCHEDULERSERVERNAME)

      If Not _cfg.IsInitialised Then
        If Not _cfg.SpawnParameters.HasSpawnCallValue Then
          'apply wider default filters
          .IsScheduledFilterCheckBox.IsChecked = False
        End If
      End If

      'setup the schedule id combo
      FILTER_PANEL_DATA.ScheduleID_CACHEITEM = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBSchedule.Get(, .SchedulerIDFilterComboBox.SelectedValue)
      If Not FILTER_PANEL_DATA.ScheduleID_CACHEITEM.Success Then _
                      Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.ScheduleID_CACHEITEM)
      .ScheduleIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ScheduleID_CACHEITEM.Data, Common.DAL.Silos.DBSchedule.Fields.SCHEDULEID, Common.DAL.Silos.DBSchedule.Fields.SCHEDULENAME)

      'setup the job id combo
      FILTER_PANEL_DATA.JobID_CACHEITEM = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBScheduleJob.Get(False, Nothing, Nothing, .SchedulerIDFilterComboBox.SelectedValue)
      If Not FILTER_PANEL_DATA.JobID_CACHEITEM.Success Then _
                      Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.JobID_CACHEITEM)
      .JobIDFilterComboBox.Initialize(FILTER_PANEL_DATA.JobID_CACHEITEM.Data, Common.DAL.Silos.DBScheduleJob.Fields.JOBID, Common.DAL.Silos.DBScheduleJob.Fields.JOBDISPLAYNAME)

      Finally
      'resume events now the control bindings are done
      WFSV.IsSuppressEvents = False
      End Try

      'apply main filter active highlights
      If _cfg.DataBinder.Filters_IsValid Then
        ' The filter button is only usable while the date filter passes Filters_IsValid.
        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enable
      Else
        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Hidden
      End If
    End With
  End Sub

  ''' <summary>
  ''' Only the event date is checked. It must be set and lie within the picker's MinValue to
  ''' MaxValue range, and every other filter may be empty.
  ''' </summary>
  Public Function Filters_IsValid() As Boolean
    With _cfg.Fields
      'e.g.: eventdate out of range
      If .EventDateFilterDatePicker.Value Is Nothing Then Return False
      If .EventDateFilterDatePicker.Value < .EventDateFilterDatePicker.MinValue Then Return False
      If .EventDateFilterDatePicker.Value > .EventDateFilterDatePicker.MaxValue Then Return False
    End With

    Return True
  End Function


#End Region

End Class
End Namespace
