' Handles the events of a purchase-order delivery list screen: keyboard shortcuts, filter panel
' buttons, filter field changes and edit actions on parent and child grid rows. Every handler
' works through the shared Configuration held in _cfg, reaching controls via its Fields, reloading
' data via its DataBinder or Refresh, and tracking state in IsInitialised and
' IsFilterButtonClicked. Filter edits clear the Grid_DATA cache item and hide the content panel,
' and only the Filter button (or Alt+F) sets IsFilterButtonClicked and refreshes. Opening an
' editor from a grid row refreshes the list afterwards unless the dialog was cancelled with no
' row-version conflict.
Imports ZALRONOR.Common.Structures
Imports ZALRONOR.Common.Constants
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Base

Namespace PurchaseOrder_Delivery.List
    Public Class BusinessLogic
        ''' <summary>
        ''' Screen configuration shared by every handler here; it is set once in the constructor and
        ''' never replaced.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Sub New(config As Configuration)
            _cfg = config
        End Sub

        Friend Sub TabChanged(sender As Object, e As EventArgs)
            ' Any tab change reloads the whole screen through the configuration, not just the
            ' newly shown tab.
            _cfg.Refresh()
        End Sub

#Region " Key Down "

        Sub KeyDown(e As KeyEventArgs)
            ' Shortcuts are checked in order and each matched shortcut exits at once, so a key
            ' press triggers at most one action.
            With _cfg
                ' allow Activity Log to be triggered
                If e.KeyCode = Keys.F11 Then
                    ' F11 returns before any other check, so nothing below acts on it.
                    Exit Sub
                End If

                ' shortcut for closing the screen
                If e.Alt And e.KeyCode = Keys.C Then
                    ' Alt+C also returns untouched, so it cannot fall through to the Alt shortcuts
                    ' further down.
                    Exit Sub
                End If

                'Shortcuts for opening and closing filters
                If e.KeyCode = Keys.F4 Then
                    ' A width of zero on the expanded filter column means the panel is collapsed,
                    ' so F4 highlights whichever button would toggle the current state.
                    If App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                        .Fields.FilterPanelExpandButton.Highlight()
                    Else
                        .Fields.FilterPanelCollapseButton.Highlight()
                    End If
                    Exit Sub
                End If

                'Shortcut for Filter button clicked
                If e.Alt And e.KeyCode = Keys.F Then
                    ' Alt+F does nothing unless the Filter button is currently enabled, which the
                    ' filter change handlers below turn off while the filters are invalid.
                    If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                        .Fields.FilterPanelFilterButton.Select()
                        ' The handler ignores sender and e, so passing Nothing for both is enough
                        ' to reproduce a real click.
                        .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                    End If

                    Exit Sub
                End If

                'Shortcut for Clear Filter button clicked
                If e.Alt And e.KeyCode = Keys.L Then
                    ' Unlike Alt+F, this shortcut checks no permission before clearing the
                    ' filters.
                    .Fields.FilterPanelClearButton.Select()
                    .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                    Exit Sub
                End If
            End With
        End Sub

#End Region

        Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)
            ' The grid is initialised lazily on first display, before its IsDirty flag is read.
            If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()
            ' Data is reloaded only when the screen has not finished initialising, the grid is
            ' dirty or the cached grid data is no longer valid; otherwise the existing rows are
            ' kept.
            If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid() Then
                _cfg.DataBinder.Refresh_Grid()
            End If
        End Sub

        Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As RalnoRo.WinForms.Controls.Grids.GridRow)
            With _cfg.Fields
                ' Button names not listed here fall through and do nothing.
                Select Case buttonName
                    Case "GRID_EDITPURCHASEORDER_DELIVERYBUTTON"
                        ' A row with no purchase order ID cannot be edited, so the click is
                        ' ignored instead of letting CInt fail on Nothing.
                        If row.Value(Fields.Grid_Columns.PurchaseOrderID) Is Nothing Then Exit Sub

                        Dim result = App.MainForm.OpenDialog(GetType(Editor.Configuration),
                                                                      New Editor.SpawnParameters With
                                                                    {.PurchaseOrderID = CInt(row.Value(Fields.Grid_Columns.PurchaseOrderID))
                                                                    })

                        ' if there was a row version validation error, the user changed or deleted the record.
                        ' we need to refresh the XXX data.
                        If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
                            ' For example, if the user cancels but the record was changed
                            ' elsewhere, HasRowVersionValidation is true and the list still
                            ' refreshes; a cancel with no conflict leaves the list as it was.
                            _cfg.Refresh()
                        End If

                    Case "GRID_EDITPURCHASEORDERLINE_DELIVERYBUTTON"
                        ' Same guard as the parent button, but it reads the child line ID column.
                        If row.Value(Fields.Grid_Columns.Child.PurchaseOrderLineID) Is Nothing Then Exit Sub

                        Dim result = App.MainForm.OpenDialog(GetType(PurchaseOrderLine_Delivery.Editor.Configuration),
                                                                      New PurchaseOrderLine_Delivery.Editor.SpawnParameters With
                                                                    {.PurchaseOrderLineID = CInt(row.Value(Fields.Grid_Columns.Child.PurchaseOrderLineID))
                                                                    })

                        ' if there was a row version validation error, the user changed or deleted the record.
                        ' we need to refresh the XXX data.
                        If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
                            ' Same refresh rule as the parent editor: refresh unless the dialog
                            ' was cancelled with no row-version conflict.
                            _cfg.Refresh()
                        End If

                End Select
            End With
        End Sub
        Friend Sub Grid_RowDoubleClick(sender As Object, row As RalnoRo.WinForms.Controls.Grids.GridRow)
            With _cfg.Fields
                ' A double-click opens the editor if the edit button is enabled, or if it is only
                ' visible but is neither a data action nor modal-controlled; in any other
                ' permission state the double-click is ignored.
                If Fields.Grid_Columns.EditPurchaseOrder_DeliveryButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled OrElse
                                    ((Fields.Grid_Columns.EditPurchaseOrder_DeliveryButton.ControlPermissions.CurrentPermissionType = PermissionType.Visible) AndAlso
                                    (Not Fields.Grid_Columns.EditPurchaseOrder_DeliveryButton.IsDataAction) AndAlso
                                    (Not Fields.Grid_Columns.EditPurchaseOrder_DeliveryButton.ControlPermissions.IsModal)) Then
                    ' Going through Grid_ButtonClick reuses its missing-ID guard and its
                    ' refresh-after-dialog rule.
                    Grid_ButtonClick(sender, "GRID_EDITPURCHASEORDER_DELIVERYBUTTON", row)
                End If
            End With
        End Sub
        Friend Sub Grid_ChildRowDoubleClick(sender As Object, row As RalnoRo.WinForms.Controls.Grids.GridRow)
            With _cfg.Fields

                ' Same permission test as the parent row, applied to the child line edit button.
                If Fields.Grid_Columns.Child.EditPurchaseOrderLine_DeliveryButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled OrElse
                    ((Fields.Grid_Columns.Child.EditPurchaseOrderLine_DeliveryButton.ControlPermissions.CurrentPermissionType = PermissionType.Visible) AndAlso
                    (Not Fields.Grid_Columns.Child.EditPurchaseOrderLine_DeliveryButton.IsDataAction) AndAlso
                    (Not Fields.Grid_Columns.Child.EditPurchaseOrderLine_DeliveryButton.ControlPermissions.IsModal)) Then
                    Grid_ButtonClick(sender, "GRID_EDITPURCHASEORDERLINE_DELIVERYBUTTON", row)
                End If
            End With
        End Sub

        Public Sub FilterButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                ' Clearing the cache item before the refresh keeps a previously selected row from
                ' being restored against the new filter results.
                Grid_DATA.CacheItem = Nothing
                ' The flag is set before Refresh so that the refresh sees the filter as applied.
                _cfg.IsFilterButtonClicked = True

                _cfg.Refresh()
            End With
        End Sub
        Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                ' The cached selection is cleared first, as in FilterButton_Click, so the reset
                ' list does not reselect an old row.
                Grid_DATA.CacheItem = Nothing

                'Reset Spawn Parameters
                _cfg.SpawnParameters = New SpawnParameters

                'Reset Filter Values
                .SupplierIDFilterComboBox.SelectedValue = Nothing
                .PurchaseOrderNoFilterTextBox.Value = Nothing
                .DeliveryFromDateFilterDatePicker.Value = Nothing
                .DeliveryToDateFilterDatePicker.Value = Nothing
                ' The delivery check-in flag is reset to True, not cleared, so a cleared filter
                ' still applies it.
                .IsDeliveryCheckinFilter = True


                ' Unlike the Filter button, clearing leaves the flag False, so the refresh runs
                ' with the filter marked as not applied.
                _cfg.IsFilterButtonClicked = False

                _cfg.Refresh()
            End With
        End Sub


        Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)
            ' The panel is collapsed first so that the content controls are in place before focus
            ' moves.
            App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)

            ' Focus moves forward from the first control in the content panel, so the user lands
            ' inside the results after the filters are hidden.
            _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing), TableLayoutPanel).Controls(0), True)
        End Sub

        Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)
            App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)

            ' After expanding, focus goes straight to the first filter so typing can start at
            ' once.
            _cfg.SelectFirstFilter()
        End Sub


        Public Sub SupplierIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            ' The four filter change handlers below share one pattern: revalidate the filters,
            ' drop the cached selection, and hide the old results until Filter is clicked again.
            Try
                With _cfg.Fields
                    'If requested filters become valid, re-enable the filter button
                    If _cfg.DataBinder.Filters_IsValid Then
                        ' ModalPermissionType switches between Enabled and ReadOnly, so invalid
                        ' filters leave the Filter button visible but unusable, which also blocks
                        ' Alt+F.
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
                    End If

                    'Clear the selected row cache item
                    Grid_DATA.CacheItem = Nothing

                    ' Before initialisation completes, changes only update the button and cache,
                    ' so filling the filters during setup does not hide the content panel.
                    If _cfg.IsInitialised Then
                        'The filter button has not been clicked
                        _cfg.IsFilterButtonClicked = False

                        'Collapse the content panel
                        _cfg.SetContentPanelVisibility(False)
                    End If

                End With
            Catch ex As ScreenDataException
                ' A ScreenDataException supplies its own error type and messages for the abort.
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception
                ' Any other exception is recorded as an unhandled screen error, with its stack
                ' trace as the detail text.
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)

            Finally
                ' The abort flag is checked whether or not this call caught anything, so an abort
                ' set elsewhere is also reported here.
                If _cfg.IsAbortAndClose Then
                    ' The handler name is passed so that the critical error report names the event
                    ' that failed.
                    My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\PurchaseOrder_Delivery\PurchaseOrder_Delivery.List\BusinessLogic.vb", "SupplierIDFilterComboBox_SelectedValueChanged")
                End If

            End Try

        End Sub


        Public Sub PurchaseOrderNoFilterTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    'If requested filters become valid, re-enable the filter button
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
                    End If

                    'Clear the selected row cache item
                    Grid_DATA.CacheItem = Nothing

                    ' Skipped before initialisation, as in the supplier handler.
                    If _cfg.IsInitialised Then
                        'The filter button has not been clicked
                        _cfg.IsFilterButtonClicked = False

                        'Collapse the content panel
                        _cfg.SetContentPanelVisibility(False)
                    End If

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)

            Finally
                If _cfg.IsAbortAndClose Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\PurchaseOrder_Delivery\PurchaseOrder_Delivery.List\BusinessLogic.vb", "PurchaseOrderNoFilterTextBox_TextChanged")
                End If

            End Try

        End Sub

        Public Sub DeliveryFromDateFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    'If requested filters become valid, re-enable the filter button
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
                    End If

                    'Clear the selected row cache item
                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        'The filter button has not been clicked
                        _cfg.IsFilterButtonClicked = False

                        'Collapse the content panel
                        _cfg.SetContentPanelVisibility(False)
                    End If

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)

            Finally
                If _cfg.IsAbortAndClose Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\PurchaseOrder_Delivery\PurchaseOrder_Delivery.List\BusinessLogic.vb", "DeliveryFromDateFilterDatePicker_ValueChanged")
                End If

            End Try

        End Sub

        Public Sub DeliveryToDateFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    'If requested filters become valid, re-enable the filter button
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
                    End If

                    'Clear the selected row cache item
                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        'The filter button has not been clicked
                        _cfg.IsFilterButtonClicked = False

                        'Collapse the content panel
                        _cfg.SetContentPanelVisibility(False)
                    End If

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)

            Finally
                If _cfg.IsAbortAndClose Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\PurchaseOrder_Delivery\PurchaseOrder_Delivery.List\BusinessLogic.vb", "DeliveryToDateFilterDatePicker_ValueChanged")
                End If

            End Try

        End Sub

        Public Sub PurchaseOrderNoFilterTextBox_Leave(sender As Object, e As EventArgs)
            With _cfg.Fields
                ' Range checks run when focus leaves the box, not while typing; an empty value is
                ' allowed and skips both checks.
                If .PurchaseOrderNoFilterTextBox.Value IsNot Nothing AndAlso .PurchaseOrderNoFilterTextBox.Value < .PurchaseOrderNoFilterTextBox.MinValue Then
                    ' For example, with MinValue 1 and an entry of 0, the user sees the minimum in
                    ' the message and the box is cleared.
                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK($"* PO No is less than the minimum value ({ .PurchaseOrderNoFilterTextBox.MinValue})", False)
                    .PurchaseOrderNoFilterTextBox.Value = Nothing
                End If
                ' If the first check cleared the value, it is now Nothing and this check is
                ' skipped, so at most one message is shown.
                If .PurchaseOrderNoFilterTextBox.Value IsNot Nothing AndAlso .PurchaseOrderNoFilterTextBox.Value > .PurchaseOrderNoFilterTextBox.MaxValue Then
                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK($"* PO No is greater than the maximum value ({ .PurchaseOrderNoFilterTextBox.MaxValue})", False)
                    .PurchaseOrderNoFilterTextBox.Value = Nothing
                End If
            End With
        End Sub
        Public Sub DeliveryFromDateFilterDatePicker_Leave(sender As Object, e As EventArgs)
            With _cfg.Fields
                ' HasValue is checked first, so an empty date is accepted and never compared with
                ' the limits.
                If .DeliveryFromDateFilterDatePicker.Value.HasValue AndAlso .DeliveryFromDateFilterDatePicker.Value < .DeliveryFromDateFilterDatePicker.MinValue Then
                    ' The limit is shown in day/month/year form in the message.
                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK($"* Delivery Date From is before the minimum date ({ .DeliveryFromDateFilterDatePicker.MinValue:dd/MM/yyyy})", False)
                    .DeliveryFromDateFilterDatePicker.Value = Nothing
                End If
                ' A date cleared by the minimum check no longer has a value, so the maximum
                ' message cannot follow it.
                If .DeliveryFromDateFilterDatePicker.Value.HasValue AndAlso .DeliveryFromDateFilterDatePicker.Value > .DeliveryFromDateFilterDatePicker.MaxValue Then
                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK($"* Delivery Date From is after the maximum date ({ .DeliveryFromDateFilterDatePicker.MaxValue:dd/MM/yyyy})", False)
                    .DeliveryFromDateFilterDatePicker.Value = Nothing
                End If
            End With
        End Sub
        Public Sub DeliveryToDateFilterDatePicker_Leave(sender As Object, e As EventArgs)
            With _cfg.Fields
                ' Same range rule as the from-date, applied to the to-date picker; clearing a
                ' value here goes through the picker's change handler like any other edit.
                If .DeliveryToDateFilterDatePicker.Value.HasValue AndAlso .DeliveryToDateFilterDatePicker.Value < .DeliveryToDateFilterDatePicker.MinValue Then
                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK($"* Delivery Date To is before the minimum date ({ .DeliveryToDateFilterDatePicker.MinValue:dd/MM/yyyy})", False)
                    .DeliveryToDateFilterDatePicker.Value = Nothing
                End If
                If .DeliveryToDateFilterDatePicker.Value.HasValue AndAlso .DeliveryToDateFilterDatePicker.Value > .DeliveryToDateFilterDatePicker.MaxValue Then
                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK($"* Delivery Date To is after the maximum date ({ .DeliveryToDateFilterDatePicker.MaxValue:dd/MM/yyyy})", False)
                    .DeliveryToDateFilterDatePicker.Value = Nothing
                End If
            End With
        End Sub



    End Class
End Namespace
