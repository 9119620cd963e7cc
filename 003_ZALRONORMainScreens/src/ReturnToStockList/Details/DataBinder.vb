' Loads one production list record and its return-to-stock item rows into a screen's fields and
' grid, and writes grid edits back through the data layer. RefreshControls takes the list ID from
' the spawn parameters, caches the record through LoadScreenData, then copies its values into the
' fields. Refresh_ProductionListItem_ReturnToStockGrid fetches item rows using the filter values
' that RefreshMainFilters prepares, adds bookkeeping columns, and merges in error rows kept from
' the last save. ProductionListItem_ReturnToStockGrid_Save deletes flagged rows, then saves
' changed ones, and stores each failure in the grid's ErrorData so the next grid refresh can show
' it.
Imports ZALRONOR.Common.DAL
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Reports.ReturnToStockItem.PDF
Imports ZALRONOR.Common.Structures
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings

Namespace ReturnToStockList.Details
Public Class DataBinder

    ''' <summary>
    ''' Screen configuration shared by every method here: the bound fields, the spawn parameters and
    ''' the initialised and abort flags.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Cleared at construction and again at the end of each full RefreshControls pass, so values
    ''' that were just loaded do not count as unsaved edits.
    ''' </summary>
    Public Property IsDirty As Boolean

    Public Sub New(ByVal configuration As Configuration)
        IsDirty = False
        _cfg = configuration
        IsDirty = False
    End Sub

    ''' <summary>
    ''' Caches the single production list row in SCREENDATA.CacheItem when an ID is set. It throws
    ''' ScreenDataException if the call fails or does not return a single row. With no ID the cache
    ''' is cleared, so a row from an earlier list cannot be read.
    ''' </summary>
    Private Sub LoadScreenData()
        With _cfg.Fields
            If .ProductionListID.HasValue Then
                Dim Data = RENNONOR.DataLayer.ProductionList.Get(.ProductionListID)
                If Not Data.Success Then Throw New ScreenDataException(Data)
                If Not Data.IsSingleRow Then Throw New ScreenDataException(Data, True)
                SCREENDATA.CacheItem = Data
            Else
                SCREENDATA.CacheItem = Nothing
            End If

        End With
    End Sub

    ''' <summary>
    ''' Copies the cached production list values into the fields with events suppressed. The Finally
    ''' block turns suppression back off even if loading throws.
    ''' </summary>
    Public Sub RefreshControls()
        With _cfg.Fields

            WFSV.IsSuppressEvents = True
            Try

            ' On first load every bound field is cleared, and then ProductionListID is taken from
            ' the spawn parameters. This is the only place in this class where the ID is set.
            If Not _cfg.IsInitialised Then
                .ClientID = Nothing
                .IsUnconfirmed = False
                .JobID = Nothing
                .ProductionListFullName = Nothing
                .ProductionListID = Nothing
                .ProductionListNo = Nothing

                .ProductionListID = _cfg.SpawnParameters.ProductionListID
            End If

            LoadScreenData()

            ' The early Return still runs the Finally block, so events are re-enabled. It skips
            ' the IsDirty reset at the end.
            If _cfg.IsAbortAndClose Then
                Return
            End If

            ' Every read from the cache is guarded by HasValue, because LoadScreenData leaves the
            ' cache as Nothing when there is no ID.
            If .ProductionListID.HasValue Then .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.ProductionList.Fields.CLIENTID, True)
            If .ProductionListID.HasValue Then .IsUnconfirmed = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.ProductionList.Fields.ISUNCONFIRMED, True)
            If Not .ProductionListID.HasValue Then
                If Not _cfg.IsInitialised Then
                    .IsUnconfirmed = False
                End If
            End If

            If .ProductionListID.HasValue Then .JobID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.ProductionList.Fields.JOBID, True)
            If .ProductionListID.HasValue Then .ProductionListFullName = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.ProductionList.Fields.PRODUCTIONLISTFULLNAME, True)
            If .ProductionListID.HasValue Then .ProductionListNo = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.ProductionList.Fields.PRODUCTIONLISTNO, True)

            Finally
            WFSV.IsSuppressEvents = False
            End Try

            ' Runs after the Try block, so it is reached only when loading did not throw and was
            ' not aborted.
            IsDirty = False

        End With
    End Sub

    Public Sub SetControlInitialValues()
    End Sub

    ''' <summary>
    ''' Shows the grid only when a production list ID is set. It reloads the rows with the current
    ''' filters and re-applies error rows left by the last save.
    ''' </summary>
    Public Sub Refresh_ProductionListItem_ReturnToStockGrid()
        With _cfg.Fields

            RefreshGridCombos_ProductionListItem_ReturnToStockGrid()

            If .ProductionListID.HasValue Then

                RefreshGridCombos_ProductionListItem_ReturnToStockGrid()

                ' Rows are filtered by the search text, the list ID and the selected product type,
                ' which are the same inputs the report uses.
                ProductionListItem_ReturnToStockGrid_DATA.CacheItem = RENNONOR.DataLayer.ProductionListItem_ReturnToStock.Get(.DBSearchTextFilterTextBox.Value, .ProductionListID, .ProductTypeIDFilterComboBox.SelectedValue)
                If Not ProductionListItem_ReturnToStockGrid_DATA.CacheItem.Success Then Throw New ScreenDataException(ProductionListItem_ReturnToStockGrid_DATA.CacheItem)

                .ProductionListItem_ReturnToStockGrid.ControlPermissions.RuntimePermissionType = _
                    Security.PermissionType.Enabled

                ' Adds client-side bookkeeping columns to the fetched table. Their defaults mark
                ' each row as valid, not deleted, unchanged and error-free, with empty error text,
                ' so rows added later start in that state too.
                Dim data As DataTable = ProductionListItem_ReturnToStockGrid_DATA.CacheItem.Data
                data.Columns.Add(New DataColumn(Fields.ProductionListItem_ReturnToStockGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                data.Columns.Add(New DataColumn(Fields.ProductionListItem_ReturnToStockGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                data.Columns.Add(New DataColumn(Fields.ProductionListItem_ReturnToStockGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                data.Columns.Add(New DataColumn(Fields.ProductionListItem_ReturnToStockGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                data.Columns.Add(New DataColumn(Fields.ProductionListItem_ReturnToStockGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                ' ErrorData holds rows that failed in the last save. A row with an ID replaces the
                ' matching fetched row. A row without an ID is inserted as a new row. A row whose
                ' ID is no longer fetched is listed in a message instead.
                If .ProductionListItem_ReturnToStockGrid.ErrorData IsNot Nothing Then

                    Dim notFoundList As New List(Of String)

                    For Each row As DataRow In .ProductionListItem_ReturnToStockGrid.ErrorData.Rows
                        Dim productionListItemID As Integer? = row.Field(Of Integer?)(Fields.ProductionListItem_ReturnToStockGrid_Columns.ProductionListItemID.ColumnName)
                        If productionListItemID.HasValue Then
                            Dim gridRow = From row2 As DataRow In data.Rows Where row2.Field(Of Integer?)(Fields.ProductionListItem_ReturnToStockGrid_Columns.ProductionListItemID.ColumnName) = productionListItemID Select row2
                            If Not gridRow.Any Then
                                notFoundList.Add(String.Format("{0}: {1}{2}", Fields.ProductionListItem_ReturnToStockGrid_Columns.ProductionListItemID.ColumnName, productionListItemID, vbCrLf & row.Field(Of String)(Fields.ProductionListItem_ReturnToStockGrid_Columns.COLUMN_ERRORTEXT.ColumnName)))
                            Else
                                ' Copying the ItemArray wholesale depends on ErrorData having the
                                ' same columns as this table. Save builds ErrorData as a schema
                                ' clone of the grid data, which already includes the bookkeeping
                                ' columns.
                                data.Rows(data.Rows.IndexOf(gridRow(0))).ItemArray = row.ItemArray
                            End If
                        Else
                            Dim newRow As DataRow = data.NewRow
                            newRow.ItemArray = row.ItemArray
                            ' Error rows without an ID go to the top of the grid, at index 0.
                            data.Rows.InsertAt(newRow, 0)
                        End If
                    Next

                    If notFoundList.Count > 0 Then MessageBoxHelper.ShowOK( _
                        String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbCrLf & vbCrLf, vbCrLf & vbCrLf, String.Join(vbCrLf, notFoundList.ToArray)))

                    ' The error button is shown only if at least one error row was placed. For
                    ' example, with 3 error rows of which 1 was not found, 3 > 1, so the button is
                    ' visible and the grid is marked dirty so the rows can be saved again.
                    If .ProductionListItem_ReturnToStockGrid.ErrorData.Rows.Count > notFoundList.Count Then
                        Fields.ProductionListItem_ReturnToStockGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Visible
                    Else
                        Fields.ProductionListItem_ReturnToStockGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
                    End If

                    .ProductionListItem_ReturnToStockGrid.IsDirty = .ProductionListItem_ReturnToStockGrid.ErrorData.Rows.Count > notFoundList.Count
                Else
                    Fields.ProductionListItem_ReturnToStockGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
                    .ProductionListItem_ReturnToStockGrid.IsDirty = False
                End If

                ' ErrorData is cleared once it has been merged, so the same errors are not applied
                ' again on the next refresh.
                .ProductionListItem_ReturnToStockGrid.ErrorData = Nothing

                .ProductionListItem_ReturnToStockGrid.RefreshGrid(DirectCast(data, DataTable))

                .ProductionListItem_ReturnToStockGrid.ControlPermissions.DesignPermissionType = _
                    Security.PermissionType.Enabled
            Else
                ' With no production list the grid is hidden. ApplyPermissionType below applies
                ' whichever setting was chosen.
                .ProductionListItem_ReturnToStockGrid.ControlPermissions.DesignPermissionType = _
                    Security.PermissionType.Hidden
            End If
            .ProductionListItem_ReturnToStockGrid.ControlPermissions.ApplyPermissionType()


        End With
    End Sub

    ''' <summary>
    ''' Reloads the stock location list each time it is called and binds it to the StockLocationID
    ''' column's combo. A failed load throws ScreenDataException.
    ''' </summary>
    Private Sub RefreshGridCombos_ProductionListItem_ReturnToStockGrid()
        With _cfg.Fields
            ProductionListItem_ReturnToStockGrid_DATA.StockLocationID_CACHEITEM = RENNONOR.DataLayer.StockLocation.Get(False, Nothing)
            If Not ProductionListItem_ReturnToStockGrid_DATA.StockLocationID_CACHEITEM.Success Then Throw New ScreenDataException(ProductionListItem_ReturnToStockGrid_DATA.StockLocationID_CACHEITEM)

            .ProductionListItem_ReturnToStockGrid.SetComboData( _
                Fields.ProductionListItem_ReturnToStockGrid_Columns.StockLocationID, ProductionListItem_ReturnToStockGrid_DATA.StockLocationID_CACHEITEM?.Data)
        End With
    End Sub

    ''' <summary>
    ''' Resets the filters on first load, loads the product type choices with events suppressed,
    ''' then sets the filter button state.
    ''' </summary>
    Public Sub RefreshMainFilters()
        With _cfg.Fields

            WFSV.IsSuppressEvents = True
            Try

            If Not _cfg.IsInitialised Then
                .ProductTypeIDFilterComboBox.SelectedValue = Nothing
                .DBSearchTextFilterTextBox.Value = Nothing
            End If

            ' The combo uses PRODUCTTYPEID as its value and PRODUCTTYPENAME as its display text. A
            ' failed load throws before Initialize runs.
            FILTER_PANEL_DATA.ProductTypeID_CACHEITEM = RENNONOR.DataLayer.ProductType.Get(False, False)
            If Not FILTER_PANEL_DATA.ProductTypeID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ProductTypeID_CACHEITEM)
            .ProductTypeIDFilterComboBox.Initialize( _
                FILTER_PANEL_DATA.ProductTypeID_CACHEITEM.Data, Silos.ProductType.Fields.PRODUCTTYPEID, Silos.ProductType.Fields.PRODUCTTYPENAME)

            Finally
            WFSV.IsSuppressEvents = False
            End Try

            ' Runs after the Finally block, so events are already re-enabled when the button
            ' permission changes.
            If _cfg.DataBinder.Filters_IsValid Then
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = _
                    Security.PermissionType.Enabled
            Else
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = _
                    Security.PermissionType.Hidden
            End If

        End With
    End Sub

    ''' <summary>
    ''' Has no filter checks and returns True, so RefreshMainFilters enables the filter button.
    ''' </summary>
    Public Function Filters_IsValid() As Boolean
        With _cfg.Fields
            Return True
        End With
    End Function

    ''' <summary>
    ''' Returns the full name loaded by RefreshControls, which is Nothing when no production list is
    ''' loaded.
    ''' </summary>
    Public Function GetScreenSubTitle() As String
        Return _cfg.Fields.ProductionListFullName
    End Function

    ''' <summary>
    ''' Builds the report from the subtitle, the product type selection and search text, and the
    ''' list ID. On CacheItemException the report is set to Nothing and the user message is shown.
    ''' </summary>
    Public Sub ReportTab_BindReport()
        With _cfg.Fields
            Try
                .Report_TabReport = New Report( _
                    GetScreenSubTitle(), .ProductTypeIDFilterComboBox.SelectedText, .ProductTypeIDFilterComboBox.SelectedValue, .DBSearchTextFilterTextBox.Value, .ProductionListID)
            Catch ex As CacheItemException
                .Report_TabReport = Nothing
                MessageBoxHelper.ShowOK(ex.UserErrorMessage)
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Does nothing unless the grid is dirty. Counts are reset first, then rows flagged as deleted
    ''' are deleted. After that, rows that are changed and not deleted are saved. A row that was
    ''' both changed and deleted is only deleted. The result is the grid's IsSuccess after counting.
    ''' </summary>
    Public Function ProductionListItem_ReturnToStockGrid_Save() As Boolean
        Try
            With _cfg.Fields

                If .ProductionListItem_ReturnToStockGrid.IsDirty Then

                    .ProductionListItem_ReturnToStockGrid.ResetCounts()

                    For Each deletedRow As DataRow In (From row In .ProductionListItem_ReturnToStockGrid.Data.AsEnumerable() Where row.Field(Of Boolean?)(Fields.ProductionListItem_ReturnToStockGrid_Columns.COLUMN_ISDELETED.ColumnName) Select row)

                        Dim result As ProcResult = RENNONOR.DataLayer.ProductionListItem.Delete(deletedRow.Field(Of Integer?)( _
                            Silos.ProductionListItem_ReturnToStock.Fields.PRODUCTIONLISTITEMID))

                        If Not result.Success Then
                            ' Only errors that are not validation errors are logged. In every
                            ' failure case, the message and error flag are written onto the row.
                            If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                            deletedRow.SetField(Fields.ProductionListItem_ReturnToStockGrid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage)
                            deletedRow.SetField(Fields.ProductionListItem_ReturnToStockGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                            ' ErrorData is created on the first failure as a schema-only clone of
                            ' the grid data. The failing row is then imported into it for the next
                            ' grid refresh.
                            If .ProductionListItem_ReturnToStockGrid.ErrorData Is Nothing Then .ProductionListItem_ReturnToStockGrid.ErrorData = .ProductionListItem_ReturnToStockGrid.Data.Clone
                            .ProductionListItem_ReturnToStockGrid.ErrorData.ImportRow(deletedRow)
                            .ProductionListItem_ReturnToStockGrid.ErrorCount += 1
                        Else
                            .ProductionListItem_ReturnToStockGrid.SuccessCount += 1
                        End If

                    Next

                    For Each changedRow As DataRow In (From row In .ProductionListItem_ReturnToStockGrid.Data.AsEnumerable() Where row.Field(Of Boolean?)(Fields.ProductionListItem_ReturnToStockGrid_Columns.COLUMN_HASCHANGED.ColumnName) AndAlso Not row.Field(Of Boolean?)(Fields.ProductionListItem_ReturnToStockGrid_Columns.COLUMN_ISDELETED.ColumnName) Select row)

                        ' Sends the actual quantity, the item ID and the stock location of each
                        ' changed row.
                        Dim result As ProcResult = RENNONOR.DataLayer.ProductionListItem_ReturnToStock.Save( _
                        changedRow.Field(Of Nullable(Of Decimal))(Silos.ProductionListItem_ReturnToStock.Fields.ACTUALITEMQTY), _
                        changedRow.Field(Of Nullable(Of Integer))(Silos.ProductionListItem_ReturnToStock.Fields.PRODUCTIONLISTITEMID), _
                        changedRow.Field(Of Nullable(Of Integer))(Silos.ProductionListItem_ReturnToStock.Fields.STOCKLOCATIONID))

                        If Not result.Success Then
                            ' Failures are handled the same way as delete failures: logged unless
                            ' they are validation errors, marked on the row, and added to
                            ' ErrorData.
                            If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                            changedRow.SetField(Fields.ProductionListItem_ReturnToStockGrid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage)
                            changedRow.SetField(Fields.ProductionListItem_ReturnToStockGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                            If .ProductionListItem_ReturnToStockGrid.ErrorData Is Nothing Then .ProductionListItem_ReturnToStockGrid.ErrorData = .ProductionListItem_ReturnToStockGrid.Data.Clone
                            .ProductionListItem_ReturnToStockGrid.ErrorData.ImportRow(changedRow)
                            .ProductionListItem_ReturnToStockGrid.ErrorCount += 1
                        Else
                            .ProductionListItem_ReturnToStockGrid.SuccessCount += 1
                        End If
                    Next

                End If

                Return .ProductionListItem_ReturnToStockGrid.IsSuccess

            End With

        Finally

        End Try
    End Function

End Class

End Namespace
