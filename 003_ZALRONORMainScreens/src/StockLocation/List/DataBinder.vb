' Loads stock location rows for the chosen location into an editable grid, adds bookkeeping
' columns for validity, deletion, change and error state, and writes deleted and changed rows back
' through the data layer. When a save fails, Grid_Save copies the failed rows into the grid's
' ErrorData table. The next Refresh_Grid merges those rows over the freshly loaded data, so the
' user sees the unsaved edits with their error text, and then clears ErrorData. RefreshMainFilters
' sets the default location before first initialisation and shows the filter button only when
' Filters_IsValid passes.
Imports ZALRONOR.Common.Structures
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.DAL
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports ZALRONOR.Common.DAL.Silos

Namespace StockLocation.List

  Public Class DataBinder

    ''' <summary>
    ''' Shared screen configuration: every method reaches the grid, the filter value and the
    ''' initialisation state through it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Property IsDirty As Boolean = False

    Public Sub New(ByVal configuration As Configuration)
      _cfg = configuration
    End Sub

    Public Sub Refresh_Grid()
      Dim f = _cfg.Fields

      ' The query is filtered by LocationIDFilter, so a location must be set first. A failed
      ' result is raised as ScreenDataException and the grid is left untouched.
      Grid_DATA.CacheItem = RENNONOR.DataLayer.StockLocation.[Get](False, f.LocationIDFilter)
      If Not Grid_DATA.CacheItem.Success Then
        Throw New ScreenDataException(Grid_DATA.CacheItem, False)
      End If

      f.Grid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled

      Dim data = Grid_DATA.CacheItem.Data
      ' These columns carry edit state. With their defaults, a reloaded row starts valid, not
      ' deleted, unchanged and error-free. ErrorData is cloned from the grid table, so it has the
      ' same columns, which lets the ItemArray copies below line up.
      data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
      data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
      data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
      data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
      data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

      ' Add any saved rows that couldn't do a "silent" refresh so the user can see the non submitted data that resulted in the error
      If f.Grid.ErrorData IsNot Nothing Then
        ' Holds a description of each error row whose record is no longer in the reloaded data, so
        ' they can all be reported in one message.
        Dim affectedRows As New List(Of String)
        For Each errRow As DataRow In f.Grid.ErrorData.Rows

          ' Changed rows
          Dim dvID = errRow.Field(Of System.Nullable(Of Integer))(Fields.Grid_Columns.StockLocationID.ColumnName)
          ' A row with an ID was an existing record, so its unsaved values and error flags replace
          ' the reloaded copy. A row without an ID was a failed insert, so it is re-added at the
          ' top.
          If dvID.HasValue Then
            Dim matchingDataRows = From row As DataRow In data.Rows.Cast(Of Object)() _
                                  Where row.Field(Of System.Nullable(Of Integer))(Fields.Grid_Columns.StockLocationID.ColumnName) = dvID _
                                  Select row

            ' For example, ErrorData holds 3 rows and ID 7 is missing after reload. affectedRows
            ' gets one entry and the message lists it. Since 3 > 1, the error button is shown and
            ' the grid stays dirty.
            If matchingDataRows.Any = False Then
              affectedRows.Add(String.Format("{0}: {1}{2}", Fields.Grid_Columns.StockLocationID.ColumnName, dvID, vbNewLine & errRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)))
            Else
              data.Rows(data.Rows.IndexOf(matchingDataRows(0))).ItemArray = errRow.ItemArray
            End If

          Else

            Dim newRow As DataRow = data.NewRow()
            newRow.ItemArray = errRow.ItemArray
            data.Rows.InsertAt(newRow, 0)
          End If
        Next

        ' this should rarely happen
        If affectedRows.Count > 0 Then
          MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbNewLine & vbNewLine, vbNewLine & vbNewLine, String.Join(vbNewLine, affectedRows.ToArray())), False)
        End If

        If f.Grid.ErrorData.Rows.Count > affectedRows.Count Then
          Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible
        Else
          Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
        End If

        ' New rows cannot be added while error rows are displayed. A refresh with no ErrorData
        ' turns inserting back on.
        f.Grid.IsInsertable = False
        f.Grid.IsDirty = f.Grid.ErrorData.Rows.Count > affectedRows.Count
      Else
        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
        f.Grid.IsInsertable = True
        f.Grid.IsDirty = False
      End If
      ' Cleared so the errors are merged only once. Later refreshes show plain data unless
      ' Grid_Save records new failures.
      f.Grid.ErrorData = Nothing

      f.Grid.RefreshGrid(data, Nothing)

      f.Grid.ControlPermissions.ApplyPermissionType()
    End Sub

    Public Sub RefreshMainFilters()
      Dim f = _cfg.Fields

      WFSV.IsSuppressEvents = True
      ' Before initialisation the filter is cleared. Without a spawn call value it then defaults
      ' to the depot location.
      If Not _cfg.IsInitialised Then
        f.LocationIDFilter = Nothing
      End If
      If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then
        f.LocationIDFilter = ZALRONOR.Common.DAL.Constants.Enums.Location.ZALRONORDepot
      End If
      WFSV.IsSuppressEvents = False


      ' The filter button is hidden until a location is selected.
      If _cfg.DataBinder.Filters_IsValid = True Then
        f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
      Else
        f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
      End If

      f = Nothing
    End Sub


    Public Function Filters_IsValid() As Boolean
      Dim f = _cfg.Fields
      ' Valid only when a location ID is set, which is what the Get call in Refresh_Grid filters
      ' on.
      If Not f.LocationIDFilter.HasValue Then
        Return False
      End If

      Return True
    End Function

    Public Function Grid_Save() As Boolean
      Try
        'Unhandled exceptions will crash the app
        'Make sure you catch any unhandled exceptions
        Dim f = _cfg.Fields

        If f.Grid.IsDirty = True Then
          ' Counts are reset so ErrorCount and SuccessCount describe only this pass.
          f.Grid.ResetCounts()

          ' Deletions run first. Rows that are both deleted and changed are only deleted, because
          ' the save loop excludes them. On the first failure, ErrorData is created as an empty
          ' copy of the grid table's schema. Each failed row gets its error text and flag and is
          ' then copied in.
          For Each deletedRow As DataRow In (From delRow As DataRow In f.Grid.Data Where delRow.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName) Select delRow)
            Dim saveResult = RENNONOR.DataLayer.StockLocation.Delete(deletedRow.Field(Of System.Nullable(Of Integer))(Silos.StockLocation.Fields.STOCKLOCATIONID))
            If Not saveResult.Success Then
              If saveResult.IsNotValidation Then
                MainForm.LogScreenProcResultError(saveResult)
              End If

              deletedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, saveResult.UserErrorMessage)
              deletedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
              If f.Grid.ErrorData Is Nothing Then
                f.Grid.ErrorData = f.Grid.Data.Clone
              End If
              f.Grid.ErrorData.ImportRow(deletedRow)
              f.Grid.ErrorCount += 1
            Else
              f.Grid.SuccessCount += 1
            End If
          Next

          For Each changedRow As DataRow In (From chgRow As DataRow In f.Grid.Data Where chgRow.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName) AndAlso Not chgRow.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName) Select chgRow)
            ' A null active flag is sent as False. A null ID marks a new row, matching how
            ' Refresh_Grid re-adds rows that have no ID.
            Dim saveResult = RENNONOR.DataLayer.StockLocation.Save(changedRow.Field(Of System.Nullable(Of Boolean))(Silos.StockLocation.Fields.ISACTIVE).GetValueOrDefault(), changedRow.Field(Of System.Nullable(Of Integer))(Silos.StockLocation.Fields.STOCKLOCATIONID), changedRow.Field(Of String)(Silos.StockLocation.Fields.STOCKLOCATIONNAME))
            If Not saveResult.Success Then
              If saveResult.IsNotValidation Then
                MainForm.LogScreenProcResultError(saveResult)
              End If

              changedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, saveResult.UserErrorMessage)
              changedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
              If f.Grid.ErrorData Is Nothing Then
                f.Grid.ErrorData = f.Grid.Data.Clone
              End If
              f.Grid.ErrorData.ImportRow(changedRow)
              f.Grid.ErrorCount += 1
            Else
              f.Grid.SuccessCount += 1
            End If
          Next

        End If
        ' When the grid is not dirty, no data-layer calls are made and the grid's IsSuccess is
        ' returned as it stands.
        Return f.Grid.IsSuccess
      Finally
      End Try
    End Function

  End Class

End Namespace
