' Binds the purchase order details screen to data held in the SCREENDATA and _DATA cache objects,
' and writes edits back through the RENNONOR data layer. RefreshControls loads the order row by
' PurchaseOrderID and copies its columns into screen fields. Each Refresh_ grid method fetches a
' list into its own cache, adds working columns, merges in rows left in the grid's ErrorData by an
' earlier failed save, and binds the grid. The tab filter methods fill the combo boxes whose
' selections two of the grid fetches pass to the data layer. Saving runs Main_PreSave for range
' checks, then Main_Save, which stores the returned ID in PurchaseOrderID, and
' PurchaseOrderLineGrid_Save, whose failed rows wait in ErrorData for the next grid refresh. All
' screen state passes through _cfg.Fields, so each method sees the values the others left there.
Imports ZALRONOR
Imports ZALRONOR.Common.DAL
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Silos
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Structures
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings

Namespace PurchaseOrder.Details

    ''' <summary>
    ''' Holds only the configuration and a dirty flag; everything else it reads or writes lives in
    ''' _cfg.Fields or in the SCREENDATA and _DATA cache objects, so two binders built on the same
    ''' configuration act on the same screen state.
    ''' </summary>
    Public Class DataBinder

#Region " PUBLIC MEMBERS "

        ''' <summary>
        ''' The configuration passed to the constructor. Every method reads its Fields, and
        ''' RefreshControls also consults IsInitialised, SpawnParameters and IsAbortAndClose through
        ''' it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#End Region

#Region " PUBLIC PROPERTIES "

        ''' <summary>
        ''' Cleared by the constructor, by a RefreshControls that runs to the end and by a
        ''' successful Main_Save; nothing in this class sets it to True.
        ''' </summary>
        Public Property IsDirty As Boolean = False

#End Region

#Region " PUBLIC METHODS "

        ''' <summary>
        ''' Only stores the configuration; no data is loaded until RefreshControls or a grid refresh
        ''' is called.
        ''' </summary>
        Public Sub New(configuration As Configuration)
            _cfg = configuration
            Me.IsDirty = False

        End Sub

#Region " Refresh Controls "

        ''' <summary>
        ''' Load the Base Data for the Screen.
        ''' </summary>
        Private Sub LoadScreenData()
            Dim screenFields As Fields = _cfg.Fields

            ' With no PurchaseOrderID (a new order) nothing is fetched and the cache is emptied,
            ' so readers of SCREENDATA.CacheItem must test PurchaseOrderID first, as
            ' RefreshControls does.
            If screenFields.PurchaseOrderID.HasValue Then
                'Load Data for ID
                Dim result As CacheItem = RENNONOR.DataLayer.PurchaseOrder.Get(screenFields.PurchaseOrderID)
                ' Checks run in order: failed fetch, then a result that is not exactly one row,
                ' then a row whose key column is null. The cache is assigned only in the final
                ' branch, so any failure leaves SCREENDATA.CacheItem holding its earlier value,
                ' and the exception is not caught here or in RefreshControls.
                If Not result.Success Then
                    Throw New ScreenDataException(result, False)
                ElseIf Not result.IsSingleRow Then
                    Throw New ScreenDataException(result, True)
                ElseIf Not result.Data.Rows(0).Field(Of Integer?)(Silos.PurchaseOrder.Fields.PURCHASEORDERID).HasValue Then
                    Throw New ScreenDataException("An error occurred filtering results for 'StockAllocation_JobIDFilterComboBox': 'PurchaseOrderID' is NULL", True, Nothing, result.ParameterText)
                Else
                    ' Only a single row with a non-null key reaches the cache, which is what lets
                    ' RefreshControls read each column as a single value.
                    SCREENDATA.CacheItem = result

                End If

            Else
                ' Emptying the cache here means no order row from an earlier load survives a
                ' switch to a new record.
                SCREENDATA.CacheItem = Nothing
            End If

            ' Clears only the local reference; _cfg.Fields itself is untouched. The same holds
            ' wherever screenFields is set to Nothing at the end of a method.
            screenFields = Nothing
        End Sub

        ''' <summary>
        ''' Populate the controls on the screen.
        ''' </summary>
        Public Sub RefreshControls()
            ' Runs in three stages: reset fields on a screen that is not yet initialised, reload
            ' the cache, then copy cached columns into fields when an ID is known. Exceptions from
            ' LoadScreenData propagate to the caller after the Finally has run.
            Dim screenFields As Fields = _cfg.Fields

            'Suppress events until the binding is complete.
            WFSV.IsSuppressEvents = True
            ' The Finally sets WFSV.IsSuppressEvents back to False on every exit path, including
            ' the early Exit Sub and any exception. It sets False rather than restoring the
            ' earlier value, so a caller that had already suppressed events finds them enabled
            ' afterwards.
            Try

            ' Load the record data into the SCREENDATA cache.

            'New Record: Set initial values that needs to be visible/usable before the screen is Initialised.
            If Not _cfg.IsInitialised Then
                ' Clearing everything first matters because the copy stage below writes only when
                ' PurchaseOrderID has a value; for a new order these Nothing and False values are
                ' what the screen shows.
                screenFields.DeliveryLocationID = Nothing
                screenFields.HasLineItems = False
                screenFields.IsNotPending = False
                screenFields.IsPending = False
                screenFields.OrderStatusID = Nothing
                screenFields.PurchaseByUID = Nothing
                ' PurchaseOrderID is cleared here and then replaced from SpawnParameters just
                ' below. An uninitialised screen opened for an existing order therefore ends up
                ' with that ID and loads it, while one opened with no ID stays a new record.
                screenFields.PurchaseOrderID = Nothing
                screenFields.PurchaseOrderNo = Nothing
                screenFields.SubtitleText = Nothing
                screenFields.SupplierID = Nothing
                screenFields.IsAutoPopulate = False
                screenFields.CreditExcVATTextBox.Value = Nothing
                screenFields.DeliveryExcVATTextBox.Value = Nothing
                screenFields.DeliveryLocationNameTextBox.Value = Nothing
                screenFields.GoodsExcVATTextBox.Value = Nothing
                screenFields.LastDeliveryDateTimeTextBox.Value = Nothing
                screenFields.OrderDateTimeTextBox.Value = Nothing
                screenFields.OrderStatusNameTextBox.Value = Nothing
                screenFields.PrivateNotesTextBox.Value = Nothing
                screenFields.PublicNotesTextBox.Value = Nothing
                screenFields.PurchaseByUserDisplayNameTextBox.Value = Nothing
                screenFields.PurchaseOrderNoTextTextBox.Value = Nothing
                screenFields.ScheduledDeliveryDateTimeDateTimePicker.Value = Nothing
                screenFields.SupplierNameTextBox.Value = Nothing
                screenFields.TotalCreditItemQtyTextBox.Value = Nothing
                screenFields.TotalDeliveryItemQtyTextBox.Value = Nothing
                screenFields.TotalExcVATTextBox.Value = Nothing
                screenFields.TotalItemQtyTextBox.Value = Nothing

                'Set initial values from Spawn Parameters.
                screenFields.PurchaseOrderID = _cfg.SpawnParameters.PurchaseOrderID

            End If

            ' Populates the SCREENDATA cache.
            LoadScreenData()

            ' If the delete records flag is true exit as the screen is being closed.
            If _cfg.IsAbortAndClose Then
                ' Exit Sub inside the Try still runs the Finally, so event suppression is lifted,
                ' but it skips the IsDirty reset that follows End Try, leaving the flag as it was.
                Exit Sub
            End If

            ' Populate the screen control using data from the cache.
            If screenFields.PurchaseOrderID.HasValue Then screenFields.DeliveryLocationID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.PurchaseOrder.Fields.DELIVERYLOCATIONID, True)
            ' Each field is copied only when PurchaseOrderID has a value, the same condition under
            ' which LoadScreenData filled the cache, so GetSingleValue is never called on an empty
            ' cache. On an initialised screen with no ID none of these copies run, and fields keep
            ' their earlier values.
            If screenFields.PurchaseOrderID.HasValue Then screenFields.HasLineItems = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.PurchaseOrder.Fields.HASLINEITEMS, True)
            ' The False fallbacks for the three flags apply only to an uninitialised screen with
            ' no ID and repeat the reset above; an initialised screen without an ID keeps whatever
            ' flag values it had.
            If Not screenFields.PurchaseOrderID.HasValue AndAlso Not _cfg.IsInitialised Then screenFields.HasLineItems = False
            If screenFields.PurchaseOrderID.HasValue Then screenFields.IsNotPending = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.PurchaseOrder.Fields.ISNOTPENDING, True)
            If Not screenFields.PurchaseOrderID.HasValue AndAlso Not _cfg.IsInitialised Then screenFields.IsNotPending = False
            If screenFields.PurchaseOrderID.HasValue Then screenFields.IsPending = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.PurchaseOrder.Fields.ISPENDING, True)
            If Not screenFields.PurchaseOrderID.HasValue AndAlso Not _cfg.IsInitialised Then screenFields.IsPending = False
            If screenFields.PurchaseOrderID.HasValue Then screenFields.OrderStatusID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.PurchaseOrder.Fields.ORDERSTATUSID, True)
            If screenFields.PurchaseOrderID.HasValue Then screenFields.PurchaseByUID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.PurchaseOrder.Fields.PURCHASEBYUID, True)
            If screenFields.PurchaseOrderID.HasValue Then screenFields.PurchaseOrderNo = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.PurchaseOrder.Fields.PURCHASEORDERNO, True)
            If screenFields.PurchaseOrderID.HasValue Then screenFields.SubtitleText = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.PurchaseOrder.Fields.SUBTITLETEXT, True)
            If screenFields.PurchaseOrderID.HasValue Then screenFields.SupplierID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.PurchaseOrder.Fields.SUPPLIERID, True)
            ' IsAutoPopulate is never read from the cache. Both branches set it to False only on
            ' an uninitialised screen and leave it alone otherwise, so Main_Save sends whatever
            ' value it last held.
            If screenFields.PurchaseOrderID.HasValue Then
                If Not _cfg.IsInitialised Then screenFields.IsAutoPopulate = False
            Else
                If Not _cfg.IsInitialised Then screenFields.IsAutoPopulate = False
            End If

            ' The amounts, quantities and totals below are read from the cached row as given, not
            ' computed here. Of these controls, Main_Save sends back only DeliveryExcVAT, the two
            ' notes fields and the scheduled delivery date.
            If screenFields.PurchaseOrderID.HasValue Then screenFields.CreditExcVATTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.PurchaseOrder.Fields.CREDITEXCVAT, True)
            If screenFields.PurchaseOrderID.HasValue Then screenFields.DeliveryExcVATTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.PurchaseOrder.Fields.DELIVERYEXCVAT, True)
            If screenFields.PurchaseOrderID.HasValue Then screenFields.DeliveryLocationNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.PurchaseOrder.Fields.DELIVERYLOCATIONNAME, True)
            If screenFields.PurchaseOrderID.HasValue Then screenFields.GoodsExcVATTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.PurchaseOrder.Fields.GOODSEXCVAT, True)
            If screenFields.PurchaseOrderID.HasValue Then screenFields.LastDeliveryDateTimeTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of DateTime?)(Silos.PurchaseOrder.Fields.LASTDELIVERYDATETIME, True)
            If screenFields.PurchaseOrderID.HasValue Then screenFields.OrderDateTimeTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of DateTime?)(Silos.PurchaseOrder.Fields.ORDERDATETIME, True)
            If screenFields.PurchaseOrderID.HasValue Then screenFields.OrderStatusNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.PurchaseOrder.Fields.ORDERSTATUSNAME, True)
            If screenFields.PurchaseOrderID.HasValue Then screenFields.PrivateNotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.PurchaseOrder.Fields.PRIVATENOTES, True)
            If screenFields.PurchaseOrderID.HasValue Then screenFields.PublicNotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.PurchaseOrder.Fields.PUBLICNOTES, True)
            If screenFields.PurchaseOrderID.HasValue Then screenFields.PurchaseByUserDisplayNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.PurchaseOrder.Fields.PURCHASEBYUSERDISPLAYNAME, True)
            If screenFields.PurchaseOrderID.HasValue Then screenFields.PurchaseOrderNoTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.PurchaseOrder.Fields.PURCHASEORDERNOTEXT, True)
            ' The value set here becomes the picker's InitialValue only when
            ' SetControlInitialValues is called afterwards; Main_PreSave compares the two to
            ' decide whether the date range checks apply.
            If screenFields.PurchaseOrderID.HasValue Then screenFields.ScheduledDeliveryDateTimeDateTimePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of DateTime?)(Silos.PurchaseOrder.Fields.SCHEDULEDDELIVERYDATETIME, True)
            If screenFields.PurchaseOrderID.HasValue Then screenFields.SupplierNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.PurchaseOrder.Fields.SUPPLIERNAME, True)
            If screenFields.PurchaseOrderID.HasValue Then screenFields.TotalCreditItemQtyTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.PurchaseOrder.Fields.TOTALCREDITITEMQTY, True)
            If screenFields.PurchaseOrderID.HasValue Then screenFields.TotalDeliveryItemQtyTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.PurchaseOrder.Fields.TOTALDELIVERYITEMQTY, True)
            If screenFields.PurchaseOrderID.HasValue Then screenFields.TotalExcVATTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.PurchaseOrder.Fields.TOTALEXCVAT, True)
            If screenFields.PurchaseOrderID.HasValue Then screenFields.TotalItemQtyTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.PurchaseOrder.Fields.TOTALITEMQTY, True)


            Finally
            ' Unsuppress events
            WFSV.IsSuppressEvents = False
            End Try

            'Reset the IsDirty flag.
            Me.IsDirty = False

            screenFields = Nothing
        End Sub

        ''' <summary>
        ''' Snapshots the scheduled delivery date so Main_PreSave can tell whether the user changed
        ''' it, so it must run after RefreshControls has loaded the value. Example: an order whose
        ''' stored date is earlier than the picker's MinValue loads, is snapshotted, and still saves
        ''' without a range error if the date is left alone.
        ''' </summary>
        Public Sub SetControlInitialValues()
            Dim screenFields As Fields = _cfg.Fields

            screenFields.ScheduledDeliveryDateTimeDateTimePicker.InitialValue = screenFields.ScheduledDeliveryDateTimeDateTimePicker.Value


            screenFields = Nothing
        End Sub

#End Region

#Region " Grid Refresh Methods "

        ''' <summary>
        ''' Populates the PurchaseOrderLineGrid Grid.
        ''' </summary>
        Public Sub Refresh_PurchaseOrderLineGrid()
            ' Fetches the order's lines by PurchaseOrderID, adds five working columns, overlays
            ' rows from ErrorData left by a failed save, binds the grid and sets its permissions;
            ' with no ID the grid is only hidden. The three grid refresh methods below follow the
            ' same steps with their own fetch, key column and cache.
            Dim screenFields As Fields = _cfg.Fields

            ' HasValue here and the Is Nothing tests in two of the other grid methods are
            ' equivalent for an Integer?; only the order of the branches differs.
            If screenFields.PurchaseOrderID.HasValue Then
                ' Load grid data into cache.
                PurchaseOrderLineGrid_DATA.CacheItem = RENNONOR.DataLayer.PurchaseOrderLine_GridList.Get(screenFields.PurchaseOrderID)
                ' A failed fetch throws before any permission or column change, leaving the grid
                ' as it was; ScreenDataException is not caught in any of the grid refresh methods.
                If Not PurchaseOrderLineGrid_DATA.CacheItem.Success Then Throw New ScreenDataException(PurchaseOrderLineGrid_DATA.CacheItem, False)

                ' In case this is a required refresh, set the runtime type to editable to give the refresh permission to insert/update/delete rows.
                screenFields.PurchaseOrderLineGrid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Editable

                ' Add working/runtime columns to the grid data.
                Dim workingDataTable As DataTable = PurchaseOrderLineGrid_DATA.CacheItem.Data
                ' The working columns are added to the fetched table itself.
                ' DataColumnCollection.Add raises DuplicateNameException if a column of the same
                ' name is already present, so each refresh relies on the data layer returning a
                ' table without them.
                Dim workingColumn As DataColumn
                workingColumn = New DataColumn(Fields.PurchaseOrderLineGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean))
                ' A column's DefaultValue fills every existing row when the column is added and
                ' every later NewRow, so each fetched row starts valid, not deleted, unchanged,
                ' unflagged and with empty error text.
                workingColumn.DefaultValue = True
                workingDataTable.Columns.Add(workingColumn)
                ' IsDeleted is the flag PurchaseOrderLineGrid_Save reads to pick rows to delete,
                ' and ErrorText and ErrorFlag are what it fills in when a delete fails.
                workingColumn = New DataColumn(Fields.PurchaseOrderLineGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean))
                workingColumn.DefaultValue = False
                workingDataTable.Columns.Add(workingColumn)
                workingColumn = New DataColumn(Fields.PurchaseOrderLineGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean))
                workingColumn.DefaultValue = False
                workingDataTable.Columns.Add(workingColumn)
                workingColumn = New DataColumn(Fields.PurchaseOrderLineGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean))
                workingColumn.DefaultValue = False
                workingDataTable.Columns.Add(workingColumn)
                workingColumn = New DataColumn(Fields.PurchaseOrderLineGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String))
                workingColumn.DefaultValue = ""
                workingDataTable.Columns.Add(workingColumn)

                ' Process error data, if exists.
                If screenFields.PurchaseOrderLineGrid.ErrorData IsNot Nothing Then

                    ' Collects one message for each error row whose key is not found in the
                    ' freshly fetched data.
                    Dim unmatchedGridRows As List(Of String)
                    unmatchedGridRows = New List(Of String)

                    ' Error rows are copied by ItemArray, which assigns values by column position.
                    ' That lines up because PurchaseOrderLineGrid_Save builds ErrorData with
                    ' Data.Clone, giving it the grid's own column layout, working columns
                    ' included.
                    For Each errorRow As DataRow In screenFields.PurchaseOrderLineGrid.ErrorData.Rows

                        Dim matchField As Integer? = errorRow.Field(Of Integer?)(Fields.PurchaseOrderLineGrid_Columns.PurchaseOrderLineID.ColumnName)
                        ' A null key marks a row that has no ID yet, so there is nothing to match
                        ' and it is added as a new row.
                        If matchField Is Nothing Then
                            ' Add error row that failed during insert/edit T-SQL.
                            Dim errorGridRow As DataRow
                            errorGridRow = workingDataTable.NewRow
                            errorGridRow.ItemArray = errorRow.ItemArray
                            ' Each keyless row goes to index 0, so several end up in reverse order
                            ' above the fetched rows: error rows A then B give B at row 0 and A at
                            ' row 1.
                            workingDataTable.Rows.InsertAt(errorGridRow, 0) 'Insert at the start
                        Else
                            Dim matchingRows As IEnumerable(Of DataRow)
                            ' In VB, = between two Integer? values yields Nothing when either is
                            ' null, and Where treats that as no match, so fetched rows with a null
                            ' key are never matched.
                            matchingRows = From row As DataRow In workingDataTable.Rows
                                           Where row.Field(Of Integer?)(Fields.PurchaseOrderLineGrid_Columns.PurchaseOrderLineID.ColumnName) = matchField
                                           Select row
                            ' The query is lazy, so Any and the index each run it again over the
                            ' table. The first match is overwritten in place and keeps its
                            ' position; if keys repeat, only that first row takes the error row's
                            ' values.
                            If matchingRows.Any Then
                                ' Replace its matching grid row with the error row.
                                workingDataTable.Rows(workingDataTable.Rows.IndexOf(matchingRows(0))).ItemArray = errorRow.ItemArray
                            Else
                                ' Unable to link error with a grid row, as it no longer exists.
                                unmatchedGridRows.Add(String.Format("{0}: {1}{2}",
                                                                    Fields.PurchaseOrderLineGrid_Columns.PurchaseOrderLineID.ColumnName,
                                                                    matchField,
                                                                    vbCrLf & errorRow.Field(Of String)(Fields.PurchaseOrderLineGrid_Columns.COLUMN_ERRORTEXT.ColumnName)))
                            End If
                        End If
                    Next

                    ' Example entry: an error row with key 42 that is missing from the new data
                    ' gives the key column's name, ": 42", a line break and its error text. All
                    ' entries go into one message box after the loop.
                    If unmatchedGridRows.Count > 0 Then
                        MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}",
                                                               vbCrLf & vbCrLf,
                                                               vbCrLf & vbCrLf,
                                                               String.Join(vbCrLf, unmatchedGridRows.ToArray)), False)
                    End If

                    ' If there are rows present that failed during the save process, set the error free button to be visible, otherwise hide the button.
                    If screenFields.PurchaseOrderLineGrid.ErrorData.Rows.Count > unmatchedGridRows.Count Then
                        ' The button is visible only when at least one error row was placed on the
                        ' grid: 3 error rows with 1 unmatched gives 3 > 1, showing the button and
                        ' keeping the grid dirty so a later save runs again; 2 rows both unmatched
                        ' gives 2 > 2, false, so both stay off. The button column is set through
                        ' the Fields type, not the screenFields instance, and ErrorData is then
                        ' cleared so the same errors are not merged twice.
                        Fields.PurchaseOrderLineGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible
                    Else
                        Fields.PurchaseOrderLineGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
                    End If

                    ' Set the grid to be Dirty.
                    screenFields.PurchaseOrderLineGrid.IsDirty = screenFields.PurchaseOrderLineGrid.ErrorData.Rows.Count > unmatchedGridRows.Count

                Else
                    ' If there are no error rows hide the error free button.
                    Fields.PurchaseOrderLineGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden

                    ' Reset the Dirty flag to false to ensure that this grid isn't saved again.
                    screenFields.PurchaseOrderLineGrid.IsDirty = False

                End If ' ErrorData IsNot Nothing.

                ' Clear Error Data.
                screenFields.PurchaseOrderLineGrid.ErrorData = Nothing

                ' Bind the grid.
                screenFields.PurchaseOrderLineGrid.RefreshGrid(workingDataTable, Nothing)

                ' Lock the grid from being refreshed again during runtime.
                screenFields.PurchaseOrderLineGrid.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable

            Else
                ' With no order there are no lines to show, so the grid is hidden.
                ' ApplyPermissionType below is called on both paths, so whichever permission type
                ' was set in either branch is applied.
                screenFields.PurchaseOrderLineGrid.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
            End If

            'Set permissions for runtime data entry.
            screenFields.PurchaseOrderLineGrid.ControlPermissions.ApplyPermissionType()

            screenFields = Nothing
        End Sub

        ''' <summary>
        ''' Populates the StockAllocationGrid Grid.
        ''' </summary>
        Public Sub Refresh_StockAllocationGrid()
            ' Same steps as Refresh_PurchaseOrderLineGrid, keyed on StockAllocationID. The fetch
            ' also passes the selected job and product from the combo boxes that
            ' RefreshTabFilters_StockAllocationTab fills, so those boxes should be initialised
            ' before this runs.
            Dim screenFields As Fields = _cfg.Fields

            If screenFields.PurchaseOrderID Is Nothing Then
                screenFields.StockAllocationGrid.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
            Else
                ' Load grid data into cache.
                StockAllocationGrid_DATA.CacheItem = RENNONOR.DataLayer.StockAllocation.Get(Nothing,
                                                                                        Nothing,
                                                                                        screenFields.StockAllocation_JobIDFilterComboBox.SelectedValue,
                                                                                        screenFields.StockAllocation_ProductIDFilterComboBox.SelectedValue,
                                                                                        Nothing,
                                                                                        screenFields.PurchaseOrderID)
                If Not StockAllocationGrid_DATA.CacheItem.Success Then Throw New ScreenDataException(StockAllocationGrid_DATA.CacheItem, False)

                ' In case this is a required refresh, set the runtime type to editable to give the refresh permission to insert/update/delete rows.
                screenFields.StockAllocationGrid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Editable

                ' Add working/runtime columns to the grid data.
                Dim workingDataTable As DataTable = StockAllocationGrid_DATA.CacheItem.Data
                ' The working columns and defaults match those of the line grid, so ErrorData
                ' cloned from this grid's data lines up by position in the same way.
                Dim workingColumn As DataColumn
                workingColumn = New DataColumn(Fields.StockAllocationGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean))
                workingColumn.DefaultValue = True
                workingDataTable.Columns.Add(workingColumn)
                workingColumn = New DataColumn(Fields.StockAllocationGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean))
                workingColumn.DefaultValue = False
                workingDataTable.Columns.Add(workingColumn)
                workingColumn = New DataColumn(Fields.StockAllocationGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean))
                workingColumn.DefaultValue = False
                workingDataTable.Columns.Add(workingColumn)
                workingColumn = New DataColumn(Fields.StockAllocationGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean))
                workingColumn.DefaultValue = False
                workingDataTable.Columns.Add(workingColumn)
                workingColumn = New DataColumn(Fields.StockAllocationGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String))
                workingColumn.DefaultValue = ""
                workingDataTable.Columns.Add(workingColumn)

                ' Process error data, if exists.
                If screenFields.StockAllocationGrid.ErrorData IsNot Nothing Then

                    Dim unmatchedGridRows As List(Of String)
                    unmatchedGridRows = New List(Of String)

                    For Each errorRow As DataRow In screenFields.StockAllocationGrid.ErrorData.Rows

                        ' Error rows are matched on StockAllocationID; rows without an ID are
                        ' added at the top, as in the line grid.
                        Dim matchField As Integer? = errorRow.Field(Of Integer?)(Fields.StockAllocationGrid_Columns.StockAllocationID.ColumnName)
                        If matchField Is Nothing Then
                            ' Add error row that failed during insert/edit T-SQL.
                            Dim errorGridRow As DataRow
                            errorGridRow = workingDataTable.NewRow
                            errorGridRow.ItemArray = errorRow.ItemArray
                            workingDataTable.Rows.InsertAt(errorGridRow, 0) 'Insert at the start
                        Else
                            Dim matchingRows As IEnumerable(Of DataRow)
                            matchingRows = From row As DataRow In workingDataTable.Rows
                                           Where row.Field(Of Integer?)(Fields.StockAllocationGrid_Columns.StockAllocationID.ColumnName) = matchField
                                           Select row
                            ' Because the fetch is filtered by job and product, an error row whose
                            ' allocation still exists but falls outside the current selection also
                            ' lands in the unmatched list and is reported as a missing row.
                            If matchingRows.Any Then
                                ' Replace its matching grid row with the error row.
                                workingDataTable.Rows(workingDataTable.Rows.IndexOf(matchingRows(0))).ItemArray = errorRow.ItemArray
                            Else
                                ' Unable to link error with a grid row, as it no longer exists.
                                unmatchedGridRows.Add(String.Format("{0}: {1}{2}",
                                                                    Fields.StockAllocationGrid_Columns.StockAllocationID.ColumnName,
                                                                    matchField,
                                                                    vbCrLf & errorRow.Field(Of String)(Fields.StockAllocationGrid_Columns.COLUMN_ERRORTEXT.ColumnName)))
                            End If
                        End If
                    Next

                    If unmatchedGridRows.Count > 0 Then
                        MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}",
                                                               vbCrLf & vbCrLf,
                                                               vbCrLf & vbCrLf,
                                                               String.Join(vbCrLf, unmatchedGridRows.ToArray)), False)
                    End If

                    ' If there are rows present that failed during the save process, set the error free button to be visible, otherwise hide the button.
                    If screenFields.StockAllocationGrid.ErrorData.Rows.Count > unmatchedGridRows.Count Then
                        ' Same rule as the line grid: shown, with the grid left dirty, only when
                        ' more error rows exist than went unmatched.
                        Fields.StockAllocationGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible
                    Else
                        Fields.StockAllocationGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
                    End If

                    ' Set the grid to be Dirty.
                    screenFields.StockAllocationGrid.IsDirty = screenFields.StockAllocationGrid.ErrorData.Rows.Count > unmatchedGridRows.Count

                Else
                    ' If there are no error rows hide the error free button.
                    Fields.StockAllocationGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden

                    ' Reset the Dirty flag to false to ensure that this grid isn't saved again.
                    screenFields.StockAllocationGrid.IsDirty = False

                End If ' ErrorData IsNot Nothing.

                ' Clear Error Data.
                screenFields.StockAllocationGrid.ErrorData = Nothing

                ' Bind the grid.
                screenFields.StockAllocationGrid.RefreshGrid(workingDataTable, Nothing)

                ' Lock the grid from being refreshed again during runtime.
                screenFields.StockAllocationGrid.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable

            End If

            'Set permissions for runtime data entry.
            screenFields.StockAllocationGrid.ControlPermissions.ApplyPermissionType()

            screenFields = Nothing
        End Sub

        ''' <summary>
        ''' Populates the PurchaseOrderLine_DeliveryGrid Grid.
        ''' </summary>
        Public Sub Refresh_PurchaseOrderLine_DeliveryGrid()
            ' Same pattern again, fetching delivery rows for the order with the delivery status
            ' chosen in its filter combo box, and matching error rows on PurchaseOrderLineID, the
            ' same key the line grid uses.
            Dim screenFields As Fields = _cfg.Fields

            If screenFields.PurchaseOrderID.HasValue Then
                ' Load grid data into cache.
                PurchaseOrderLine_DeliveryGrid_DATA.CacheItem = RENNONOR.DataLayer.PurchaseOrderLine_DeliveryList.Get(screenFields.PurchaseOrderLine_Delivery_DeliveryStatusIDFilterComboBox.SelectedValue,
                                                                                                                 screenFields.PurchaseOrderID)
                If Not PurchaseOrderLine_DeliveryGrid_DATA.CacheItem.Success Then Throw New ScreenDataException(PurchaseOrderLine_DeliveryGrid_DATA.CacheItem, False)

                ' In case this is a required refresh, set the runtime type to editable to give the refresh permission to insert/update/delete rows.
                screenFields.PurchaseOrderLine_DeliveryGrid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Editable

                ' Add working/runtime columns to the grid data.
                Dim workingDataTable As DataTable = PurchaseOrderLine_DeliveryGrid_DATA.CacheItem.Data
                Dim workingColumn As DataColumn
                workingColumn = New DataColumn(Fields.PurchaseOrderLine_DeliveryGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean))
                workingColumn.DefaultValue = True
                workingDataTable.Columns.Add(workingColumn)
                workingColumn = New DataColumn(Fields.PurchaseOrderLine_DeliveryGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean))
                workingColumn.DefaultValue = False
                workingDataTable.Columns.Add(workingColumn)
                workingColumn = New DataColumn(Fields.PurchaseOrderLine_DeliveryGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean))
                workingColumn.DefaultValue = False
                workingDataTable.Columns.Add(workingColumn)
                workingColumn = New DataColumn(Fields.PurchaseOrderLine_DeliveryGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean))
                workingColumn.DefaultValue = False
                workingDataTable.Columns.Add(workingColumn)
                workingColumn = New DataColumn(Fields.PurchaseOrderLine_DeliveryGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String))
                workingColumn.DefaultValue = ""
                workingDataTable.Columns.Add(workingColumn)

                ' Process error data, if exists.
                If screenFields.PurchaseOrderLine_DeliveryGrid.ErrorData IsNot Nothing Then

                    Dim unmatchedGridRows As List(Of String)
                    unmatchedGridRows = New List(Of String)

                    For Each errorRow As DataRow In screenFields.PurchaseOrderLine_DeliveryGrid.ErrorData.Rows

                        ' If several fetched rows carry the same PurchaseOrderLineID, only the
                        ' first of them receives an error row's values.
                        Dim matchField As Integer? = errorRow.Field(Of Integer?)(Fields.PurchaseOrderLine_DeliveryGrid_Columns.PurchaseOrderLineID.ColumnName)
                        If matchField Is Nothing Then
                            ' Add error row that failed during insert/edit T-SQL.
                            Dim errorGridRow As DataRow
                            errorGridRow = workingDataTable.NewRow
                            errorGridRow.ItemArray = errorRow.ItemArray
                            workingDataTable.Rows.InsertAt(errorGridRow, 0) 'Insert at the start
                        Else
                            Dim matchingRows As IEnumerable(Of DataRow)
                            matchingRows = From row As DataRow In workingDataTable.Rows
                                           Where row.Field(Of Integer?)(Fields.PurchaseOrderLine_DeliveryGrid_Columns.PurchaseOrderLineID.ColumnName) = matchField
                                           Select row
                            ' As with the stock allocation grid, the status filter can leave out a
                            ' row that still exists, sending its error to the unmatched list.
                            If matchingRows.Any Then
                                ' Replace its matching grid row with the error row.
                                workingDataTable.Rows(workingDataTable.Rows.IndexOf(matchingRows(0))).ItemArray = errorRow.ItemArray
                            Else
                                ' Unable to link error with a grid row, as it no longer exists.
                                unmatchedGridRows.Add(String.Format("{0}: {1}{2}",
                                                                    Fields.PurchaseOrderLine_DeliveryGrid_Columns.PurchaseOrderLineID.ColumnName,
                                                                    matchField,
                                                                    vbCrLf & errorRow.Field(Of String)(Fields.PurchaseOrderLine_DeliveryGrid_Columns.COLUMN_ERRORTEXT.ColumnName)))
                            End If
                        End If
                    Next

                    If unmatchedGridRows.Count > 0 Then
                        MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}",
                                                               vbCrLf & vbCrLf,
                                                               vbCrLf & vbCrLf,
                                                               String.Join(vbCrLf, unmatchedGridRows.ToArray)), False)
                    End If

                    ' If there are rows present that failed during the save process, set the error free button to be visible, otherwise hide the button.
                    If screenFields.PurchaseOrderLine_DeliveryGrid.ErrorData.Rows.Count > unmatchedGridRows.Count Then
                        Fields.PurchaseOrderLine_DeliveryGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible
                    Else
                        Fields.PurchaseOrderLine_DeliveryGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
                    End If

                    ' Set the grid to be Dirty.
                    screenFields.PurchaseOrderLine_DeliveryGrid.IsDirty = screenFields.PurchaseOrderLine_DeliveryGrid.ErrorData.Rows.Count > unmatchedGridRows.Count

                Else
                    ' If there are no error rows hide the error free button.
                    Fields.PurchaseOrderLine_DeliveryGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden

                    ' Reset the Dirty flag to false to ensure that this grid isn't saved again.
                    screenFields.PurchaseOrderLine_DeliveryGrid.IsDirty = False

                End If ' ErrorData IsNot Nothing.

                ' Clear Error Data.
                screenFields.PurchaseOrderLine_DeliveryGrid.ErrorData = Nothing

                ' Bind the grid.
                screenFields.PurchaseOrderLine_DeliveryGrid.RefreshGrid(workingDataTable, Nothing)

                ' Lock the grid from being refreshed again during runtime.
                screenFields.PurchaseOrderLine_DeliveryGrid.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable

            Else
                ' Hidden when there is no order; the permission is applied below either way.
                screenFields.PurchaseOrderLine_DeliveryGrid.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
            End If

            'Set permissions for runtime data entry.
            screenFields.PurchaseOrderLine_DeliveryGrid.ControlPermissions.ApplyPermissionType()

            screenFields = Nothing
        End Sub

        ''' <summary>
        ''' Populates the PurchaseOrderCreditLineGrid Grid.
        ''' </summary>
        Public Sub Refresh_PurchaseOrderCreditLineGrid()
            ' Same pattern for credit lines, keyed on PurchaseOrderCreditLineID, with the first
            ' fetch argument passed as Nothing.
            Dim screenFields As Fields = _cfg.Fields

            ' Any PurchaseOrderID value counts as an order here; only Nothing hides the grid.
            If screenFields.PurchaseOrderID Is Nothing Then
                screenFields.PurchaseOrderCreditLineGrid.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
            Else
                ' Load grid data into cache.
                PurchaseOrderCreditLineGrid_DATA.CacheItem = RENNONOR.DataLayer.PurchaseOrderCreditLine.Get(Nothing, screenFields.PurchaseOrderID)
                If Not PurchaseOrderCreditLineGrid_DATA.CacheItem.Success Then Throw New ScreenDataException(PurchaseOrderCreditLineGrid_DATA.CacheItem, False)

                ' In case this is a required refresh, set the runtime type to editable to give the refresh permission to insert/update/delete rows.
                screenFields.PurchaseOrderCreditLineGrid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Editable

                ' Add working/runtime columns to the grid data.
                Dim workingDataTable As DataTable = PurchaseOrderCreditLineGrid_DATA.CacheItem.Data
                Dim workingColumn As DataColumn
                workingColumn = New DataColumn(Fields.PurchaseOrderCreditLineGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean))
                workingColumn.DefaultValue = True
                workingDataTable.Columns.Add(workingColumn)
                workingColumn = New DataColumn(Fields.PurchaseOrderCreditLineGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean))
                workingColumn.DefaultValue = False
                workingDataTable.Columns.Add(workingColumn)
                workingColumn = New DataColumn(Fields.PurchaseOrderCreditLineGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean))
                workingColumn.DefaultValue = False
                workingDataTable.Columns.Add(workingColumn)
                workingColumn = New DataColumn(Fields.PurchaseOrderCreditLineGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean))
                workingColumn.DefaultValue = False
                workingDataTable.Columns.Add(workingColumn)
                workingColumn = New DataColumn(Fields.PurchaseOrderCreditLineGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String))
                workingColumn.DefaultValue = ""
                workingDataTable.Columns.Add(workingColumn)

                ' Process error data, if exists.
                If screenFields.PurchaseOrderCreditLineGrid.ErrorData IsNot Nothing Then

                    Dim unmatchedGridRows As List(Of String)
                    unmatchedGridRows = New List(Of String)

                    For Each errorRow As DataRow In screenFields.PurchaseOrderCreditLineGrid.ErrorData.Rows

                        ' Credit line error rows are matched on PurchaseOrderCreditLineID; a null
                        ' ID adds the row at the top.
                        Dim matchField As Integer? = errorRow.Field(Of Integer?)(Fields.PurchaseOrderCreditLineGrid_Columns.PurchaseOrderCreditLineID.ColumnName)
                        If matchField Is Nothing Then
                            ' Add error row that failed during insert/edit T-SQL.
                            Dim errorGridRow As DataRow
                            errorGridRow = workingDataTable.NewRow
                            errorGridRow.ItemArray = errorRow.ItemArray
                            workingDataTable.Rows.InsertAt(errorGridRow, 0) 'Insert at the start
                        Else
                            Dim matchingRows As IEnumerable(Of DataRow)
                            matchingRows = From row As DataRow In workingDataTable.Rows
                                           Where row.Field(Of Integer?)(Fields.PurchaseOrderCreditLineGrid_Columns.PurchaseOrderCreditLineID.ColumnName) = matchField
                                           Select row
                            ' This fetch has no filter, so an unmatched error here means the
                            ' credit line is absent from the fetched data.
                            If matchingRows.Any Then
                                ' Replace its matching grid row with the error row.
                                workingDataTable.Rows(workingDataTable.Rows.IndexOf(matchingRows(0))).ItemArray = errorRow.ItemArray
                            Else
                                ' Unable to link error with a grid row, as it no longer exists.
                                unmatchedGridRows.Add(String.Format("{0}: {1}{2}",
                                                                    Fields.PurchaseOrderCreditLineGrid_Columns.PurchaseOrderCreditLineID.ColumnName,
                                                                    matchField,
                                                                    vbCrLf & errorRow.Field(Of String)(Fields.PurchaseOrderCreditLineGrid_Columns.COLUMN_ERRORTEXT.ColumnName)))
                            End If
                        End If
                    Next

                    If unmatchedGridRows.Count > 0 Then
                        MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}",
                                                               vbCrLf & vbCrLf,
                                                               vbCrLf & vbCrLf,
                                                               String.Join(vbCrLf, unmatchedGridRows.ToArray)), False)
                    End If

                    ' If there are rows present that failed during the save process, set the error free button to be visible, otherwise hide the button.
                    If screenFields.PurchaseOrderCreditLineGrid.ErrorData.Rows.Count > unmatchedGridRows.Count Then
                        ' Same visibility and dirty rules as the other grids: button shown and
                        ' grid dirty only when some error row was placed on the grid.
                        Fields.PurchaseOrderCreditLineGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible
                    Else
                        Fields.PurchaseOrderCreditLineGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
                    End If

                    ' Set the grid to be Dirty.
                    screenFields.PurchaseOrderCreditLineGrid.IsDirty = screenFields.PurchaseOrderCreditLineGrid.ErrorData.Rows.Count > unmatchedGridRows.Count

                Else
                    ' If there are no error rows hide the error free button.
                    Fields.PurchaseOrderCreditLineGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden

                    ' Reset the Dirty flag to false to ensure that this grid isn't saved again.
                    screenFields.PurchaseOrderCreditLineGrid.IsDirty = False

                End If ' ErrorData IsNot Nothing.

                ' Clear Error Data.
                screenFields.PurchaseOrderCreditLineGrid.ErrorData = Nothing

                ' Bind the grid.
                screenFields.PurchaseOrderCreditLineGrid.RefreshGrid(workingDataTable, Nothing)

                ' Lock the grid from being refreshed again during runtime.
                screenFields.PurchaseOrderCreditLineGrid.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable

            End If

            'Set permissions for runtime data entry.
            screenFields.PurchaseOrderCreditLineGrid.ControlPermissions.ApplyPermissionType()

            screenFields = Nothing
        End Sub

#End Region

#Region " Tab Filters/Buttons "

        ''' <summary>
        ''' Populates the filter options for the StockAllocationTab tab.
        ''' </summary>
        Public Sub RefreshTabFilters_StockAllocationTab()
            ' Unlike the grid refreshes, this method handles its own errors: any exception becomes
            ' an abort-and-close request on the configuration, and the Finally reports a critical
            ' screen error whenever the abort flag is set, including when it was set before this
            ' call.
            Try
                Dim screenFields As Fields = _cfg.Fields

                ' Load Job_ByPurchaseOrder ID cache data for StockAllocation_JobIDFilterComboBox.
                TAB_STOCKALLOCATION_FILTER_DATA.JobID_CACHEITEM = RENNONOR.DataLayer.Job_ByPurchaseOrder.Get(screenFields.PurchaseOrderID)
                ' The job list is fetched by PurchaseOrderID, so it depends on the order loaded by
                ' RefreshControls; a failure is caught below.
                If Not TAB_STOCKALLOCATION_FILTER_DATA.JobID_CACHEITEM.Success Then Throw New ScreenDataException(TAB_STOCKALLOCATION_FILTER_DATA.JobID_CACHEITEM)

                ' Setting filter combobox options.
                WFSV.IsSuppressEvents = True
                ' WFSV.IsSuppressEvents is True only around each Initialize call. The value later
                ' selected in this box is what Refresh_StockAllocationGrid passes as its job
                ' filter.
                screenFields.StockAllocation_JobIDFilterComboBox.Initialize(TAB_STOCKALLOCATION_FILTER_DATA.JobID_CACHEITEM.Data, Silos.Job_ByPurchaseOrder.Fields.JOBID, Silos.Job_ByPurchaseOrder.Fields.JOBFULLNAME)
                WFSV.IsSuppressEvents = False

                ' Load Product_SimpleList ID cache data for StockAllocation_ProductIDFilterComboBox.
                TAB_STOCKALLOCATION_FILTER_DATA.ProductID_CACHEITEM = RENNONOR.DataLayer.Product_SimpleList.Get(False)
                ' The product list is not fetched by order, so it is the same whichever purchase
                ' order is open.
                If Not TAB_STOCKALLOCATION_FILTER_DATA.ProductID_CACHEITEM.Success Then Throw New ScreenDataException(TAB_STOCKALLOCATION_FILTER_DATA.ProductID_CACHEITEM)

                ' Setting filter combobox options.
                WFSV.IsSuppressEvents = True
                screenFields.StockAllocation_ProductIDFilterComboBox.Initialize(TAB_STOCKALLOCATION_FILTER_DATA.ProductID_CACHEITEM.Data, Silos.Product_SimpleList.Fields.PRODUCTID, Silos.Product_SimpleList.Fields.PRODUCTNAMEANDCODE)
                WFSV.IsSuppressEvents = False

                screenFields = Nothing

            Catch sdex As ScreenDataException
                ' Hands the exception's error type, message, parameter text and user message to
                ' the configuration.
                _cfg.SetAbortAndClose(sdex.ErrorType, sdex.Message, sdex.ParameterText, sdex.UserErrorMessage)
            Catch ex As Exception
                ' Any other exception is recorded as ScreenUnhandledError, with its stack trace
                ' passed where a ScreenDataException would pass parameter text.
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
        ''' <summary>
        ''' Populates the filter options for the PurchaseOrderLine_DeliveryTab tab.
        ''' </summary>
        Public Sub RefreshTabFilters_PurchaseOrderLine_DeliveryTab()
            ' Same structure as the stock allocation filter refresh, with a single delivery status
            ' list that is not tied to the order.
            Try
                Dim screenFields As Fields = _cfg.Fields

                ' Load DeliveryStatus ID cache data for PurchaseOrderLine_Delivery_DeliveryStatusIDFilterComboBox.
                TAB_PURCHASEORDERLINE_DELIVERY_FILTER_DATA.DeliveryStatusID_CACHEITEM = RENNONOR.DataLayer.DeliveryStatus.Get()
                If Not TAB_PURCHASEORDERLINE_DELIVERY_FILTER_DATA.DeliveryStatusID_CACHEITEM.Success Then Throw New ScreenDataException(TAB_PURCHASEORDERLINE_DELIVERY_FILTER_DATA.DeliveryStatusID_CACHEITEM)

                ' Setting filter combobox options.
                WFSV.IsSuppressEvents = True
                ' The value selected here is what Refresh_PurchaseOrderLine_DeliveryGrid passes as
                ' its status filter.
                screenFields.PurchaseOrderLine_Delivery_DeliveryStatusIDFilterComboBox.Initialize(TAB_PURCHASEORDERLINE_DELIVERY_FILTER_DATA.DeliveryStatusID_CACHEITEM.Data, Silos.DeliveryStatus.Fields.DELIVERYSTATUSID, Silos.DeliveryStatus.Fields.DELIVERYSTATUSNAME)
                WFSV.IsSuppressEvents = False

                screenFields = Nothing

            Catch sdex As ScreenDataException
                _cfg.SetAbortAndClose(sdex.ErrorType, sdex.Message, sdex.ParameterText, sdex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

#Region " Grid Filter Validation "

        ''' <summary>
        ''' Validating the StockAllocationTab filters.
        ''' </summary>
        Public Function StockAllocationTabFilters_IsValid() As Boolean
            ' Returns True for any filter selection; no combo box value is checked.
            Dim screenFields As Fields = _cfg.Fields
            Return True


        End Function

        ''' <summary>
        ''' Validating the PurchaseOrderLine_DeliveryTab filters.
        ''' </summary>
        Public Function PurchaseOrderLine_DeliveryTabFilters_IsValid() As Boolean
            ' Returns True for any delivery status selection.
            Dim screenFields As Fields = _cfg.Fields
            Return True


        End Function

#End Region

#End Region

#Region " Button Business Logic "

#End Region

#Region " Tab Reports "

        ''' <summary>
        ''' SubtitleText comes from the cached order row in RefreshControls, so it stays Nothing for
        ''' a new order.
        ''' </summary>
        Public Function GetScreenSubTitle() As String
            Return _cfg.Fields.SubtitleText
        End Function

#Region " Tab 'Report' "
        Public Sub ReportTab_BindReport()
            Dim screenFields As Fields
            screenFields = _cfg.Fields

            Try
                ' PurchaseOrderID.Value throws InvalidOperationException when the ID is empty, so
                ' this should run only for a saved order. Only CacheItemException is caught; in
                ' that case the report is cleared and its user message is shown.
                screenFields.Report_TabReport = New ZALRONOR.Common.Reports.PurchaseOrder.Custom.Report(screenFields.PurchaseOrderID.Value)
            Catch cex As CacheItemException

                screenFields.Report_TabReport = Nothing
                MessageBoxHelper.ShowOK(cex.UserErrorMessage, False)
            End Try

            screenFields = Nothing
        End Sub
#End Region
#End Region

#Region " Save / Delete Pattern "

        ''' <summary>
        ''' Controls that require validation should place their code here.
        ''' </summary>
        ''' <returns>True if there are no business validations failures. False otherwise.</returns>
        Public Function Main_PreSave() As Boolean
            Dim screenFields As Fields = _cfg.Fields
            ' Collects every failure rather than stopping at the first, so the user sees all
            ' problems at once.
            Dim errorList As List(Of String) = New List(Of String)

            ' The IsNot Nothing test comes first and AndAlso short-circuits, so an empty delivery
            ' amount passes. Example: with MinValue 0, a value of -5 adds "* Delivery is less than
            ' the minimum value (0)".
            If screenFields.DeliveryExcVATTextBox.Value IsNot Nothing AndAlso screenFields.DeliveryExcVATTextBox.Value < screenFields.DeliveryExcVATTextBox.MinValue Then
                errorList.Add(String.Format("* Delivery is less than the minimum value ({0})", screenFields.DeliveryExcVATTextBox.MinValue))
            End If
            If screenFields.DeliveryExcVATTextBox.Value IsNot Nothing AndAlso screenFields.DeliveryExcVATTextBox.Value > screenFields.DeliveryExcVATTextBox.MaxValue Then
                errorList.Add(String.Format("* Delivery is greater than the maximum value ({0})", screenFields.DeliveryExcVATTextBox.MaxValue))
            End If

            ' Date limits apply only to a date the user changed: a value equal to the InitialValue
            ' captured by SetControlInitialValues skips both checks, so an order whose stored date
            ' now lies outside the range can still be saved unchanged.
            If screenFields.ScheduledDeliveryDateTimeDateTimePicker.Value IsNot Nothing AndAlso Not screenFields.ScheduledDeliveryDateTimeDateTimePicker.Value.Equals(screenFields.ScheduledDeliveryDateTimeDateTimePicker.InitialValue) AndAlso screenFields.ScheduledDeliveryDateTimeDateTimePicker.Value < screenFields.ScheduledDeliveryDateTimeDateTimePicker.MinValue Then
                errorList.Add(String.Format("* Scheduled Delivery is before the minimum date ({0:dd/MM/yyyy})", screenFields.ScheduledDeliveryDateTimeDateTimePicker.MinValue))
            End If
            If screenFields.ScheduledDeliveryDateTimeDateTimePicker.Value IsNot Nothing AndAlso Not screenFields.ScheduledDeliveryDateTimeDateTimePicker.Value.Equals(screenFields.ScheduledDeliveryDateTimeDateTimePicker.InitialValue) AndAlso screenFields.ScheduledDeliveryDateTimeDateTimePicker.Value > screenFields.ScheduledDeliveryDateTimeDateTimePicker.MaxValue Then
                errorList.Add(String.Format("* Scheduled Delivery is after the maximum date ({0:dd/MM/yyyy})", screenFields.ScheduledDeliveryDateTimeDateTimePicker.MaxValue))
            End If


            ' All failures are shown together, one per line, and the function returns False when
            ' any were found.
            If errorList.Count > 0 Then
                MessageBoxHelper.ShowOK(String.Join(vbCrLf, errorList), False)
            End If

            Return (errorList.Count = 0)
        End Function

        ''' <summary>
        ''' Controls that have the Save options (insert or update T-SQL) should place their code here.
        ''' </summary>
        ''' <returns>True if the save was successful. False otherwise.</returns>
        Public Function Main_Save() As Boolean
            ' Sends the editable fields, the IDs loaded by RefreshControls and PurchaseOrderID to
            ' PurchaseOrder.Save; a new order goes with PurchaseOrderID Nothing.
            Dim screenFields As Fields = _cfg.Fields
            Dim sdResult As ProcResult

            ' IsAutoPopulate.Value needs a value; RefreshControls sets it to False on a screen
            ' that is not yet initialised, which covers a new order.
            sdResult = RENNONOR.DataLayer.PurchaseOrder.Save(screenFields.DeliveryExcVATTextBox.Value, screenFields.DeliveryLocationID, screenFields.IsAutoPopulate.Value, screenFields.PrivateNotesTextBox.Value, screenFields.PublicNotesTextBox.Value, screenFields.PurchaseByUID, screenFields.PurchaseOrderID, screenFields.ScheduledDeliveryDateTimeDateTimePicker.Value, screenFields.SupplierID)

            If sdResult.Success Then
                ' Storing ReturnValue as PurchaseOrderID gives a new order its ID, so a following
                ' RefreshControls or grid refresh loads it instead of treating the screen as new.
                screenFields.PurchaseOrderID = sdResult.ReturnValue

                ' Save was successful, reset the IsDirty value.
                Me.IsDirty = False
            Else
                ' Log the error when appropriate
                If sdResult.IsNotValidation Then MainForm.LogScreenProcResultError(sdResult)

                ' Show the error so the screen is not closed
                MessageBoxHelper.ShowOK(sdResult.UserErrorMessage, False)
            End If

            ' Set the flag that indicates if any validation failures are Row Version validations
            _cfg.HasRowVersionValidation = sdResult.HasRowVersionValidation

            ' By this point the configuration's HasRowVersionValidation has been overwritten from
            ' this result, whether the save succeeded or not.
            Return sdResult.Success
        End Function

        ''' <summary>
        ''' Saves any data in the PurchaseOrderLineGrid grid.
        ''' </summary>
        ''' <returns>True if the save was successful or if no save is required. False otherwise.</returns>
        Public Function PurchaseOrderLineGrid_Save() As Boolean
            ' Only deletions are sent from this grid: rows flagged in the IsDeleted working column
            ' are deleted one at a time by PurchaseOrderLineID. When the grid is not dirty no
            ' calls are made and the grid's IsSuccess is returned as it stands.
            Dim screenFields As Fields

            Try
                screenFields = _cfg.Fields

                ' Only call save if there are changes to save
                If screenFields.PurchaseOrderLineGrid.IsDirty Then
                    Dim sdResult As ProcResult

                    ' Reset success and error counts.
                    screenFields.PurchaseOrderLineGrid.ResetCounts()

                    ' GetValueOrDefault treats a null IsDeleted as False, so only rows explicitly
                    ' flagged are deleted. Each row is handled on its own, so one failed delete
                    ' does not stop the rest.
                    For Each deletedRow As DataRow In From row In screenFields.PurchaseOrderLineGrid.Data Where row.Field(Of Boolean?)(Fields.PurchaseOrderLineGrid_Columns.COLUMN_ISDELETED.ColumnName).GetValueOrDefault Select row

                        sdResult = RENNONOR.DataLayer.PurchaseOrderLine.Delete(deletedRow.Field(Of Integer?)(Silos.PurchaseOrderLine_GridList.Fields.PURCHASEORDERLINEID))

                        If Not sdResult.Success Then
                            ' Log the error when appropriate
                            If sdResult.IsNotValidation Then MainForm.LogScreenProcResultError(sdResult)

                            ' Set the grid column error message.
                            deletedRow.SetField(Fields.PurchaseOrderLineGrid_Columns.COLUMN_ERRORTEXT.ColumnName, sdResult.UserErrorMessage)
                            ' Error text and flag are written to the grid row before it is copied,
                            ' so the ErrorData copy carries them into the next
                            ' Refresh_PurchaseOrderLineGrid, which shows them on the grid.
                            deletedRow.SetField(Fields.PurchaseOrderLineGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)

                            ' Add row to grid error table.
                            If screenFields.PurchaseOrderLineGrid.ErrorData Is Nothing Then screenFields.PurchaseOrderLineGrid.ErrorData = screenFields.PurchaseOrderLineGrid.Data.Clone
                            ' ErrorData is created once with Data.Clone, which copies the grid
                            ' table's columns but no rows, giving ImportRow a matching layout.
                            ' Failed rows then collect across the loop, added to any rows
                            ' ErrorData already held.
                            screenFields.PurchaseOrderLineGrid.ErrorData.ImportRow(deletedRow)

                            ' Increment total error count for grid.
                            screenFields.PurchaseOrderLineGrid.ErrorCount += 1
                        Else
                            ' Increment total success count for grid.
                            screenFields.PurchaseOrderLineGrid.SuccessCount += 1

                        End If

                    Next

                End If

                ' IsSuccess is read after ResetCounts and the loop have set this save's
                ' SuccessCount and ErrorCount.
                Return screenFields.PurchaseOrderLineGrid.IsSuccess

            Finally
                screenFields = Nothing
            End Try
        End Function

#End Region

#End Region

    End Class
End Namespace
