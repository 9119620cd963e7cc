' Loads the title list into the grid and writes grid edits back through the data layer.
' Refresh_Grid fetches titles into Grid_DATA's cache and adds flag and error columns. It then
' merges any rows left in the grid's ErrorData by the previous Grid_Save, so failed rows reappear
' with their messages. Grid_Save deletes rows flagged as deleted, saves changed rows, and copies
' each failed row into ErrorData. The next Refresh_Grid consumes and clears that ErrorData. The
' configuration also reads and clears IsDirty when a refresh aborts.
Imports ZALRONOR.Common
Imports ZALRONOR.Common.DAL.Silos
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Structures
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Extensions
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports System.Windows.Forms

Namespace Title.List

	Public Class DataBinder

		Property IsDirty As Boolean = False

		Private ReadOnly _cfg As Configuration

		Sub New(configuration As Configuration)
			_cfg = configuration
		End Sub

		Sub Refresh_Grid()

			With _cfg.Fields

				' A failed fetch throws ScreenDataException, which the configuration's Refresh
				' catches and turns into an abort-and-close.
				Grid_DATA.CacheItem = RENNONOR.DataLayer.Title.Get(False)
				If Not Grid_DATA.CacheItem.Success Then
					Throw New ScreenDataException(Grid_DATA.CacheItem, False)
				End If

				.Grid.ControlPermissions.RuntimePermissionType = PermissionType.Insert

				' Data hands out a new copy on each read, so one copy is taken and used throughout.
				Dim gridData As Data.DataTable = Grid_DATA.CacheItem.Data

				' The added columns have defaults, so every fetched row starts valid, not deleted,
				' unchanged and without error; Grid_Save filters on the deleted and changed flags.
				With gridData

					'Add new columns to the table before loading it into the grid.

					.Columns.Add(New Data.DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(System.Boolean)) With {.DefaultValue = True})
					.Columns.Add(New Data.DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(System.Boolean)) With {.DefaultValue = False})
					.Columns.Add(New Data.DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(System.Boolean)) With {.DefaultValue = False})

					' The grid supports the display of validation/persistence errors on the grid itself. The error columns are built into the grid via the
					' following columns that are appended to the data table. Do not append these columns to an ErrorData table.
					.Columns.Add(New Data.DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(System.Boolean)) With {.DefaultValue = False})
					.Columns.Add(New Data.DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(System.String)) With {.DefaultValue = ""})

				End With

				' ErrorData holds the rows that failed in the last save, and each one is matched
				' to a freshly fetched row by TitleID.
				If .Grid.ErrorData IsNot Nothing Then

					Dim errorMessages As List(Of String)
					errorMessages = New List(Of String)

					For Each errorDataRow As Data.DataRow In .Grid.ErrorData.Rows

						Dim errorDataRowID = errorDataRow.Field(Of Int32?)(Fields.Grid_Columns.TitleID.ColumnName)

						' A row without a TitleID cannot be matched, so the Else branch adds it to
						' the grid as a new row.
						If errorDataRowID.HasValue Then

							Dim gridRow As Data.DataRow = (From row As Data.DataRow In gridData.Rows
										 Where row.Field(Of Int32?)(Fields.Grid_Columns.TitleID.ColumnName) = errorDataRowID
										 Select row).FirstOrDefault()

							' With no match, the title is absent from the fresh fetch, so its
							' error goes to the message box instead; for example, "TitleID: 7"
							' followed by the error text on the next line.
							If gridRow Is Nothing Then
								errorMessages.Add(String.Format("{0}: {1}{2}", Fields.Grid_Columns.TitleID.ColumnName, errorDataRowID, vbNewLine & errorDataRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)))
							Else
								Dim rowIndex As Integer = gridData.Rows.IndexOf(gridRow)
								' Replacing the whole ItemArray restores the user's edited values
								' together with the error flag and text.
								gridData.Rows(rowIndex).ItemArray = errorDataRow.ItemArray
							End If

						Else

							Dim rowToAdd As Data.DataRow = gridData.NewRow()
							rowToAdd.ItemArray = errorDataRow.ItemArray
							' Inserting at index 0 places these unmatched rows at the top of the
							' grid.
							gridData.Rows.InsertAt(rowToAdd, 0)

						End If

					Next

					If errorMessages.Count > 0 Then

						MessageBoxHelper.ShowOK(
						 "Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user." _
						 + vbNewLine + vbNewLine +
						 "Rows affected:" +
						 vbNewLine + vbNewLine +
						 String.Join(vbNewLine, errorMessages.ToArray()), False)

					End If

					' Error rows shown on the grid are the ErrorData rows minus those reported in
					' the message box; for example, 3 error rows with 1 missing leaves 2 on the
					' grid, which enables the error button column.
					If .Grid.ErrorData.Rows.Count > errorMessages.Count Then

						'Unresolved errors exist on the grid.
						Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Select

					Else
						Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Unavailable
					End If

					' While error rows are shown, inserting is disabled and the grid stays dirty,
					' so the failed rows can be saved again.
					.Grid.IsInsertable = False
					.Grid.IsDirty = .Grid.ErrorData.Rows.Count > errorMessages.Count

				Else

					'No errors exist on the grid.
					Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Unavailable
					.Grid.IsInsertable = True
					.Grid.IsDirty = False

				End If

				' ErrorData is cleared once merged, so each set of errors is shown once and the
				' next save builds a new one.
				.Grid.ErrorData = Nothing

				.Grid.RefreshGrid(gridData, Nothing)

				.Grid.ControlPermissions.ApplyPermissionType()

			End With

		End Sub

		Public Function Grid_Save() As Boolean

			With _cfg
				With .Fields

					If .Grid.IsDirty Then

						' The counts restart so that SuccessCount and ErrorCount reflect only this
						' save.
						.Grid.ResetCounts()

						' Delete all removed rows such that the deleted rows are removed.
						For Each deletedRow As Data.DataRow In (From row As Data.DataRow In .Grid.Data
										  Where row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName).GetValueOrDefault()
										  Select row)

							' Deletes run before saves, and a failure is recorded on its row
							' without stopping the loop.
							Dim result = RENNONOR.DataLayer.Title.Delete(deletedRow.Field(Of Int32?)(ZALRONOR.Common.DAL.Silos.Title.Fields.TITLEID))
							If Not result.Success Then

								' Only non-validation failures are logged; validation failures
								' reach the user only through the row's error text.
								If result.IsNotValidation Then
									MainForm.LogScreenProcResultError(result)
								End If

								'Record the exception details on the data
								deletedRow.SetField(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage)
								deletedRow.SetField(Of Boolean)(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)

								' ErrorData is created on the first failure from the grid data's
								' Clone, and ImportRow then adds a copy of each failed row.
								If .Grid.ErrorData Is Nothing Then
									.Grid.ErrorData = .Grid.Data.Clone()
								End If

								.Grid.ErrorData.ImportRow(deletedRow)

								.Grid.ErrorCount += 1

							Else
								.Grid.SuccessCount += 1
							End If

						Next

						' Save all rows that have changed.
						For Each changedRow As Data.DataRow In (From row As Data.DataRow In .Grid.Data
									   Where row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName) _
										 AndAlso Not row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName)
									   Select row)

							' A null active flag is sent as False, while the ID and name are
							' passed as they are.
							Dim result = RENNONOR.DataLayer.Title.Save(changedRow.Field(Of Boolean?)(ZALRONOR.Common.DAL.Silos.Title.Fields.ISACTIVE).GetValueOrDefault(), changedRow.Field(Of Int32?)(ZALRONOR.Common.DAL.Silos.Title.Fields.TITLEID), changedRow.Field(Of String)(ZALRONOR.Common.DAL.Silos.Title.Fields.TITLENAME))

							If Not result.Success Then

								If result.IsNotValidation Then
									MainForm.LogScreenProcResultError(result)
								End If

								'Record the exception details on the data
								changedRow.SetField(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage)
								changedRow.SetField(Of Boolean)(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)

								If .Grid.ErrorData Is Nothing Then
									.Grid.ErrorData = .Grid.Data.Clone()
								End If

								.Grid.ErrorData.ImportRow(changedRow)

								.Grid.ErrorCount += 1
							Else

								.Grid.SuccessCount += 1
							End If

						Next

					End If

					' This value is returned even when the grid was not dirty, in which case no
					' data layer call is made and the counts are not reset.
					Return .Grid.IsSuccess

				End With

			End With

		End Function

	End Class

End Namespace
