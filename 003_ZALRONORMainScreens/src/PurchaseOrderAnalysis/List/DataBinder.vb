' Drives the purchase order analysis list screen: it loads the filter lookups, checks the filter
' entries, queries grid rows with those filters and builds the Excel report from the same values.
' Every method reads and writes controls through the Configuration given to the constructor, so
' that object is the state they share. RefreshMainFilters fills the combos and then enables or
' hides the filter button through Filters_IsValid, which ends by calling Filters_IsSelected.
' Refresh_Grid fetches rows, merges back any error rows the grid kept from an earlier save, and
' rebinds. Lookup and grid fetch failures throw ScreenDataException, while a report failure only
' shows a message.
Imports ZALRONOR.Common
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Structures
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers

Namespace PurchaseOrderAnalysis.List
    Public Class DataBinder

#Region "Data Members"

        ''' <summary>
        ''' The screen's configuration; every method dereferences it, so a Nothing configuration
        ''' fails on the first call.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#End Region

#Region "Properties"

        Public Property IsDirty As Boolean = False

#End Region

#Region "Methods"

#Region "Constructor"

        Public Sub New(configuration As Configuration)
            _cfg = configuration
        End Sub

#End Region


        Public Sub Refresh_Grid()
            With _cfg.Fields
                ' Arguments go in the order the data layer's Get expects: delivery dates, order
                ' dates, status, product, product type, order number, supplier. The result is kept
                ' in the shared Grid_DATA cache item.
                Grid_DATA.CacheItem = RENNONOR.DataLayer.PurchaseOrderLine_Analysis.Get(.DeliveryFromDateFilterDatePicker.Value,.DeliveryToDateFilterDatePicker.Value,.OrderFromDateFilterDatePicker.Value,.OrderToDateFilterDatePicker.Value,.OrderStatusIDFilterComboBox.SelectedValue,.ProductIDFilterComboBox.SelectedValue,.ProductTypeIDFilterComboBox.SelectedValue,.PurchaseOrderNoFilterTextBox.Value,.SupplierIDFilterComboBox.SelectedValue)
                ' A failed fetch throws here, before the grid is touched, so the grid keeps its
                ' previous rows.
                If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem, False)
                ' The permission type is only set here and takes effect when ApplyPermissionType
                ' runs after the rebind.
                .Grid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Modal

                Dim _tableStructure As DataTable = Grid_DATA.CacheItem.Data
                With _tableStructure.Columns
                    ' The five housekeeping columns go onto the fetched table. Through their
                    ' DefaultValue settings each fetched row starts valid, not deleted, unchanged,
                    ' with no error flag and empty error text.
                    .Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {
                        .DefaultValue = True
                    })
                    .Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {
                        .DefaultValue = False
                    })
                    .Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {
                        .DefaultValue = False
                    })
                    .Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {
                        .DefaultValue = False
                    })
                    .Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {
                        .DefaultValue = ""
                    })
                End With

                '-- Insert/overwrite affected saved rows
                If Not (.Grid.ErrorData Is Nothing) Then
                    ' Collects error rows whose purchase order line no longer appears in the fresh
                    ' data, so they can be reported instead of shown.
                    Dim _failureList As New List(Of String)
                    For Each ErrorRow As DataRow In .Grid.ErrorData.Rows
                        ' An error row with a line ID stands for an already saved line, and one
                        ' without an ID stands for a new, unsaved line.
                        Dim _purchaseOrderLineID As Integer? = ErrorRow.Field(Of Integer?)(Fields.Grid_Columns.PurchaseOrderLineID.ColumnName)
                        If _purchaseOrderLineID IsNot Nothing Then
                            ' This query is lazy, so Any and ElementAt each run it again over the
                            ' fetched rows.
                            Dim _overwriteRows = From row As DataRow In _tableStructure.Rows
                                Where ( _
                                    (row.Field(Of Integer?)(Fields.Grid_Columns.PurchaseOrderLineID.ColumnName) IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.Grid_Columns.PurchaseOrderLineID.ColumnName) = _purchaseOrderLineID))
                            If _overwriteRows.Any () Then
                                _tableStructure.Rows (_tableStructure.Rows.IndexOf(_overwriteRows.ElementAt(0))).ItemArray = ErrorRow.ItemArray
                            Else
                                ' Produces an entry such as the column name, ": 42", a newline and
                                ' then that row's error text.
                                _failureList.Add(String.Format("{0}: {1}{2}", Fields.Grid_Columns.PurchaseOrderLineID.ColumnName, _purchaseOrderLineID, ControlChars.NewLine & ErrorRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)))
                            End If
                        Else
                            Dim _appendRow As DataRow = _tableStructure.NewRow
                            _appendRow.ItemArray = ErrorRow.ItemArray
                            ' Unsaved rows go in at position 0. Several new rows therefore end up
                            ' above the fetched rows, in reverse of their order in ErrorData.
                            _tableStructure.Rows.InsertAt(_appendRow, 0)
                        End If

                    Next

                    '-- Some include BOs may have been deleted, we must inform the user whose rows They belong to still exist
                    If _failureList.Count > 0 Then
                        ' One message lists every error row that could not be placed, each
                        ' separated by a newline.
                        MessageBoxHelper.ShowOK(String.Format ("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}{0}Rows affected:{0}{0}{1}", ControlChars.NewLine, String.Join(ControlChars.NewLine, _failureList.ToArray())), False)
                    End If

                    '-- If any rows now have errors, show the column and mark the grid as dirty
                    If .Grid.ErrorData.Rows.Count > _failureList.Count Then
                        ' The error column shows when at least one error row was placed. For
                        ' example, 3 error rows with 1 failure gives 3 > 1 and shows it, while 3
                        ' failures out of 3 hides it.
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Unchangeable
                    Else
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
                    End If

                    ' The grid is marked dirty whenever error data existed, even if none of it
                    ' could be placed.
                    .Grid.IsDirty = True

                Else
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
                    .Grid.IsDirty = False
                End If

                ' Cleared after the merge so the next refresh does not apply the same errors
                ' again.
                .Grid.ErrorData = Nothing
                .Grid.RefreshGrid(_tableStructure, Nothing)


                .Grid.ControlPermissions.ApplyPermissionType()

            End With
        End Sub

        Public Sub RefreshMainFilters()
            With _cfg.Fields

                ' Events stay suppressed while filters are reset and reloaded, so change handlers
                ' don't react to these programmatic changes. The Finally block turns them back on
                ' even when a lookup fetch throws.
                WFSV.IsSuppressEvents = True
                Try

                '-- Reset all filter fields
                If Not _cfg.IsInitialised Then
                    ' The filters are only cleared before the configuration is initialised, so
                    ' later refreshes keep the user's selections.
                    .PurchaseOrderNoFilterTextBox.Value = Nothing
                    .SupplierIDFilterComboBox.SelectedValue = Nothing
                    .ProductTypeIDFilterComboBox.SelectedValue = Nothing
                    .ProductIDFilterComboBox.SelectedValue = Nothing
                    .OrderFromDateFilterDatePicker.Value = Nothing
                    .OrderToDateFilterDatePicker.Value = Nothing
                    .DeliveryFromDateFilterDatePicker.Value = Nothing
                    .DeliveryToDateFilterDatePicker.Value = Nothing
                    .OrderStatusIDFilterComboBox.SelectedValue = Nothing
                End If

                '-- Get and bind data
                FILTER_PANEL_DATA.SupplierID_CACHEITEM = RENNONOR.DataLayer.Supplier_SimpleList.Get(True)
                If Not FILTER_PANEL_DATA.SupplierID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.SupplierID_CACHEITEM, False)
                ' Each combo receives its lookup table plus the value column and the display
                ' column.
                .SupplierIDFilterComboBox.Initialize(FILTER_PANEL_DATA.SupplierID_CACHEITEM.Data, DAL.Silos.Supplier_SimpleList.Fields.SUPPLIERID, DAL.Silos.Supplier_SimpleList.Fields.SUPPLIERNAME)

                FILTER_PANEL_DATA.ProductTypeID_CACHEITEM = RENNONOR.DataLayer.ProductType.Get(False, True)
                If Not FILTER_PANEL_DATA.ProductTypeID_CACHEITEM.Success Then Throw New ScreenDataException (FILTER_PANEL_DATA.ProductTypeID_CACHEITEM, False)
                .ProductTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductTypeID_CACHEITEM.Data, DAL.Silos.ProductType.Fields.PRODUCTTYPEID, DAL.Silos.ProductType.Fields.PRODUCTTYPENAME)

                FILTER_PANEL_DATA.OrderStatusID_CACHEITEM = RENNONOR.DataLayer.OrderStatus.Get()
                If Not FILTER_PANEL_DATA.OrderStatusID_CACHEITEM.Success Then Throw New ScreenDataException (FILTER_PANEL_DATA.OrderStatusID_CACHEITEM, False)
                .OrderStatusIDFilterComboBox.Initialize(FILTER_PANEL_DATA.OrderStatusID_CACHEITEM.Data, DAL.Silos.OrderStatus.Fields.ORDERSTATUSID, DAL.Silos.OrderStatus.Fields.ORDERSTATUSNAME)

                ' The product list depends on the selected product type. With no type selected,
                ' the product list is not loaded here and the product combo is made unchangeable.
                If .ProductTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
                    FILTER_PANEL_DATA.ProductID_CACHEITEM = RENNONOR.DataLayer.Product_SimpleList.Get(True, .ProductTypeIDFilterComboBox.SelectedValue)
                    If Not FILTER_PANEL_DATA.ProductID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ProductID_CACHEITEM, False)
                    .ProductIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductID_CACHEITEM.Data, DAL.Silos.Product_SimpleList.Fields.PRODUCTID, DAL.Silos.Product_SimpleList.Fields.PRODUCTNAME)
                    .ProductIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Modal
                Else
                    .ProductIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Unchangeable
                End If

                Finally
                WFSV.IsSuppressEvents = False
                End Try

                ' Runs after events are back on. The check goes through _cfg.DataBinder, and when
                ' every range check passes it also updates the validation label.
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Modal
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
                End If

            End With
        End Sub


        ''' <summary>
        ''' Entries left as Nothing skip their range checks. A set value outside its control's
        ''' MinValue/MaxValue returns False at once without touching the validation label. Only when
        ''' every range passes does the result depend on at least one filter being selected.
        ''' </summary>
        Public Function Filters_IsValid() As Boolean
            With _cfg.Fields
                If Not .PurchaseOrderNoFilterTextBox.Value Is Nothing AndAlso .PurchaseOrderNoFilterTextBox.Value < .PurchaseOrderNoFilterTextBox.MinValue Then Return False
                If Not .PurchaseOrderNoFilterTextBox.Value Is Nothing AndAlso .PurchaseOrderNoFilterTextBox.Value > .PurchaseOrderNoFilterTextBox.MaxValue Then Return False
                If .OrderFromDateFilterDatePicker.Value IsNot Nothing AndAlso .OrderFromDateFilterDatePicker.Value < .OrderFromDateFilterDatePicker.MinValue Then Return False
                If .OrderFromDateFilterDatePicker.Value IsNot Nothing AndAlso .OrderFromDateFilterDatePicker.Value > .OrderFromDateFilterDatePicker.MaxValue Then Return False
                If .OrderToDateFilterDatePicker.Value IsNot Nothing AndAlso .OrderToDateFilterDatePicker.Value < .OrderToDateFilterDatePicker.MinValue Then Return False
                If .OrderToDateFilterDatePicker.Value IsNot Nothing AndAlso .OrderToDateFilterDatePicker.Value > .OrderToDateFilterDatePicker.MaxValue Then Return False
                If .DeliveryFromDateFilterDatePicker.Value IsNot Nothing AndAlso .DeliveryFromDateFilterDatePicker.Value < .DeliveryFromDateFilterDatePicker.MinValue Then Return False
                If .DeliveryFromDateFilterDatePicker.Value IsNot Nothing AndAlso .DeliveryFromDateFilterDatePicker.Value > .DeliveryFromDateFilterDatePicker.MaxValue Then Return False
                If .DeliveryToDateFilterDatePicker.Value IsNot Nothing AndAlso .DeliveryToDateFilterDatePicker.Value < .DeliveryToDateFilterDatePicker.MinValue Then Return False
                If .DeliveryToDateFilterDatePicker.Value IsNot Nothing AndAlso .DeliveryToDateFilterDatePicker.Value > .DeliveryToDateFilterDatePicker.MaxValue Then Return False

                If Not Filters_IsSelected() Then Return False
            End With

            Return True
        End Function

        ''' <summary>
        ''' The label is cleared first so a stale message disappears as soon as any of the nine
        ''' filters holds a value. The message is written only when all of them are empty.
        ''' </summary>
        Public Function Filters_IsSelected() As Boolean
            With _cfg.Fields

                .Filter_ValidationLabel.Caption = ""
                If .PurchaseOrderNoFilterTextBox.Value IsNot Nothing Then Return True
                If .SupplierIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
                If .ProductTypeIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
                If .ProductIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
                If .OrderFromDateFilterDatePicker.Value IsNot Nothing Then Return True
                If .OrderToDateFilterDatePicker.Value IsNot Nothing Then Return True
                If .DeliveryFromDateFilterDatePicker.Value IsNot Nothing Then Return True
                If .DeliveryToDateFilterDatePicker.Value IsNot Nothing Then Return True
                If .OrderStatusIDFilterComboBox.SelectedValue IsNot Nothing Then Return True

                .Filter_ValidationLabel.Caption = "Please select at least one filter"
                Return False

            End With
        End Function

#Region "Tab Report"

        Public Sub ReportTab_BindReport()
            With _cfg.Fields
                Try
                    ' The report takes the filters in its own order, starting with the order
                    ' number, which differs from the order the grid query uses.
                    .Report_TabReport = New Common.Reports.PurchaseOrderAnalysis.Excel.Report(.PurchaseOrderNoFilterTextBox.Value,.SupplierIDFilterComboBox.SelectedValue,.ProductTypeIDFilterComboBox.SelectedValue,.ProductIDFilterComboBox.SelectedValue,.OrderFromDateFilterDatePicker.Value,.OrderToDateFilterDatePicker.Value,.DeliveryFromDateFilterDatePicker.Value,.DeliveryToDateFilterDatePicker.Value,.OrderStatusIDFilterComboBox.SelectedValue)
                Catch ex As CacheItemException
                    ' Only a CacheItemException is handled here: the report is cleared and the
                    ' user sees its message. Any other exception propagates to the caller.
                    .Report_TabReport = Nothing
                    MessageBoxHelper.ShowOK(ex.UserErrorMessage, False)
                End Try
            End With
        End Sub

#End Region

#End Region

    End Class
End Namespace
