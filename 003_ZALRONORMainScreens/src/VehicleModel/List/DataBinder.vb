' Loads vehicle models and manufacturer combo data into the grid, and saves the grid's deleted and
' changed rows through the data layer. The two public methods share the grid's ErrorData.
' Grid_Save copies each failed row into it, and the next Refresh_Grid overlays those rows on
' freshly loaded data and then clears it. Both cache items are kept in Grid_DATA so that
' Configuration.ShowScreen can drop them. A failed data load throws ScreenDataException, which
' Configuration catches and turns into abort-and-close.
Option Explicit On
Option Strict On

Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Helpers.RENNONOR
Imports ZALRONOR.Common.DAL.Silos.VehicleModel

Namespace VehicleModel.List

  Public Class DataBinder

#Region " Constructor "

    Public Sub New(configuration As Configuration)
      _cfg = configuration
    End Sub

    Private ReadOnly _cfg As Configuration


#End Region

#Region " Properties "

    Public Property IsDirty As Boolean = False

#End Region

#Region " Private Members "

    Private Sub RefreshGridCombos_Grid()

      Dim f As Fields = _cfg.Fields

      ' Manufacturers feed the ManufacturerID column's combo. The result is kept in the shared
      ' cache item before its Success is checked.
      Grid_DATA.ManufacturerID_CACHEITEM = RENNONOR.DataLayer.Manufacturer.Get()
      If Not Grid_DATA.ManufacturerID_CACHEITEM.Success Then Throw New ZALRONOR.Common.Structures.ScreenDataException(Grid_DATA.ManufacturerID_CACHEITEM)
      f.Grid.SetComboData(Fields.Grid_Columns.ManufacturerID, Grid_DATA.ManufacturerID_CACHEITEM?.Data)

      f = Nothing

    End Sub

  #End Region

  #Region " Refresh "

    Public Sub Refresh_Grid()

      Dim f As Fields = _cfg.Fields

      RefreshGridCombos_Grid()
      RefreshGridCombos_Grid()

      Grid_DATA.CacheItem = RENNONOR.DataLayer.VehicleModel.Get(False, Nothing)
      If Not Grid_DATA.CacheItem.Success Then Throw New ZALRONOR.Common.Structures.ScreenDataException(Grid_DATA.CacheItem, False)

      ' Full runtime permission is set here and takes effect through ApplyPermissionType at the
      ' end of this method.
      f.Grid.ControlPermissions.RuntimePermissionType = Security.PermissionType.Full

      Dim dt As DataTable = Grid_DATA.CacheItem.Data
      ' These five bookkeeping columns do not come from the data layer. Grid_Save filters on
      ' ISDELETED and HASCHANGED and writes ERRORTEXT and ERRORFLAG. New rows default to valid,
      ' unchanged, not deleted and error-free.
      dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
      dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
      dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
      dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
      dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

      ' ErrorData is only non-null after a save left failed rows behind.
      If f.Grid.ErrorData IsNot Nothing Then
        Dim missingRows As New List(Of String)
        For Each errorRow As DataRow In f.Grid.ErrorData.Rows
          Dim vehicleModelId As Int32? = errorRow.Field(Of Int32?)(Fields.Grid_Columns.VehicleModelID.ColumnName)
          ' A row with an ID is an existing record. For example, an error row with ID 42 replaces
          ' fresh row 42 in place, but if 42 no longer exists it is listed in the message instead.
          ' A row without an ID is an unsaved insert and is put at the top.
          If vehicleModelId.HasValue Then
            Dim matchingRows = From row As DataRow In dt.AsEnumerable() Where row.Field(Of Int32?)(Fields.Grid_Columns.VehicleModelID.ColumnName) = vehicleModelId Select row
            If Not matchingRows.Any() Then
              missingRows.Add(String.Format("{0}: {1}{2}", Fields.Grid_Columns.VehicleModelID.ColumnName, vehicleModelId, vbCrLf & errorRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)))
            Else
              ' The ItemArray copy relies on ErrorData having the same column layout as dt. This
              ' holds because Grid_Save clones ErrorData from the grid data built from this table.
              dt.Rows(dt.Rows.IndexOf(matchingRows.ElementAtOrDefault(0))).ItemArray = errorRow.ItemArray
            End If
          Else
            Dim newRow As DataRow = dt.NewRow()
            newRow.ItemArray = errorRow.ItemArray
            dt.Rows.InsertAt(newRow, 0)
          End If
        Next

        If missingRows.Count > 0 Then MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbCrLf & vbCrLf, vbCrLf & vbCrLf, String.Join(vbCrLf, missingRows.ToArray())), False)

        ' Example: with 3 error rows of which 1 is missing, 3 > 1, so the error button is shown
        ' and the grid stays dirty. If both of 2 rows are missing, the button is hidden and the
        ' grid is clean.
        If f.Grid.ErrorData.Rows.Count > missingRows.Count Then
          Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Visible
        Else
          Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
        End If
        ' Inserting is turned off while failed rows are shown, and turned back on after a clean
        ' load.
        f.Grid.IsInsertable = False
        f.Grid.IsDirty = f.Grid.ErrorData.Rows.Count > missingRows.Count
      Else
        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
        f.Grid.IsInsertable = True
        f.Grid.IsDirty = False
      End If

      ' Clearing ErrorData after the merge means the next refresh is clean unless another save
      ' fails.
      f.Grid.ErrorData = Nothing
      f.Grid.RefreshGrid(dt, Nothing)
      f.Grid.ControlPermissions.ApplyPermissionType()

    End Sub

  #End Region


  #Region " Saves "

    Public Function Grid_Save() As Boolean

      Try
        Dim f = _cfg.Fields

        If f.Grid.IsDirty Then

          ' Counts start from zero for each save, and the successes and errors tallied below are
          ' what Grid.IsSuccess is read from.
          f.Grid.ResetCounts()

          Dim pr As ProcResult
          ' Deletes run first. The save loop below skips deleted rows, so a row that is both
          ' changed and deleted is only deleted.
          For Each row In (From deletedRow In f.Grid.Data Where deletedRow.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName).GetValueOrDefault() Select deletedRow)
            pr = RENNONOR.DataLayer.VehicleModel.Delete(row.Field(Of Int32?)(ZALRONOR.Common.DAL.Silos.VehicleModel.Fields.VEHICLEMODELID))
            If Not pr.Success Then
              ' Every failure writes its message on the row, but only failures that are not
              ' validation errors are logged.
              If pr.IsNotValidation Then MainForm.LogScreenProcResultError(pr)
              row.SetField(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, pr.UserErrorMessage)
              row.SetField(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
              ' ErrorData is created once, as an empty clone of the grid data's schema, so that
              ' imported rows keep every column for the merge in Refresh_Grid.
              If f.Grid.ErrorData Is Nothing Then f.Grid.ErrorData = f.Grid.Data.Clone
              f.Grid.ErrorData.ImportRow(row)
              f.Grid.ErrorCount += 1
            Else
              f.Grid.SuccessCount += 1
            End If
          Next

          ' Only rows flagged as changed and not flagged as deleted are sent to Save. A missing
          ' flag counts as False.
          For Each row In (From changedRow In f.Grid.Data Where changedRow.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName).GetValueOrDefault() AndAlso Not changedRow.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName).GetValueOrDefault() Select changedRow)
            pr = RENNONOR.DataLayer.VehicleModel.Save(row.Field(Of Boolean?)(ZALRONOR.Common.DAL.Silos.VehicleModel.Fields.ISACTIVE).GetValueOrDefault(), row.Field(Of Int32?)(ZALRONOR.Common.DAL.Silos.VehicleModel.Fields.MANUFACTURERID), row.Field(Of Int32?)(ZALRONOR.Common.DAL.Silos.VehicleModel.Fields.VEHICLEMODELID), row.Field(Of String)(ZALRONOR.Common.DAL.Silos.VehicleModel.Fields.VEHICLEMODELNAME))
            If Not pr.Success Then
              If pr.IsNotValidation Then MainForm.LogScreenProcResultError(pr)
              row.SetField(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, pr.UserErrorMessage)
              row.SetField(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
              If f.Grid.ErrorData Is Nothing Then f.Grid.ErrorData = f.Grid.Data.Clone
              f.Grid.ErrorData.ImportRow(row)
              f.Grid.ErrorCount += 1
            Else
              f.Grid.SuccessCount += 1
            End If
          Next

        End If

        Return f.Grid.IsSuccess

      Finally
      End Try

    End Function

#End Region

  End Class

End Namespace
