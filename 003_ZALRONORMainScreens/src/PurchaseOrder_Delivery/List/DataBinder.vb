' Loads and binds the data for a purchase-order delivery list screen. The filter controls on the
' shared configuration's Fields drive two queries, one for parent purchase orders and one for
' their lines, stored in Grid_DATA. Pending error rows held by the grid are merged into the parent
' table before both tables go to the grid. RefreshMainFilters resets the filters on first load,
' fills the supplier combo and uses Filters_IsValid to show or hide the filter button.
' CheckInSheetTab_BindReport builds a report from the same filter values.
Imports ZALRONOR.Common
Imports ZALRONOR.Common.Helpers
Imports RalnoRo.WinForms


Namespace PurchaseOrder_Delivery.List
Public Class DataBinder
    ''' <summary>
    ''' Screen configuration whose Fields, IsInitialised, SpawnParameters and DataBinder the methods
    ''' below read.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    Public Property IsDirty As Boolean
    Public Sub New(configuration As Configuration)
        Me.IsDirty = False
        Me._cfg = configuration
    End Sub

    Public Sub Refresh_Grid()
        With _cfg.Fields
            ' The parent query takes the date range, check-in flag, purchase order number and
            ' supplier, and passes Nothing for its other arguments.
            Grid_DATA.CacheItem = RENNONOR.DataLayer.PurchaseOrder_List.Get(.DeliveryFromDateFilterDatePicker.Value, .DeliveryToDateFilterDatePicker.Value, Nothing, Nothing, .IsDeliveryCheckinFilter, Nothing, Nothing, .PurchaseOrderNoFilterTextBox.Value, .SupplierIDFilterComboBox.SelectedValue)
            ' A failed fetch throws before the grid is touched, so the grid keeps whatever it
            ' showed before.
            If Not Grid_DATA.CacheItem.Success Then Throw New Structures.ScreenDataException(Grid_DATA.CacheItem, False)
            .Grid.ControlPermissions.RuntimePermissionType = Security.PermissionType.Edit
            Dim parentData As DataTable = Grid_DATA.CacheItem.Data

            ' The line query uses the same filter values as the parent query, so its rows belong
            ' to the fetched orders.
            Grid_DATA.ChildCacheItem = RENNONOR.DataLayer.PurchaseOrderLine_List.Get(.DeliveryFromDateFilterDatePicker.Value, .DeliveryToDateFilterDatePicker.Value, .IsDeliveryCheckinFilter, Nothing, .PurchaseOrderNoFilterTextBox.Value, .SupplierIDFilterComboBox.SelectedValue)
            If Not Grid_DATA.ChildCacheItem.Success Then Throw New Structures.ScreenDataException(Grid_DATA.ChildCacheItem, False)
            Dim childdata As DataTable = Grid_DATA.ChildCacheItem.Data


#Region "Design Controls On Binding"

            'Add additional columns to the grid
            parentData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
            parentData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            parentData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            parentData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            parentData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

            ' Rows in ErrorData carry edited values plus error text. A row with a PurchaseOrderID
            ' overwrites the freshly fetched row with that ID, and a row without one is added as
            ' new.
            If .Grid.ErrorData IsNot Nothing Then
                'Add in all the error rows at the top of the grid
                Dim rowErrorList As New Generic.List(Of String)
                For Each row As DataRow In .Grid.ErrorData.Rows
                    ' The ID is read as Integer? so that inserted rows with a null ID fall to the
                    ' Else branch.
                    Dim currentID As Integer? = row.Field(Of Integer?)(Fields.Grid_Columns.PurchaseOrderID.ColumnName)
                    If currentID IsNot Nothing Then
                        'this is an update row (not an insert row)

                        Dim predicate_SameRowID = Function(dr As DataRow) dr.Field(Of Integer?)(Fields.Grid_Columns.PurchaseOrderID.ColumnName) = currentID

                        'find the matching parent row id
                        Dim parentRow = From rowref In parentData.Rows.Cast(Of Object)()
                                        Let drr As DataRow = CType(rowref, DataRow)
                                        Where predicate_SameRowID(drr)
                                        Select drr

                        ' An order missing from the fresh results cannot show its error on the
                        ' grid. Its ID and error text are collected for the message, e.g.
                        ' "PurchaseOrderID: 42" followed by the error text on the next line.
                        If parentRow.Any = False Then
                            rowErrorList.Add(String.Format("{0}: {1}{2}", Fields.Grid_Columns.PurchaseOrderID.ColumnName, currentID, vbNewLine & row.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)))
                            Continue For
                        End If

                        'replace the parent grid row data with the updated row data
                        parentData.Rows(parentData.Rows.IndexOf(parentRow(0))).ItemArray = row.ItemArray
                    Else
                        'new row
                        Dim dr As DataRow = parentData.NewRow
                        ' Copying ItemArray requires ErrorData to have the same columns in the
                        ' same order as parentData, including the five columns added above.
                        dr.ItemArray = row.ItemArray
                        ' Each new row is inserted at index 0, so the last new error row processed
                        ' ends up as the grid's first row.
                        parentData.Rows.InsertAt(dr, 0)
                    End If
                Next
                If rowErrorList.Count > 0 Then
                    Helpers.MessageBoxHelper.ShowOK(
                        String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbNewLine & vbNewLine, vbNewLine & vbNewLine, String.Join(vbNewLine, rowErrorList.ToArray())), False)
                End If
                ' The error button is visible only if at least one error row was placed on the
                ' grid. For example, 3 error rows with 3 unmatched IDs gives 3 > 3, which is
                ' false, so the button is hidden.
                If .Grid.ErrorData.Rows.Count > rowErrorList.Count Then
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.EnabledVisible
                Else
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
                End If
                ' The grid is marked dirty because the merged rows differ from the fetched data.
                .Grid.IsDirty = True
            Else
                Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
                .Grid.IsDirty = False
            End If

            ' Clearing ErrorData stops a later refresh from merging the same error rows again.
            .Grid.ErrorData = Nothing

            .Grid.RefreshGrid(parentData, childdata)

            .Grid.ControlPermissions.ApplyPermissionType()


#End Region

        End With
    End Sub

    Public Sub RefreshMainFilters()
        With _cfg.Fields
            ' Events are suppressed while the filters are set from code. The Finally block turns
            ' them back on even if the supplier fetch throws.
            Settings.WFSV.IsSuppressEvents = True
            Try
            ' Defaults are reset only before the screen is initialised, so later refreshes keep
            ' the user's filter choices.
            If Not _cfg.IsInitialised Then

                .SupplierIDFilterComboBox.SelectedValue = Nothing

                .PurchaseOrderNoFilterTextBox.Value = Nothing

                .DeliveryFromDateFilterDatePicker.Value = Nothing
                .DeliveryToDateFilterDatePicker.Value = Nothing

                .IsDeliveryCheckinFilter = False
            End If

            ' The supplier list is fetched again on every call, and the combo is rebound with the
            ' supplier ID as value and the supplier name as text.
            FILTER_PANEL_DATA.SupplierID_CACHEITEM = RENNONOR.DataLayer.Supplier_SimpleList.Get(True)
            If Not FILTER_PANEL_DATA.SupplierID_CACHEITEM.Success Then Throw New Structures.ScreenDataException(FILTER_PANEL_DATA.SupplierID_CACHEITEM, False)
            .SupplierIDFilterComboBox.Initialize(FILTER_PANEL_DATA.SupplierID_CACHEITEM.Data, DAL.Silos.Supplier_SimpleList.Fields.SUPPLIERID, DAL.Silos.Supplier_SimpleList.Fields.SUPPLIERNAME)

            If Not _cfg.IsInitialised Then
                ' Without a spawn call value, the check-in filter defaults to True on first load,
                ' overriding the False set above.
                If Not _cfg.SpawnParameters.HasSpawnCallValue Then
                    .IsDeliveryCheckinFilter = True
                End If
            End If

            Finally
            Settings.WFSV.IsSuppressEvents = False
            End Try
            ' The validity check runs after suppression is lifted. The filter button is hidden
            ' while any filter is out of range.
            If _cfg.DataBinder.Filters_IsValid() Then
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Edit
            Else
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Hidden
            End If
        End With
    End Sub

    ''' <summary>
    ''' Returns False at the first filter value outside its control's MinValue to MaxValue range. A
    ''' value of Nothing counts as valid, so empty filters pass.
    ''' </summary>
    Public Function Filters_IsValid() As Boolean
        With _cfg.Fields
            If .PurchaseOrderNoFilterTextBox.Value IsNot Nothing AndAlso .PurchaseOrderNoFilterTextBox.Value < .PurchaseOrderNoFilterTextBox.MinValue Then
                Return False
            End If
            If .PurchaseOrderNoFilterTextBox.Value IsNot Nothing AndAlso .PurchaseOrderNoFilterTextBox.Value > .PurchaseOrderNoFilterTextBox.MaxValue Then
                Return False
            End If
            If .DeliveryFromDateFilterDatePicker.Value.HasValue AndAlso .DeliveryFromDateFilterDatePicker.Value < .DeliveryFromDateFilterDatePicker.MinValue Then
                Return False
            End If
            If .DeliveryFromDateFilterDatePicker.Value.HasValue AndAlso .DeliveryFromDateFilterDatePicker.Value > .DeliveryFromDateFilterDatePicker.MaxValue Then
                Return False
            End If
            If .DeliveryToDateFilterDatePicker.Value.HasValue AndAlso .DeliveryToDateFilterDatePicker.Value < .DeliveryToDateFilterDatePicker.MinValue Then
                Return False
            End If
            If .DeliveryToDateFilterDatePicker.Value.HasValue AndAlso .DeliveryToDateFilterDatePicker.Value > .DeliveryToDateFilterDatePicker.MaxValue Then
                Return False
            End If
        End With
        Return True
    End Function
    Public Sub CheckInSheetTab_BindReport()
        With _cfg.Fields
            Try
                ' The report receives the supplier, order number and date range but not the
                ' check-in flag.
                .CheckInSheet_TabReport = New Reports.DeliveryCheckInSheet.Custom.Report(.SupplierIDFilterComboBox.SelectedValue, .PurchaseOrderNoFilterTextBox.Value, .DeliveryFromDateFilterDatePicker.Value, .DeliveryToDateFilterDatePicker.Value)

            Catch ex As Structures.CacheItemException
                ' On a cache failure the report is cleared and the user sees the message. Any
                ' other exception propagates to the caller.
                .CheckInSheet_TabReport = Nothing
                Helpers.MessageBoxHelper.ShowOK(ex.UserErrorMessage, False)
            End Try
        End With
    End Sub
End Class
End Namespace
