' Loads the location list into the grid and merges back rows that failed earlier. Refresh_Grid
' fetches into Grid_DATA.CacheItem and throws ScreenDataException on failure, which Configuration
' turns into an abort. On success it adds status columns and overlays the Grid.ErrorData rows. It
' then sets the error button's visibility and the grid's dirty flag, clears ErrorData and binds
' the table.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports ZALRONOR.Common.Helpers

Namespace Location.List

	Public Class DataBinder

		Private ReadOnly _cfg As Configuration

		Public Property IsDirty As Boolean = False

		Public Sub New(configuration As Configuration)
			_cfg = configuration
		End Sub

		Public Sub Refresh_Grid()
			With _cfg.Fields
				Grid_DATA.CacheItem = RENNONOR.DataLayer.Location_List.Get(False)
				If Not Grid_DATA.CacheItem.Success Then Throw New Common.Structures.ScreenDataException(Grid_DATA.CacheItem, False)

				.Grid.ControlPermissions.RuntimePermissionType = PermissionType.Enabled

				Dim table As DataTable = Grid_DATA.CacheItem.Data
				With table
					' With these defaults, freshly fetched rows start as valid, not deleted,
					' unchanged and without error text.
					.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
					.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
					.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
					.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
					.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})
				End With

				'add any errors
				If .Grid.ErrorData IsNot Nothing Then
					'some grid rows may have errors and be visible but other previously failing ones
					'may be no longer present in the grid eg. if they were deleted by another user.
					'so that they are not missed, list them in a message
					Dim rowsNotAdded As New List(Of String)
					For Each errorRow As DataRow In .Grid.ErrorData.Rows
						' An error row with a LocationID replaces the fetched row with the same
						' ID, or is listed for the user if that row is gone.
						Dim found As Nullable(Of Integer) = errorRow.Field(Of Nullable(Of Integer))(Fields.Grid_Columns.LocationID.ColumnName)
						If found.HasValue Then
							Dim gridRows = From row As DataRow In table.Rows Where row.Field(Of Nullable(Of Integer))(Fields.Grid_Columns.LocationID.ColumnName) = found Select row
							If Not gridRows.Any() Then
								rowsNotAdded.Add(String.Format("{0}: {1}{2}", Fields.Grid_Columns.LocationID.ColumnName, found, vbNewLine & errorRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)))
							Else
								' The whole fetched row is overwritten with the error row's
								' values, which include its error flag and text.
								table.Rows(table.Rows.IndexOf(gridRows(0))).ItemArray = errorRow.ItemArray
							End If
						Else
							' An error row without a LocationID cannot match any fetched row, so
							' it is inserted again at the top.
							Dim newRow As DataRow = table.NewRow()
							newRow.ItemArray = errorRow.ItemArray
							table.Rows.InsertAt(newRow, 0)
						End If

					Next
					If rowsNotAdded.Count > 0 Then
						MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbNewLine & vbNewLine, vbNewLine & vbNewLine, String.Join(vbNewLine, rowsNotAdded.ToArray)), False)
					End If

					' Example: with 3 error rows and 1 not found, 3 > 1 and the error button shows
					' as NotEnabled; if all 3 are missing, the counts are equal and the button is
					' hidden.
					If .Grid.ErrorData.Rows.Count > rowsNotAdded.Count Then
						Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.NotEnabled
					Else
						Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
					End If
					' Marking the grid dirty makes the next RefreshGrids_GridTab reload instead of
					' skipping.
					.Grid.IsDirty = True
				Else
					Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
					.Grid.IsDirty = False
				End If
				' ErrorData is cleared so the same errors are merged only once.
				.Grid.ErrorData = Nothing

				.Grid.RefreshGrid(table, Nothing)
				' Applying permissions after binding puts the Enabled runtime permission set above
				' into effect.
				.Grid.ControlPermissions.ApplyPermissionType()
			End With
		End Sub

	End Class
End Namespace
