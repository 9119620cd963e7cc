Imports ZALRONOR.Common
Imports ZALRONOR.Common.Helpers
Imports RalnoRo.WinForms.Extensions.DataTable
Imports RalnoRo.WinForms.Helpers
Imports BT = ZALRONOR.Common.Attributes.DB.BindType

Namespace ProductType.List
	''' <summary>
	''' Loads the product type table into the grid and saves its flagged rows back, making one
	''' data-layer call per row.
	''' </summary>
	Public Class DataBinder
		'---------------------------------------------------------------------------------------------
		'data binder for the grid

#Region "private fields"

        Private ReadOnly _cfg As Configuration

#End Region

        Public Property IsDirty As Boolean = False

#Region "constructors"

        Public Sub New(configuration As Configuration)
		_cfg = configuration
	End Sub

#End Region

		''' <summary>
		''' Refresh the Grid's Data
		''' </summary>
		''' <remarks></remarks>
		Public Sub Refresh_Grid()
			'
			'build grid
			'
			Dim screenFields As ZALRONOR.Main.Screens.ProductType.List.Fields = _cfg.Fields
			'
			'get cache item
			'
			Grid_DATA.CacheItem = RENNONOR.DataLayer.ProductType.Get( False, False )
			' Configuration catches this exception and aborts and closes the screen, so a failed
			' fetch never reaches the grid.
			If Not Grid_DATA.CacheItem.Success Then Throw New Common.Structures.ScreenDataException( Grid_DATA.CacheItem, False )
            
            screenFields.Grid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
			'
			'add in extra columns
			'
			Dim dt As DataTable = Grid_DATA.CacheItem.Data
			' These working columns are added to the fetched table itself. Their defaults give
			' every fetched row the state valid, not deleted, unchanged, unflagged, with empty
			' error text.
			dt.Columns.Add( New DataColumn( Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType( Boolean ) ) With {.DefaultValue = True} )
			dt.Columns.Add( New DataColumn( Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType( Boolean ) ) With {.DefaultValue = False} )
			dt.Columns.Add( New DataColumn( Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType( Boolean ) ) With {.DefaultValue = False} )
			dt.Columns.Add( New DataColumn( Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType( Boolean ) ) With {.DefaultValue = False} )
			dt.Columns.Add( New DataColumn( Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType( String ) ) With {.DefaultValue = ""} )
			'
			'add in my old error data (if any)
			'
			If Not screenFields.Grid.ErrorData Is Nothing Then
				Dim errorRowsNotDisplayed As New List( Of String )
				For Each errorRow As DataRow In screenFields.Grid.ErrorData.Rows
					' A row with an ID already existed. Its fetched values are overwritten with
					' the failed values, so the user's edit and its error text appear again.
					Dim thisProductTypeId As Integer? = errorRow.Field( Of Integer? )( Fields.Grid_Columns.ProductTypeID.ColumnName )
					If thisProductTypeId.HasValue Then
						Dim dr = (From row As DataRow In dt.Rows).
							Where( Function( ByVal row As DataRow ) _
							row.Field( Of Integer? )( Fields.Grid_Columns.ProductTypeID.ColumnName ) = thisProductTypeId ).
							Select( Function( ByVal row As DataRow ) row )

						' The row is missing from the fresh fetch, so its error can only be listed
						' in the message below.
						If Not dr.Any Then
							errorRowsNotDisplayed.Add( String.Format( "{0}: {1}{2}",
								Fields.Grid_Columns.ProductTypeID.ColumnName, thisProductTypeId,
								vbNewLine & errorRow.Field( Of String )( Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName ) ) )
						Else
							Dim drOriginal = dr(0)
							' The ItemArray copy relies on ErrorData having the grid table's
							' column order, since it is a clone of that table.
							dt.Rows(dt.Rows.IndexOf(drOriginal)).ItemArray = errorRow.ItemArray
						End If
					Else
                        ' A row without an ID was an unsaved insert, so it is added again at the
                        ' top.
                        Dim newRow As DataRow = dt.NewRow()
						newRow.ItemArray = errorRow.ItemArray
						dt.Rows.InsertAt(newRow, 0)
					End If
				Next
                If errorRowsNotDisplayed.Count > 0 Then MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine & vbNewLine}Rows affected:{vbNewLine & vbNewLine}{String.Join(vbNewLine, errorRowsNotDisplayed.ToArray)}", False)
                'if any errors show the error column button
                If screenFields.Grid.ErrorData.Rows.Count > errorRowsNotDisplayed.Count Then
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible
                Else
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
				End If
				' The grid stays dirty so the next save retries the restored rows, and inserting
				' is off until then.
				screenFields.Grid.IsInsertable = False 'hide the 'add row' button
				screenFields.Grid.IsDirty = screenFields.Grid.ErrorData.Rows.Count > errorRowsNotDisplayed.Count
			Else
				Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
				screenFields.Grid.IsInsertable = True 'show the 'add row' button
				screenFields.Grid.IsDirty = False
			End If

			'
			'assign data
			'
			screenFields.Grid.ErrorData = Nothing
			screenFields.Grid.RefreshGrid( dt, Nothing )
            screenFields.Grid.ControlPermissions.ApplyPermissionType()

        End Sub

		''' <summary>
		'''  Save the Grid's changed and deleted rows
		''' </summary>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Function Grid_Save() As Boolean
			'
			'Save all the changed and inserted records
			'
			Try
				'
				'get fields
				'
                Dim screenFields = _cfg.Fields
				'
				'if there is anything to save
				'
				If screenFields.Grid.IsDirty Then
					'
					'reset counters
					'
					screenFields.Grid.ResetCounts()
					'
					'First delete records marked for delete
					'
					For Each deletedRow As DataRow In (From row As DataRow In screenFields.Grid.Data Where row.Field( Of Boolean? )( Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName ).GetValueOrDefault() Select row)
						' Deletes run before updates. The update query skips deleted rows, so a
						' row that is both changed and deleted is never saved after its delete.
						Dim dpr As DAL.Framework.ProcResult = RENNONOR.DataLayer.ProductType.Delete( deletedRow.Field( Of Integer? )( DAL.Silos.ProductType.Fields.PRODUCTTYPEID ) )
						If Not dpr.Success Then
							' Only non-validation failures are logged. Validation failures are
							' shown on the row only.
							If dpr.IsNotValidation Then MainForm.LogScreenProcResultError( dpr )
							'
							'for grid records which have errors
							'
							deletedRow.SetField( Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, dpr.UserErrorMessage )
							deletedRow.SetField( Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True )
							'
							'create a record of all the errors. If they cannot modify now, create a report which can be filtered / sorted on.
							'
							If screenFields.Grid.ErrorData Is Nothing Then screenFields.Grid.ErrorData = screenFields.Grid.Data.Clone()
							screenFields.Grid.ErrorData.ImportRow( deletedRow )
							screenFields.Grid.ErrorCount += 1
						Else
							screenFields.Grid.SuccessCount += 1
						End If
					Next
					'
					'then update records which have a changed flag
					'
					For Each changedRow As DataRow In (From row As DataRow In screenFields.Grid.Data Where row.Field( Of Boolean? )( Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName ) AndAlso Not row.Field( Of Boolean? )( Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName ) Select row)
						' Null flags are saved as False.
						Dim dpr As DAL.Framework.ProcResult = RENNONOR.DataLayer.ProductType.Save( changedRow.Field( Of Boolean? )( DAL.Silos.ProductType.Fields.HASPRODUCTOPTION ).GetValueOrDefault(), changedRow.Field( Of Boolean? )( DAL.Silos.ProductType.Fields.ISACTIVE ).GetValueOrDefault(), changedRow.Field( Of Integer? )( DAL.Silos.ProductType.Fields.PRODUCTTYPEID ), changedRow.Field( Of String )( DAL.Silos.ProductType.Fields.PRODUCTTYPENAME ) )
						If Not dpr.Success Then
							If dpr.IsNotValidation Then MainForm.LogScreenProcResultError( dpr )
							'
							'for grid records which have errors
							'
							changedRow.SetField( Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, dpr.UserErrorMessage )
							changedRow.SetField( Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True )
							'
							'create a record of all the errors. If they cannot modify now, create a report which can be filtered / sorted on.
							'
							If screenFields.Grid.ErrorData Is Nothing Then screenFields.Grid.ErrorData = screenFields.Grid.Data.Clone()
							screenFields.Grid.ErrorData.ImportRow( changedRow )
							screenFields.Grid.ErrorCount += 1
						Else
							screenFields.Grid.SuccessCount += 1
						End If
					Next
				End If

				Return screenFields.Grid.IsSuccess
			Finally
			End Try
		End Function

    End Class

End Namespace
