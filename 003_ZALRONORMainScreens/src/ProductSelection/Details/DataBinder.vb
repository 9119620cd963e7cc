Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Security

Imports ZALRONOR.Common
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Silos
Imports ZALRONOR.Common.Structures
Imports ZALRONOR.Common.Expressions
Imports ZALRONOR.Common.Helpers

Imports ZALRONOR.Main.Helpers

Namespace ProductSelection.Details

	''' <summary>
	''' Loads, refreshes, saves and deletes the product record and its selection-item grid for one
	''' screen instance.
	''' </summary>
	Public Class DataBinder

#Region "Fields"

		Private ReadOnly _cfg As Configuration

#End Region


#Region "Properties"

		''' <summary>
		''' Cleared after every refresh and after each successful save of the record.
		''' </summary>
		Public Property IsDirty As Boolean = False

#End Region

#Region " Constructors "

		Public Sub New(ByVal configuration As Configuration)

			_cfg = configuration
			IsDirty = False
			
		End Sub

#End Region

		''' <summary>
		''' An existing record must load as exactly one row. A failed load and a load with any other
		''' row count both throw. With no ID, the cached record is cleared.
		''' </summary>
		Private Sub LoadScreenData()

			With _cfg.Fields

				If (.ProductID.HasValue) Then
					
					' load cache-item for record
					Dim CI As CacheItem = RENNONOR.DataLayer.Product.Get(.ProductID)

					If (Not CI.Success) Then
						Throw New ScreenDataException(CI)
					ElseIf (Not CI.IsSingleRow) Then
						Throw New ScreenDataException(CI, True)
					End If

					SCREENDATA.CacheItem = CI

				Else
					' initialise record-specific cache items to nothing
					SCREENDATA.CacheItem = Nothing

				End If

			End With

		End Sub

		Public Sub RefreshControls()

			With _cfg.Fields

				' Events stay suppressed while controls are filled. Every normal exit must clear
				' the flag.
				WFSV.IsSuppressEvents = True
				Try

			If Not _cfg.IsInitialised Then

				' initialise non-record-specific controls to a default state
					.DefaultStockLocationID = Nothing
					.IsConsumable = False
				.ProductFullName = Nothing
				.ProductID = Nothing
				.ProductTypeID = Nothing
				.TargetQty = Nothing
					.ClientIDComboBox.SelectedValue = Nothing
					.EndClientIDComboBox.SelectedValue = Nothing
					.IsActiveCheckBox.IsChecked = False
				.NotesTextBox.Value = Nothing
				.ProductNameTextBox.Value = Nothing

				' if we are coming back from Abort and Close we need to recover the screen parameter
					.ProductID = _cfg.SpawnParameters.ProductID

			End If

			' initialise record-specific cache-items and do field validation
			LoadScreenData()

			' don't proceed if Abort and Close has been invoked
			If _cfg.IsAbortAndClose Then
				Return

			End If

				' refresh record-specific cache-items from the datalayer if we have a record identity

				If .ProductID.HasValue Then .DefaultStockLocationID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(ZALRONOR.Common.DAL.Silos.Product.Fields.DEFAULTSTOCKLOCATIONID)
				If .ProductID.HasValue Then .IsConsumable = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(ZALRONOR.Common.DAL.Silos.Product.Fields.ISCONSUMABLE)
				' Defaults apply only to a new record on first initialisation. Later refreshes of
				' an unsaved record keep what the user entered.
				If Not .ProductID.HasValue AndAlso Not _cfg.IsInitialised Then .IsConsumable = False
				If .ProductID.HasValue Then .ProductFullName = SCREENDATA.CacheItem.GetSingleValue(Of String)(ZALRONOR.Common.DAL.Silos.Product.Fields.PRODUCTFULLNAME)
				If .ProductID.HasValue Then .ProductTypeID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(ZALRONOR.Common.DAL.Silos.Product.Fields.PRODUCTTYPEID)
				If Not .ProductID.HasValue AndAlso Not _cfg.IsInitialised Then .ProductTypeID = ZALRONOR.Common.DAL.Constants.Enums.ProductType.ProductSelection
				If .ProductID.HasValue Then .TargetQty = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(ZALRONOR.Common.DAL.Silos.Product.Fields.TARGETQTY)

				' The flag passed is True only when there is no record identity.
				SCREENDATA.ClientIDComboBox_CACHEITEM = RENNONOR.DataLayer.Client_SimpleList.Get(Not .ProductID.HasValue)
				If Not SCREENDATA.ClientIDComboBox_CACHEITEM.Success Then
					Throw New ScreenDataException(SCREENDATA.ClientIDComboBox_CACHEITEM, False)
				End If
				.ClientIDComboBox.Initialize(SCREENDATA.ClientIDComboBox_CACHEITEM.Data, Client_SimpleList.Fields.CLIENTID, Client_SimpleList.Fields.CLIENTNAME)
				' The selection is set after Initialize because Initialize replaces the combo's
				' items.
				If (.ProductID.HasValue) Then
					.ClientIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(ZALRONOR.Common.DAL.Silos.Product.Fields.CLIENTID)
				End If

				SCREENDATA.EndClientIDComboBox_CACHEITEM = RENNONOR.DataLayer.EndClient.Get(Not .ProductID.HasValue)
				If Not SCREENDATA.EndClientIDComboBox_CACHEITEM.Success Then
					Throw New ScreenDataException(SCREENDATA.EndClientIDComboBox_CACHEITEM, False)
				End If
				.EndClientIDComboBox.Initialize(SCREENDATA.EndClientIDComboBox_CACHEITEM.Data, ZALRONOR.Common.DAL.Silos.EndClient.Fields.ENDCLIENTID, ZALRONOR.Common.DAL.Silos.EndClient.Fields.ENDCLIENTNAME)
				If (.ProductID.HasValue) Then
					.EndClientIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(ZALRONOR.Common.DAL.Silos.Product.Fields.ENDCLIENTID)
				End If

				If .ProductID.HasValue Then .IsActiveCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(ZALRONOR.Common.DAL.Silos.Product.Fields.ISACTIVE)
				If Not .ProductID.HasValue AndAlso Not _cfg.IsInitialised Then .IsActiveCheckBox.IsChecked = True
				If .ProductID.HasValue Then .NotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(ZALRONOR.Common.DAL.Silos.Product.Fields.NOTES)
				If .ProductID.HasValue Then .ProductNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(ZALRONOR.Common.DAL.Silos.Product.Fields.PRODUCTNAME)

				Finally
				WFSV.IsSuppressEvents = False
				End Try


				' set the IsDirty flag to False
				IsDirty = False

			End With

		End Sub

		Public Sub SetControlInitialValues()

			' this is only called once at startup and only if the screen is not being
			' spawned by another screen. This should be used to initialise default 
			' values on record-specific cache-items and on controls in read/write mode
			' this routine should really be used to set user-visible default values only 

		End Sub

		
		
		''' <summary>
		''' Reloads item lookups and rows for the current product, merges in rows from the last
		''' failed save, and sets grid permissions. Without a record identity the grid is disabled.
		''' </summary>
		Public Sub Refresh_ProductSelectionItemGrid()

			With _cfg.Fields

				' refresh the combo data
				RefreshGridCombos_ProductSelectionItemGrid()

				' refresh the grid only if we have a record identity
				If .ProductID.HasValue Then

					' we're refreshing non-record-specific data so we can refresh combo cache items
					RefreshGridCombos_ProductSelectionItemGrid()

					' refresh the cache-items
					ProductSelectionItemGrid_DATA.CacheItem = RENNONOR.DataLayer.ProductSelectionItem.Get(.ProductID, .ProductSelectionItem_ProductTypeIDFilterComboBox.SelectedValue)

					If Not ProductSelectionItemGrid_DATA.CacheItem.Success Then
						Throw New ScreenDataException(ProductSelectionItemGrid_DATA.CacheItem)
					End If

					.ProductSelectionItemGrid.ControlPermissions.RuntimePermissionType = PermissionType.Writeable

					' for each result row add any errors and report errors from save attempt
					Dim dt As DataTable = ProductSelectionItemGrid_DATA.CacheItem.Data

					' add the ISVALID HASCHANGED ISDELETED COLUMN_ERRORBUTTON and COLUMN_ERRORTEXT column to the data table and set ISVALID as default
					dt.Columns.Add(New DataColumn(Fields.ProductSelectionItemGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
					dt.Columns.Add(New DataColumn(Fields.ProductSelectionItemGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
					dt.Columns.Add(New DataColumn(Fields.ProductSelectionItemGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
					dt.Columns.Add(New DataColumn(Fields.ProductSelectionItemGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
					dt.Columns.Add(New DataColumn(Fields.ProductSelectionItemGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = String.Empty})

					' system exceptions (or those that really should never happen) will have no relationship to
					' rows displayed on the grid and are rather for logging purposes.
					If (.ProductSelectionItemGrid.ErrorData IsNot Nothing) Then

						Dim RowMessages As New List(Of String)

						For Each errorRow As DataRow In .ProductSelectionItemGrid.ErrorData.Rows
							' the user will need to refresh for a user message to be displayed as the error data will be 
							' deleted so we only need to set ISVALID=false on those rows that have been saved.
							Dim rowID = errorRow.Field(Of Integer?)(Fields.ProductSelectionItemGrid_Columns.ProductSelectionItemID.ColumnName)
							If (rowID.HasValue) Then

								Dim rows = From row As DataRow In dt.Rows
												Where (row.Field(Of Integer?)(Fields.ProductSelectionItemGrid_Columns.ProductSelectionItemID.ColumnName) = rowID)
												Select row

								If (rows.Any()) Then
									' ItemArray copies values by position, so this depends on
									' ErrorData having the same column layout as dt, including the
									' five columns added above in this order. The failed row's
									' values replace the freshly loaded ones, so the user's
									' unsaved edits and error text show again.
									dt.Rows(dt.Rows.IndexOf(rows(0))).ItemArray = errorRow.ItemArray
								Else
									' The row was saved before but is missing from the fresh data,
									' so its error can only be reported in the message below.
									RowMessages.Add($"{Fields.ProductSelectionItemGrid_Columns.ProductSelectionItemID.ColumnName}: {rowID}{vbCrLf & errorRow.Field(Of String)(Fields.ProductSelectionItemGrid_Columns.COLUMN_ERRORTEXT.ColumnName)}")
								End If
							Else
								' A row with no ID was never inserted, so nothing in the fresh
								' data matches it. It is put back at the top of the grid so it can
								' be saved again.
								Dim newRow As DataRow = dt.NewRow
								newRow.ItemArray = errorRow.ItemArray
								dt.Rows.InsertAt(newRow, 0)
							End If

						Next

						If (RowMessages.Count > 0) Then
							MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. " &
													  $"The related grid row may have been updated or deleted by another user.{vbCrLf}{vbCrLf}" &
													  $"Rows affected:{vbCrLf}{vbCrLf}{String.Join(vbCrLf, RowMessages.ToArray)}", False)
						End If

						' we must keep an error-column if any rows failed to save OR any rows previously failed to save OR they've been downloaded
						' from the database (e.g. if the row has been updated, deleted or inserted by another user) because the last save to this
						' datatable had errors - we don't want to delete the rows as this would remove any record of the user changes
						If (.ProductSelectionItemGrid.ErrorData.Rows.Count > RowMessages.Count) Then
							' Error rows different from success rows means rows still need to be resaved, therefore keep error feedback
							Fields.ProductSelectionItemGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
						Else
							' Error rows same as success rows means row errors have been failed (i.e. because record didn't change), therefore hide feedback
							Fields.ProductSelectionItemGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disabled
						End If

						' don't allow inserts if errors have been saved
						.ProductSelectionItemGrid.IsInsertable = False

						' set the grid as IsDirty as we have to resave any records
						' that failed to save. This is important as it ensures that
						' IsGridRowLevelDirty() returns True and will prevent the 
						' security checks from preventing saving.
						.ProductSelectionItemGrid.IsDirty = .ProductSelectionItemGrid.ErrorData.Rows.Count > RowMessages.Count

					Else

						Fields.ProductSelectionItemGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disabled
						' allow inserts
						.ProductSelectionItemGrid.IsInsertable = True

						.ProductSelectionItemGrid.IsDirty = False

					End If

					' ErrorData is cleared once merged so a later refresh does not apply it again.
					' The next failed save builds it anew.
					.ProductSelectionItemGrid.ErrorData = Nothing
					.ProductSelectionItemGrid.RefreshGrid(dt)
					.ProductSelectionItemGrid.ControlPermissions.DesignPermissionType = PermissionType.Writeable

				Else

					' if we aren't refreshing grid data then we don't want
					' any data represented on the grid
					.ProductSelectionItemGrid.ControlPermissions.DesignPermissionType = PermissionType.Disabled

				End If

				' apply permission state changes
				.ProductSelectionItemGrid.ControlPermissions.ApplyPermissionType()

			End With

		End Sub

		''' <summary>
		''' Throws at the first lookup that fails, leaving later grid combos with their previous
		''' data.
		''' </summary>
		Private Sub RefreshGridCombos_ProductSelectionItemGrid()

			With _cfg.Fields

				ProductSelectionItemGrid_DATA.ProductTypeID_CACHEITEM = RENNONOR.DataLayer.ProductType.Get(False, True)

				If (Not ProductSelectionItemGrid_DATA.ProductTypeID_CACHEITEM.Success) Then
					Throw New ScreenDataException(ProductSelectionItemGrid_DATA.ProductTypeID_CACHEITEM)
				Else
					.ProductSelectionItemGrid.SetComboData(Fields.ProductSelectionItemGrid_Columns.ProductTypeID, ProductSelectionItemGrid_DATA.ProductTypeID_CACHEITEM?.Data)
				End If

				ProductSelectionItemGrid_DATA.ProductID_CACHEITEM = RENNONOR.DataLayer.Product_SimpleList.Get(False)

				If (Not ProductSelectionItemGrid_DATA.ProductID_CACHEITEM.Success) Then
					Throw New ScreenDataException(ProductSelectionItemGrid_DATA.ProductID_CACHEITEM)
				Else
					.ProductSelectionItemGrid.SetComboData(Fields.ProductSelectionItemGrid_Columns.ProductID, ProductSelectionItemGrid_DATA.ProductID_CACHEITEM?.Data)
				End If

				ProductSelectionItemGrid_DATA.ProductOptionID_CACHEITEM = RENNONOR.DataLayer.ProductOption.Get(False)

				If (Not ProductSelectionItemGrid_DATA.ProductOptionID_CACHEITEM.Success) Then
					Throw New ScreenDataException(ProductSelectionItemGrid_DATA.ProductOptionID_CACHEITEM)
				Else
					.ProductSelectionItemGrid.SetComboData(Fields.ProductSelectionItemGrid_Columns.ProductOptionID, ProductSelectionItemGrid_DATA.ProductOptionID_CACHEITEM?.Data)
				End If

			End With

		End Sub
		
		Public Sub RefreshTabFilters_ProductSelectionItemTab()

			Try

				With _cfg.Fields

					' refresh cache-items for all filter combos
					TAB_PRODUCTSELECTIONITEM_FILTER_DATA.ProductTypeID_CACHEITEM = RENNONOR.DataLayer.ProductType.Get(False)
					If Not TAB_PRODUCTSELECTIONITEM_FILTER_DATA.ProductTypeID_CACHEITEM.Success Then
						Throw New ScreenDataException(TAB_PRODUCTSELECTIONITEM_FILTER_DATA.ProductTypeID_CACHEITEM)
					End If

					' initialize combos
					WFSV.IsSuppressEvents = True
					' Events are suppressed so that loading the filter items does not run change
					' handling.
					.ProductSelectionItem_ProductTypeIDFilterComboBox.Initialize(TAB_PRODUCTSELECTIONITEM_FILTER_DATA.ProductTypeID_CACHEITEM.Data, ZALRONOR.Common.DAL.Silos.ProductType.Fields.PRODUCTTYPEID, ZALRONOR.Common.DAL.Silos.ProductType.Fields.PRODUCTTYPENAME)
					WFSV.IsSuppressEvents = False

				End With


			Catch ex As ScreenDataException

				' Both exception kinds end in abort and close, and the critical error is then
				' reported from Finally.
				_cfg.SetAbortAndClose(ex)

			Catch ex As Exception

				_cfg.SetAbortAndClose(ex)

			Finally

				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg, , "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\ProductSelection\ProductSelection.Details\DataBinder.vb", "RefreshTabFilters_ProductSelectionItemTab")
				End If

			End Try

		End Sub

		Public Function ProductSelectionItemTabFilters_IsValid() As Boolean

			With _cfg.Fields

			End With

			Return True

		End Function

		Public Function GetScreenSubTitle() As String

			' we can return a string here (e.g. the record name)
			' to append to the default screen title
			Return _cfg.Fields.ProductFullName

		End Function

		Public Function Main_PreSave() As Boolean

			With _cfg.Fields

				' Build a list of messages.
				Dim ValidationMessages As New List(Of String)

			    ' Output messages, if any.
				If (ValidationMessages.Count > 0) Then
					MessageBoxHelper.ShowOK(String.Join(vbCrLf, ValidationMessages), False)
				End If

				' Indicates we aren't OK to proceed if we've got any user validation messages to show.
				Return ValidationMessages.Count = 0

			End With

		End Function

		Public Function Main_Save() As Boolean

			With _cfg.Fields

				' save record & get save result
				Dim PR As ProcResult = RENNONOR.DataLayer.Product.Save(.ClientIDComboBox.SelectedValue, _
				.DefaultStockLocationID, _
				.EndClientIDComboBox.SelectedValue, _
				.IsActiveCheckBox.IsChecked.Value, _
				.IsConsumable.Value, _
				.NotesTextBox.Value, _
				.ProductID, _
				.ProductNameTextBox.Value, _
				.ProductTypeID, _
				.TargetQty)

				' if save is successful update control IDs from ProcResult
				If PR.Success Then
					
					' The returned ID is stored so that later saves and the item grid use the
					' record's identity.
					.ProductID = PR.ReturnValue
					IsDirty = False

				Else

					If PR.IsNotValidation Then
						MainForm.LogScreenProcResultError(PR)
					End If

					MessageBoxHelper.ShowOK(PR.UserErrorMessage, False)

				End If

				' disable inserts if version validation failed or continue saving 
				' then re-enable inserts for the next save if/when one occurs
				_cfg.HasRowVersionValidation = PR.HasRowVersionValidation

				Return PR.Success

			End With

		End Function

		Public Function ProductSelectionItemGrid_Save() As Boolean

			Try

				With _cfg.Fields

					' don't save if we aren't dirty
					If Not .ProductSelectionItemGrid.IsDirty Then
						' Nothing to save, so the result of the last attempt is returned
						' unchanged.
						Return .ProductSelectionItemGrid.IsSuccess
					End If

					' Counts are reset first so IsSuccess reflects only this save attempt.
					.ProductSelectionItemGrid.ResetCounts()

					' Deletes run before saves. A null ISDELETED counts as not deleted here.
					For Each deletedRow As DataRow In From r As DataRow In .ProductSelectionItemGrid.Data Where r.Field(Of Boolean?)(Fields.ProductSelectionItemGrid_Columns.COLUMN_ISDELETED.ColumnName).GetValueOrDefault()

						Dim PR As ProcResult = RENNONOR.DataLayer.ProductSelectionItem.Delete(deletedRow.Field(Of Integer?)(ProductSelectionItem.Fields.PRODUCTSELECTIONITEMID))


						If PR.Success Then

							.ProductSelectionItemGrid.SuccessCount += 1

						Else

							If (PR.IsNotValidation) Then
								MainForm.LogScreenProcResultError(PR)
							End If

							' Error text and flag are set on the row before it is copied, so the
							' copy carries them into the next grid refresh.
							deletedRow.SetField(Fields.ProductSelectionItemGrid_Columns.COLUMN_ERRORTEXT.ColumnName, PR.UserErrorMessage)
							deletedRow.SetField(Fields.ProductSelectionItemGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)

							If (.ProductSelectionItemGrid.ErrorData Is Nothing) Then
								' Clone copies the table's columns but no rows. ErrorData is
								' created on the first failure only, so it stays Nothing when
								' every row succeeds.
								.ProductSelectionItemGrid.ErrorData = .ProductSelectionItemGrid.Data.Clone
							End If
							.ProductSelectionItemGrid.ErrorData.ImportRow(deletedRow)

							.ProductSelectionItemGrid.ErrorCount += 1

						End If

					Next

					' loop through any unsaved grid data
					For Each changedRow As DataRow In From r As DataRow In .ProductSelectionItemGrid.Data Where r.Field(Of Boolean?)(Fields.ProductSelectionItemGrid_Columns.COLUMN_HASCHANGED.ColumnName) AndAlso Not r.Field(Of Boolean?)(Fields.ProductSelectionItemGrid_Columns.COLUMN_ISDELETED.ColumnName)

						Dim PR As ProcResult = RENNONOR.DataLayer.ProductSelectionItem.Save(changedRow.Field(Of Decimal?)(ProductSelectionItem.Fields.ITEMQTY),
																										changedRow.Field(Of Integer?)(ProductSelectionItem.Fields.PARENTPRODUCTID),
																										changedRow.Field(Of Integer?)(ProductSelectionItem.Fields.PRODUCTID),
																										changedRow.Field(Of Integer?)(ProductSelectionItem.Fields.PRODUCTOPTIONID),
																										changedRow.Field(Of Integer?)(ProductSelectionItem.Fields.PRODUCTSELECTIONITEMID))

						If (PR.Success) Then

							.ProductSelectionItemGrid.SuccessCount += 1

						Else

							If (PR.IsNotValidation) Then
								MainForm.LogScreenProcResultError(PR)
							End If

							changedRow.SetField(Fields.ProductSelectionItemGrid_Columns.COLUMN_ERRORTEXT.ColumnName, PR.UserErrorMessage)
							changedRow.SetField(Fields.ProductSelectionItemGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)

							If (.ProductSelectionItemGrid.ErrorData Is Nothing) Then
								.ProductSelectionItemGrid.ErrorData = .ProductSelectionItemGrid.Data.Clone
							End If
							.ProductSelectionItemGrid.ErrorData.ImportRow(changedRow)

							.ProductSelectionItemGrid.ErrorCount += 1

						End If

					Next

	
					Return .ProductSelectionItemGrid.IsSuccess

				End With

			Finally

			End Try

		End Function

		''' <summary>
		''' Returns True only when the product delete succeeds. On failure the user sees the
		''' message, and errors other than validation errors are also logged.
		''' </summary>
		Public Function Delete() As Boolean

			Dim PR As ProcResult = RENNONOR.DataLayer.Product.Delete(_cfg.Fields.ProductID)
			If PR.Success Then
				Return True

			Else

				If PR.IsNotValidation Then
					MainForm.LogScreenProcResultError(PR)
				End If

				MessageBoxHelper.ShowOK(PR.UserErrorMessage, False)

				Return False

			End If

		End Function

	End Class

End Namespace
