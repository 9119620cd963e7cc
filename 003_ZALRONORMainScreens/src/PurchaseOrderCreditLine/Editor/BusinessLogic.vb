' Event handlers and rules for a dialog that edits one credit line against a purchase order. Every
' handler reads and writes the screen's controls through the shared configuration object, whose
' Fields, DataBinder and SpawnParameters hold the screen's state. Picking a purchase order fills
' in the supplier, order date and supplier name. Picking an order line fills in the product,
' prices, quantity, summary and product option. Value changes mark the binder dirty and re-run
' Main_RefreshControlPermissions, which decides which main buttons are shown. Handler failures go
' through SetAbortAndClose and then ScreenCriticalError, while saving and deleting finish by
' recalculating the order's totals.
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers
Imports ZALRONOR.Common.Helpers

Namespace PurchaseOrderCreditLine.Editor

  Partial Public Class BusinessLogic

    ''' <summary>
    ''' Shared screen configuration, set once in the constructor; every handler reaches fields,
    ''' binder, dialog form and custom methods only through it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Sub New(config As Configuration)
      _cfg = config
    End Sub

    ''' <summary>
    ''' Keyboard shortcuts for the dialog: F7 and F8 move focus from the active control and differ
    ''' only in the Boolean passed, F12 and F11 highlight Save and Cancel, and Alt+S or Alt+C run
    ''' those buttons directly. Comparison binds tighter than And, so each Alt test reads as e.Alt
    ''' And (KeyCode = key).
    ''' </summary>
    Public Sub [KeyDown](e As global.System.Windows.Forms.KeyEventArgs)

      With _cfg

        If e.KeyCode = global.System.Windows.Forms.Keys.F7 Then
          _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
        ElseIf (e.KeyCode = global.System.Windows.Forms.Keys.F8) Then
          _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
        ElseIf (e.KeyCode = global.System.Windows.Forms.Keys.F12) Then
          _cfg.Fields.MainSaveButton.Highlight()
        ElseIf (e.Alt And e.KeyCode = global.System.Windows.Forms.Keys.S) Then
          'http://support.microsoft.com/kb/320046
          If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = global.RalnoRo.WinForms.Security.PermissionType.Enabled Then
            ' Focus is moved onto the button before the click handler runs. Leaving the current
            ' editor this way lets its Validated handler, such as the CalcPrice hooks below,
            ' finish before saving.
            .Fields.MainSaveButton.Select()
            ' Nothing is passed for sender and e. MainSaveButton_Click rechecks the permission
            ' itself, so a direct call cannot save when the button is not enabled.
            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
          End If
        ElseIf (e.KeyCode = global.System.Windows.Forms.Keys.F11) Then
          _cfg.Fields.MainCancelButton.Highlight()
        ElseIf (e.Alt And e.KeyCode = global.System.Windows.Forms.Keys.C) Then
          'http://support.microsoft.com/kb/320046
          If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = global.RalnoRo.WinForms.Security.PermissionType.Enabled Then
            .Fields.MainCancelButton.Select()
            ' CancelButton_Click only sets the dialog result, so no save or validation happens on
            ' this path.
            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
          End If
        End If

      End With

    End Sub

    ''' <summary>
    ''' Opens the order-line selector limited to the current purchase order and supplier. It writes
    ''' the chosen line's ID and its display text back into the editor. A cancelled dialog leaves
    ''' the current selection untouched.
    ''' </summary>
    Public Sub PurchaseOrderLineIDSelectorButton_Click(sender As Object, e As EventArgs)

      With _cfg.Fields

        Dim selectorResult = MainForm.OpenDialog(GetType(Screens.PurchaseOrderLine.Selector.Configuration), _
                                                 New Screens.PurchaseOrderLine.Selector.SpawnParameters With {.Main_PurchaseOrderID = _cfg.Fields.PurchaseOrderID, _
                                                                                                        .Main_SupplierID = _cfg.Fields.SupplierID, _
                                                                                                        .PurchaseOrderLineID = Nothing})
        If selectorResult.Result = DialogResult.Cancel Then
          Exit Sub
        End If

        Dim oldValue = .PurchaseOrderLineID
        ' Events are suppressed while the ID and the visible text are written. The selector's own
        ' change handling therefore runs at most once, from the explicit call below, instead of
        ' firing mid-update.
        WFSV.IsSuppressEvents = True
        .PurchaseOrderLineID = DirectCast(selectorResult.Fields, Screens.PurchaseOrderLine.Selector.Fields).PurchaseOrderLineID
        .PurchaseOrderLineIDSelector.Value = DirectCast(selectorResult.Fields, Screens.PurchaseOrderLine.Selector.Fields).PurchaseOrderLineNoText
        WFSV.IsSuppressEvents = False
        ' With nullable values, a comparison involving Nothing yields Nothing, which If treats as
        ' False, so the second clause catches changes to or from empty. Example: old Nothing, new
        ' 5 gives Nothing OrElse (True <> False), which is True, so the handler fires. Old 5, new
        ' 5 gives False and nothing is reloaded.
        If (oldValue <> .PurchaseOrderLineID) OrElse ((oldValue Is Nothing) <> (.PurchaseOrderLineID Is Nothing)) Then
          _cfg.BusinessLogic.PurchaseOrderLineIDSelector_TextChanged(sender, e)
        End If

      End With

    End Sub

    ''' <summary>
    ''' Rebuilds the credit-type list for the current credit-line ID. The selection is cleared
    ''' first, so a stale value from the previous list is never kept.
    ''' </summary>
    Public Sub PurchaseOrderCreditLineID_TextChanged(sender As Object, e As EventArgs)
      Try

        With _cfg.Fields
          .CreditTypeIDComboBox.SelectedValue = Nothing
          .CreditTypeIDComboBox.ControlPermissions.DependencyPermissionType = global.RalnoRo.WinForms.Security.PermissionType.Enabled
          ' The fetched list is kept in the screen cache item; an unsuccessful result becomes a
          ' ScreenDataException, which the catch below turns into an abort of the screen.
          SCREENDATA.CreditTypeIDComboBox_CACHEITEM = global.ZALRONOR.Common.Helpers.RENNONOR.DataLayer.CreditType_ByPurchaseOrderCreditLine.Get(.PurchaseOrderCreditLineID)
          If Not SCREENDATA.CreditTypeIDComboBox_CACHEITEM.Success Then
            Throw New ZALRONOR.Common.Structures.ScreenDataException(SCREENDATA.CreditTypeIDComboBox_CACHEITEM, False)
          End If
          ' Suppression around Initialize stops the rebuild from triggering
          ' CreditTypeIDComboBox_SelectedValueChanged, which would clear the order line and mark
          ' the record dirty.
          WFSV.IsSuppressEvents = True
          .CreditTypeIDComboBox.Initialize(SCREENDATA.CreditTypeIDComboBox_CACHEITEM.Data, Common.DAL.Silos.CreditType_ByPurchaseOrderCreditLine.Fields.CREDITTYPEID, Common.DAL.Silos.CreditType_ByPurchaseOrderCreditLine.Fields.CREDITTYPENAME)
          WFSV.IsSuppressEvents = False
        End With
      Catch ex As Common.Structures.ScreenDataException
        ' Exit Sub inside Catch still runs the Finally block, so the critical-error handling below
        ' happens on every failure path.
        _cfg.SetAbortAndClose(CType(ex.ErrorType, Integer), ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Exit Sub
      Catch ex As Exception
        _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
        Exit Sub
      Finally
        ' The Finally block reacts to the abort flag rather than to the exception. A flag already
        ' set by an earlier call therefore also raises the critical error here.
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Reacts to a new purchase order by resetting the order line and setting the selector button's
    ''' availability. It then reloads supplier, order date and supplier name from the order record.
    ''' </summary>
    Public Sub PurchaseOrderID_TextChanged(sender As Object, e As EventArgs)
      Try

        With _cfg.Fields
          ' The line selection is only cleared once the screen is initialised. While a record is
          ' being loaded, which MainSaveButton_Click forces by resetting IsInitialised, the stored
          ' line survives.
          If _cfg.IsInitialised Then
            .PurchaseOrderLineID = Nothing
            .PurchaseOrderLineIDSelector.Value = Nothing
          End If
          ' This check still sees the previous supplier. SupplierID_TextChanged, called after the
          ' supplier is refreshed, repeats it with the new value, and that result is the one that
          ' stands.
          If (.PurchaseOrderID IsNot Nothing) And (.SupplierID IsNot Nothing) Then
            .PurchaseOrderLineIDSelector_Button.ControlPermissions.DependencyPermissionType = global.RalnoRo.WinForms.Security.PermissionType.Enabled
          Else
            .PurchaseOrderLineIDSelector_Button.ControlPermissions.DependencyPermissionType = global.RalnoRo.WinForms.Security.PermissionType.Disabled
          End If
          ' Each value below is read with its own PurchaseOrder.Get call. An empty order clears
          ' the dependent fields instead of querying.
          If .PurchaseOrderID.HasValue Then
            .SupplierID = _
              RENNONOR.DataLayer.PurchaseOrder.Get(.PurchaseOrderID).GetSingleValue(Of Integer?)(Common.DAL.Silos.PurchaseOrder.Fields.SUPPLIERID, True)

          Else
            .SupplierID = Nothing
          End If
          ' Called directly because the assignment above is not relied on to raise the supplier
          ' handler. This also repeats the line reset and the button check with the new supplier.
          SupplierID_TextChanged(sender, e)

          If .PurchaseOrderID IsNot Nothing Then
            .OrderDateTimeTextBox.Value = _
              RENNONOR.DataLayer.PurchaseOrder.Get(.PurchaseOrderID).GetSingleValue(Of DateTime?)(Common.DAL.Silos.PurchaseOrder.Fields.ORDERDATETIME, True)

          Else
            .OrderDateTimeTextBox.Value = Nothing
          End If
          If .PurchaseOrderID IsNot Nothing Then
            .SupplierNameTextBox.Value = _
              RENNONOR.DataLayer.PurchaseOrder.Get(.PurchaseOrderID).GetSingleValue(Of String)(Common.DAL.Silos.PurchaseOrder.Fields.SUPPLIERNAME, True)

          Else
            .SupplierNameTextBox.Value = Nothing
          End If
        End With
      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(CType(ex.ErrorType, Integer), ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Exit Sub
      Catch ex As Exception
        _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
        Exit Sub
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Any edit to the notes marks the record dirty and recalculates which main buttons are shown.
    ''' </summary>
    Public Sub NotesTextBox_TextChanged(sender As Object, e As EventArgs)
      Try

        With _cfg.Fields
          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(global.RalnoRo.WinForms.Constants.UserInteractionType.None)
        End With
      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(CType(ex.ErrorType, Integer), ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Exit Sub
      Catch ex As Exception
        _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
        Exit Sub
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Clears the chosen order line once the screen is initialised and enables the line selector
    ''' button only when both purchase order and supplier are set; And evaluates both sides, which
    ''' is harmless here.
    ''' </summary>
    Public Sub SupplierID_TextChanged(sender As Object, e As EventArgs)
      Try

        With _cfg.Fields
          If _cfg.IsInitialised Then
            .PurchaseOrderLineID = Nothing
            .PurchaseOrderLineIDSelector.Value = Nothing
          End If
          If (.PurchaseOrderID IsNot Nothing) And (.SupplierID IsNot Nothing) Then
            .PurchaseOrderLineIDSelector_Button.ControlPermissions.DependencyPermissionType = global.RalnoRo.WinForms.Security.PermissionType.Enabled
          Else
            .PurchaseOrderLineIDSelector_Button.ControlPermissions.DependencyPermissionType = global.RalnoRo.WinForms.Security.PermissionType.Disabled
          End If
        End With
      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(CType(ex.ErrorType, Integer), ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Exit Sub
      Catch ex As Exception
        _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
        Exit Sub
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Whatever the new credit type is, including empty, the order line ID is cleared and the
    ''' selector's display text refreshed. Because the paired conditions cover both cases, a
    ''' credit-type change always forces the user to pick the line again.
    ''' </summary>
    Public Sub CreditTypeIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
      Try

        With _cfg.Fields
          If .CreditTypeIDComboBox.SelectedValue Is Nothing Then
            .PurchaseOrderLineID = Nothing
          End If

          If .CreditTypeIDComboBox.SelectedValue Is Nothing Then
            _cfg.DataBinder.PurchaseOrderLineIDSelector_SetDisplayValue()
          End If
          If .CreditTypeIDComboBox.SelectedValue IsNot Nothing Then
            .PurchaseOrderLineID = Nothing
          End If
          If .CreditTypeIDComboBox.SelectedValue IsNot Nothing Then
            _cfg.DataBinder.PurchaseOrderLineIDSelector_SetDisplayValue()
          End If
          ' Marking dirty before Main_RefreshControlPermissions lets the Save button appear in the
          ' same pass. RefreshState then reapplies the state-based disabling from GetState after
          ' the new credit type.
          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(global.RalnoRo.WinForms.Constants.UserInteractionType.None)
          RefreshState()

          ' The custom hook runs last, after the field changes and permission updates, so it sees
          ' the new state. Its user error is only shown and does not undo the change.
          _cfg.CustomMethodResult = _cfg.CustomMethods.CreditTypeIDComboBox_SelectedValueChanged(sender, e)
          If _cfg.CustomMethodResult.HasUserErrorMessage Then
            MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserErrorMessage, False)
          End If

        End With
      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(CType(ex.ErrorType, Integer), ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Exit Sub
      Catch ex As Exception
        _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
        Exit Sub
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Copies the chosen order line's product, item price, quantity, line price, summary and
    ''' product option into this credit line, or clears them all when no line is chosen. Each value
    ''' comes from a separate PurchaseOrderLine.Get call.
    ''' </summary>
    Public Sub PurchaseOrderLineIDSelector_TextChanged(sender As Object, e As EventArgs)
      Try

        With _cfg.Fields
          If .PurchaseOrderLineID IsNot Nothing Then
            .ProductID = _
              RENNONOR.DataLayer.PurchaseOrderLine.Get(.PurchaseOrderLineID).GetSingleValue(Of Integer?)(Common.DAL.Silos.PurchaseOrderLine.Fields.PRODUCTID, True)

          Else
            .ProductID = Nothing
          End If
          ' ProductID_TextChanged clears the product option and rebuilds its list. That is why the
          ' product option is assigned last, after its list exists for the new product.
          ProductID_TextChanged(sender, e)
          If .PurchaseOrderLineID IsNot Nothing Then
            .CreditItemPriceTextBox.Value = _
              RENNONOR.DataLayer.PurchaseOrderLine.Get(.PurchaseOrderLineID).GetSingleValue(Of Decimal?)(Common.DAL.Silos.PurchaseOrderLine.Fields.ITEMPRICE, True)

          Else
            .CreditItemPriceTextBox.Value = Nothing
          End If
          ' Values are copied as stored on the order line; CalcPrice runs only from the Validated
          ' handlers, so nothing is recalculated here.
          CreditItemPriceTextBox_TextChanged(sender, e)
          If .PurchaseOrderLineID IsNot Nothing Then
            .CreditItemQtyTextBox.Value = _
              RENNONOR.DataLayer.PurchaseOrderLine.Get(.PurchaseOrderLineID).GetSingleValue(Of Decimal?)(Common.DAL.Silos.PurchaseOrderLine.Fields.ITEMQTY, True)

          Else
            .CreditItemQtyTextBox.Value = Nothing
          End If
          CreditItemQtyTextBox_TextChanged(sender, e)
          If .PurchaseOrderLineID IsNot Nothing Then
            .CreditLinePriceTextBox.Value = _
              RENNONOR.DataLayer.PurchaseOrderLine.Get(.PurchaseOrderLineID).GetSingleValue(Of Decimal?)(Common.DAL.Silos.PurchaseOrderLine.Fields.LINEPRICE, True)

          Else
            .CreditLinePriceTextBox.Value = Nothing
          End If
          CreditLinePriceTextBox_TextChanged(sender, e)
          If .PurchaseOrderLineID IsNot Nothing Then
            .OrderLineSummaryTextBox.Value = _
              RENNONOR.DataLayer.PurchaseOrderLine.Get(.PurchaseOrderLineID).GetSingleValue(Of String)(Common.DAL.Silos.PurchaseOrderLine.Fields.ORDERLINESUMMARY, True)

          Else
            .OrderLineSummaryTextBox.Value = Nothing
          End If
          If .PurchaseOrderLineID IsNot Nothing Then
            .ProductOptionIDComboBox.SelectedValue = _
              RENNONOR.DataLayer.PurchaseOrderLine.Get(.PurchaseOrderLineID).GetSingleValue(Of Integer?)(Common.DAL.Silos.PurchaseOrderLine.Fields.PRODUCTOPTIONID, True)

          Else
            .ProductOptionIDComboBox.SelectedValue = Nothing
          End If
          ' A changed line always makes the record dirty, even when every copied value is the same
          ' as before.
          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(global.RalnoRo.WinForms.Constants.UserInteractionType.None)
        End With
      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(CType(ex.ErrorType, Integer), ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Exit Sub
      Catch ex As Exception
        _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
        Exit Sub
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the product-option list for the current product and enables the combo. With no
    ''' product, the combo is disabled and left empty, because its selection was cleared first and
    ''' no list is loaded.
    ''' </summary>
    Public Sub ProductID_TextChanged(sender As Object, e As EventArgs)
      Try

        With _cfg.Fields
          .ProductOptionIDComboBox.SelectedValue = Nothing
          If .ProductID IsNot Nothing Then
            .ProductOptionIDComboBox.ControlPermissions.DependencyPermissionType = global.RalnoRo.WinForms.Security.PermissionType.Enabled
            ' The first argument is True only while the credit line has no ID yet, so the list
            ' query can differ between a new record and an existing one.
            SCREENDATA.ProductOptionIDComboBox_CACHEITEM = global.ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductOption.Get(.PurchaseOrderCreditLineID Is Nothing, .ProductID, Nothing, Nothing)
            If Not SCREENDATA.ProductOptionIDComboBox_CACHEITEM.Success Then
              Throw New ZALRONOR.Common.Structures.ScreenDataException(SCREENDATA.ProductOptionIDComboBox_CACHEITEM, False)
            End If
            ' Suppression keeps the rebuild from running
            ' ProductOptionIDComboBox_SelectedValueChanged, which would mark the record dirty.
            WFSV.IsSuppressEvents = True
            .ProductOptionIDComboBox.Initialize(SCREENDATA.ProductOptionIDComboBox_CACHEITEM.Data, Common.DAL.Silos.ProductOption.Fields.PRODUCTOPTIONID, Common.DAL.Silos.ProductOption.Fields.PRODUCTOPTIONNAME)
            WFSV.IsSuppressEvents = False
          Else
            .ProductOptionIDComboBox.ControlPermissions.DependencyPermissionType = global.RalnoRo.WinForms.Security.PermissionType.Disabled
          End If
        End With
      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(CType(ex.ErrorType, Integer), ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Exit Sub
      Catch ex As Exception
        _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
        Exit Sub
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Price, quantity and line-price edits only mark the record dirty and refresh the buttons;
    ''' recalculation waits for the Validated handlers when the user leaves the field.
    ''' </summary>
    Public Sub CreditItemPriceTextBox_TextChanged(sender As Object, e As EventArgs)
      Try

        With _cfg.Fields
          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(global.RalnoRo.WinForms.Constants.UserInteractionType.None)
        End With
      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(CType(ex.ErrorType, Integer), ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Exit Sub
      Catch ex As Exception
        _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
        Exit Sub
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try
    End Sub

    Public Sub CreditItemQtyTextBox_TextChanged(sender As Object, e As EventArgs)
      Try

        With _cfg.Fields
          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(global.RalnoRo.WinForms.Constants.UserInteractionType.None)
        End With
      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(CType(ex.ErrorType, Integer), ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Exit Sub
      Catch ex As Exception
        _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
        Exit Sub
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try
    End Sub

    Public Sub CreditLinePriceTextBox_TextChanged(sender As Object, e As EventArgs)
      Try

        With _cfg.Fields
          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(global.RalnoRo.WinForms.Constants.UserInteractionType.None)
        End With
      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(CType(ex.ErrorType, Integer), ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Exit Sub
      Catch ex As Exception
        _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
        Exit Sub
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try
    End Sub

    ''' <summary>
    ''' A product-option change only marks the record dirty and refreshes the main buttons.
    ''' </summary>
    Public Sub ProductOptionIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
      Try

        With _cfg.Fields
          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(global.RalnoRo.WinForms.Constants.UserInteractionType.None)

        End With
      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(CType(ex.ErrorType, Integer), ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Exit Sub
      Catch ex As Exception
        _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
        Exit Sub
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Runs CalcPrice only if the text differs from the remembered previous text. ResetPrevText
    ''' then records the current text, so leaving the field again without an edit does not
    ''' recalculate. The reset happens even when an error message was shown.
    ''' </summary>
    Public Sub CreditItemPriceTextBox_Validated(sender As Object, e As EventArgs)
      Try

        With _cfg.Fields
          If .CreditItemPriceTextBox.HasTextChanged Then
            _cfg.CustomMethodResult = _cfg.CustomMethods.CalcPrice(sender, e)
            If _cfg.CustomMethodResult.HasUserErrorMessage Then
              MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserErrorMessage, False)
            End If
            .CreditItemPriceTextBox.ResetPrevText()
          End If
        End With
      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(CType(ex.ErrorType, Integer), ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Exit Sub
      Catch ex As Exception
        _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
        Exit Sub
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Same pattern as the item price: CalcPrice on a real change, then the previous-text snapshot
    ''' is reset.
    ''' </summary>
    Public Sub CreditItemQtyTextBox_Validated(sender As Object, e As EventArgs)
      Try

        With _cfg.Fields
          If .CreditItemQtyTextBox.HasTextChanged Then
            _cfg.CustomMethodResult = _cfg.CustomMethods.CalcPrice(sender, e)
            If _cfg.CustomMethodResult.HasUserErrorMessage Then
              MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserErrorMessage, False)
            End If
            .CreditItemQtyTextBox.ResetPrevText()
          End If
        End With
      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(CType(ex.ErrorType, Integer), ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Exit Sub
      Catch ex As Exception
        _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
        Exit Sub
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Same pattern for the line price, so any of the three amounts can drive CalcPrice.
    ''' </summary>
    Public Sub CreditLinePriceTextBox_Validated(sender As Object, e As EventArgs)
      Try

        With _cfg.Fields
          If .CreditLinePriceTextBox.HasTextChanged Then
            _cfg.CustomMethodResult = _cfg.CustomMethods.CalcPrice(sender, e)
            If _cfg.CustomMethodResult.HasUserErrorMessage Then
              MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserErrorMessage, False)
            End If
            .CreditLinePriceTextBox.ResetPrevText()
          End If
        End With
      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(CType(ex.ErrorType, Integer), ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Exit Sub
      Catch ex As Exception
        _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
        Exit Sub
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Sets the modal permission layer of the main buttons from the dirty flag, Main_IsValid and
    ''' whether the record exists. RefreshState sets the separate state layer on its own.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(userInteractionType As global.RalnoRo.WinForms.Constants.UserInteractionType, Optional gridName As String = Nothing)
      Dim newIsValid As Boolean = True
      Dim pstDirty As global.RalnoRo.WinForms.Security.PermissionType
      Dim pstNotDirty As global.RalnoRo.WinForms.Security.PermissionType

      With _cfg.Fields

        Dim newIsDirty = _cfg.DataBinder.IsDirty

        Static stbIsDirty As Boolean

        Dim isValid = newIsValid And Main_IsValid()

        If newIsDirty <> stbIsDirty Then
          stbIsDirty = newIsDirty
          If newIsDirty Then
            pstDirty = global.RalnoRo.WinForms.Security.PermissionType.Disabled
            pstNotDirty = global.RalnoRo.WinForms.Security.PermissionType.Hidden
          Else
            pstDirty = global.RalnoRo.WinForms.Security.PermissionType.Enabled
            pstNotDirty = global.RalnoRo.WinForms.Security.PermissionType.Enabled
          End If
        End If

        ' Save is shown only when there is something to save and all required fields are filled.
        ' Example: a clean record, or a dirty one with no quantity, hides Save.
        If newIsDirty AndAlso isValid Then
          .MainSaveButton.ControlPermissions.ModalPermissionType = global.RalnoRo.WinForms.Security.PermissionType.Enabled
        Else
          .MainSaveButton.ControlPermissions.ModalPermissionType = global.RalnoRo.WinForms.Security.PermissionType.Hidden
        End If

        If newIsDirty Then
          ' The ampersand makes Alt+C the mnemonic, matching the Alt+C shortcut in KeyDown; when
          ' clean, the button goes back to its default caption.
          .MainCancelButton.Caption = "&Cancel"
        Else
          .MainCancelButton.ResetCaption()
        End If
        .MainCancelButton.ControlPermissions.ModalPermissionType = global.RalnoRo.WinForms.Security.PermissionType.Enabled

        ' Delete is offered only for a record that already has a credit-line ID; a new, unsaved
        ' line hides it.
        If .PurchaseOrderCreditLineID IsNot Nothing Then
          .MainDeleteButton.ControlPermissions.ModalPermissionType = global.RalnoRo.WinForms.Security.PermissionType.Enabled
        Else
          .MainDeleteButton.ControlPermissions.ModalPermissionType = global.RalnoRo.WinForms.Security.PermissionType.Hidden
        End If


      End With
    End Sub

    ''' <summary>
    ''' Required fields for saving: purchase order, credit type, item price, quantity and line
    ''' price. Notes, order line and product option may stay empty. The first missing field returns
    ''' False.
    ''' </summary>
    Public Function Main_IsValid() As Boolean
      With _cfg.Fields
        If .PurchaseOrderID Is Nothing Then
          Return False
        ElseIf .CreditTypeIDComboBox.SelectedValue Is Nothing Then
          Return False
        ElseIf .CreditItemPriceTextBox.Value Is Nothing Then
          Return False
        ElseIf .CreditItemQtyTextBox.Value Is Nothing Then
          Return False
        ElseIf .CreditLinePriceTextBox.Value Is Nothing Then
          Return False
        End If
        Return True
      End With
    End Function

    ''' <summary>
    ''' Recomputes the state permission layer. It resets every affected control, then disables
    ''' controls according to the flags from GetState, and then applies the combined permissions.
    ''' </summary>
    Public Sub RefreshState()
      Try

        With _cfg.Fields
          Dim state = GetState()

          ' The reset comes first so a control disabled by an earlier state is enabled again when
          ' its flag is no longer set.
          .MainSaveButton.ControlPermissions.ResetState()
          .MainDeleteButton.ControlPermissions.ResetState()
          .NotesTextBox.ControlPermissions.ResetState()
          .CreditTypeIDComboBox.ControlPermissions.ResetState()
          .PurchaseOrderLineIDSelector.ControlPermissions.ResetState()
          .PurchaseOrderLineIDSelector_Button.ControlPermissions.ResetState()
          .CreditItemPriceTextBox.ControlPermissions.ResetState()
          .CreditItemQtyTextBox.ControlPermissions.ResetState()
          .CreditLinePriceTextBox.ControlPermissions.ResetState()
          .ProductOptionIDComboBox.ControlPermissions.ResetState()

          ' Conditions only ever set Disabled, so their order does not matter and any single true
          ' flag is enough. Example: IsStockRelated alone disables quantity and the line selector
          ' with its button, but leaves both prices editable.
          If state.IsCancelled Then
            .CreditItemPriceTextBox.ControlPermissions.StatePermissionType = global.RalnoRo.WinForms.Security.PermissionType.Disabled
          End If
          If state.IsCancelled Then
            .CreditItemQtyTextBox.ControlPermissions.StatePermissionType = global.RalnoRo.WinForms.Security.PermissionType.Disabled
          End If

          If state.IsStockRelated Then
            .CreditItemQtyTextBox.ControlPermissions.StatePermissionType = global.RalnoRo.WinForms.Security.PermissionType.Disabled
          End If
          If state.IsCancelled Then
            .CreditLinePriceTextBox.ControlPermissions.StatePermissionType = global.RalnoRo.WinForms.Security.PermissionType.Disabled
          End If

          If state.Edit Then
            .CreditTypeIDComboBox.ControlPermissions.StatePermissionType = global.RalnoRo.WinForms.Security.PermissionType.Disabled
          End If

          If state.IsCancelled Then
            .CreditTypeIDComboBox.ControlPermissions.StatePermissionType = global.RalnoRo.WinForms.Security.PermissionType.Disabled
          End If

          If state.IsPending Then
            .CreditTypeIDComboBox.ControlPermissions.StatePermissionType = global.RalnoRo.WinForms.Security.PermissionType.Disabled
          End If

          If state.IsCancelled Then
            .NotesTextBox.ControlPermissions.StatePermissionType = global.RalnoRo.WinForms.Security.PermissionType.Disabled
          End If

          If state.IsCancelled Then
            .ProductOptionIDComboBox.ControlPermissions.StatePermissionType = global.RalnoRo.WinForms.Security.PermissionType.Disabled
          End If

          If state.IsPending Then
            .ProductOptionIDComboBox.ControlPermissions.StatePermissionType = global.RalnoRo.WinForms.Security.PermissionType.Disabled
          End If

          If state.CreditTypeID_NotStockRelated Then
            .PurchaseOrderLineIDSelector.ControlPermissions.StatePermissionType = global.RalnoRo.WinForms.Security.PermissionType.Disabled
          End If
          If state.CreditTypeID_NotStockRelated Then
            .PurchaseOrderLineIDSelector_Button.ControlPermissions.StatePermissionType = global.RalnoRo.WinForms.Security.PermissionType.Disabled
          End If
          If state.IsCancelled Then
            .PurchaseOrderLineIDSelector.ControlPermissions.StatePermissionType = global.RalnoRo.WinForms.Security.PermissionType.Disabled
          End If
          If state.IsCancelled Then
            .PurchaseOrderLineIDSelector_Button.ControlPermissions.StatePermissionType = global.RalnoRo.WinForms.Security.PermissionType.Disabled
          End If

          If state.IsPending Then
            .PurchaseOrderLineIDSelector.ControlPermissions.StatePermissionType = global.RalnoRo.WinForms.Security.PermissionType.Disabled
          End If
          If state.IsPending Then
            .PurchaseOrderLineIDSelector_Button.ControlPermissions.StatePermissionType = global.RalnoRo.WinForms.Security.PermissionType.Disabled
          End If

          If state.IsStockRelated Then
            .PurchaseOrderLineIDSelector.ControlPermissions.StatePermissionType = global.RalnoRo.WinForms.Security.PermissionType.Disabled
          End If
          If state.IsStockRelated Then
            .PurchaseOrderLineIDSelector_Button.ControlPermissions.StatePermissionType = global.RalnoRo.WinForms.Security.PermissionType.Disabled
          End If

          ' A cancelled record blocks Save and Delete too. Cancel is not in this list, so closing
          ' the dialog stays possible in every state.
          If state.IsCancelled Then
            .MainSaveButton.ControlPermissions.StatePermissionType = global.RalnoRo.WinForms.Security.PermissionType.Disabled
            .MainDeleteButton.ControlPermissions.StatePermissionType = global.RalnoRo.WinForms.Security.PermissionType.Disabled
          End If

          ' New state values take effect only when applied, so this must follow all assignments
          ' above.
          .NotesTextBox.ControlPermissions.ApplyPermissionType()
          .CreditTypeIDComboBox.ControlPermissions.ApplyPermissionType()
          .PurchaseOrderLineIDSelector.ControlPermissions.ApplyPermissionType()
          .PurchaseOrderLineIDSelector_Button.ControlPermissions.ApplyPermissionType()
          .CreditItemPriceTextBox.ControlPermissions.ApplyPermissionType()
          .CreditItemQtyTextBox.ControlPermissions.ApplyPermissionType()
          .CreditLinePriceTextBox.ControlPermissions.ApplyPermissionType()
          .ProductOptionIDComboBox.ControlPermissions.ApplyPermissionType()
          .MainSaveButton.ControlPermissions.ApplyPermissionType()
          .MainDeleteButton.ControlPermissions.ApplyPermissionType()
        End With
      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(CType(ex.ErrorType, Integer), ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Exit Sub
      Catch ex As Exception
        _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
        Exit Sub
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Saves the record and then either closes, reloads the same record, or resets the screen,
    ''' depending on the configuration. Close-on-save takes precedence over reset-on-save.
    ''' </summary>
    Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
      Dim mainSaved As Boolean = True
      Dim isValidated As Boolean = True
      Dim hasBeenSaved As Boolean = False
      With _cfg.Fields
        ' The permission is rechecked because this handler is also called from the Alt+S shortcut,
        ' not only from a visible, enabled button.
        If .MainSaveButton.ControlPermissions.CurrentPermissionType <> global.RalnoRo.WinForms.Security.PermissionType.Enabled Then
          Exit Sub
        End If
        ' Main_PreSave can veto the save; nothing is written and the screen stays as it is.
        If Not _cfg.DataBinder.Main_PreSave() Then
          Exit Sub
        End If
        mainSaved = _cfg.DataBinder.Main_Save()
        If mainSaved Then
          hasBeenSaved = True
        End If
        If mainSaved And isValidated Then
          If _cfg.IsCloseOnSave Then
            _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.OK
          ElseIf Not _cfg.IsResetOnSave Then
            'Not Close and Not Reset = Keep On Save.
            _cfg.IsInitialised = False
            ' The saved credit-line ID is written into the spawn parameters before Refresh, so a
            ' newly inserted line is reloaded as the existing record. Clearing IsInitialised keeps
            ' the change handlers from wiping the order line during that reload.
            _cfg.SpawnParameters.PurchaseOrderCreditLineID = .PurchaseOrderCreditLineID
            _cfg.Refresh()
          End If
        End If
        If hasBeenSaved Then
          ' Totals are recalculated after any successful save. With keep-on-save this happens
          ' after the reload, and with reset-on-save before the reset. The Boolean result is not
          ' used.
          _cfg.BusinessLogic.Main_PostSave()
        End If
        If mainSaved And isValidated AndAlso Not _cfg.IsCloseOnSave AndAlso _cfg.IsResetOnSave Then
          'Close on save wins over reset on Save
          'Not Close and Not Reset = Keep On Save
          _cfg.IsInitialised = False
          _cfg.Refresh()
        End If
      End With
    End Sub

    ''' <summary>
    ''' Closes the dialog with Cancel without checking for unsaved changes; the dirty state only
    ''' affects the button caption.
    ''' </summary>
    Public Sub CancelButton_Click(sender As Object, e As EventArgs)
      With _cfg.Fields
        _cfg.DialogForm.DialogResult = global.System.Windows.Forms.DialogResult.Cancel
      End With
    End Sub

    ''' <summary>
    ''' Deletes after a Yes/No confirmation. On success the dialog result is set to OK and the order
    ''' totals are recalculated; a refused confirmation or a failed delete leaves the dialog open.
    ''' </summary>
    Public Sub DeleteButton_Click(sender As Object, e As EventArgs)
      With _cfg.Fields
        If global.RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?", False) = global.System.Windows.Forms.DialogResult.Yes Then
          Dim isDeleted As Boolean = False
          isDeleted = _cfg.DataBinder.Delete()
          If isDeleted Then
            _cfg.DialogForm.DialogResult = global.System.Windows.Forms.DialogResult.OK
          End If
          If isDeleted Then
            ' PostDelete still reads PurchaseOrderID from the fields, which keep their values
            ' after the delete.
            _cfg.BusinessLogic.PostDelete()
          End If
        End If
      End With
    End Sub

    ''' <summary>
    ''' Recalculates the totals of the purchase order this line belongs to. A missing order ID only
    ''' shows a message and returns False.
    ''' </summary>
    Friend Function Main_PostSave() As Boolean
      With _cfg.Fields
        If .PurchaseOrderID Is Nothing Then
          global.RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK("Post Save Field PurchaseOrderID is NULL", False)
          Return False
        End If
        Dim isPostSaveSuccessful = True
        Dim postSaveError As ZALRONOR.Common.DAL.Framework.ProcResult
        postSaveError = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_CalcTotals.Execute(.PurchaseOrderID)
        If postSaveError.Success = False Then
          isPostSaveSuccessful = False
          ' Every failure shows its user message, but only non-validation failures are also logged
          ' as screen errors.
          If postSaveError.IsNotValidation Then
            MainForm.LogScreenProcResultError(postSaveError)
          End If
          RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(postSaveError.UserErrorMessage, False)
        End If
        Return isPostSaveSuccessful
      End With
    End Function

    ''' <summary>
    ''' Mirrors Main_PostSave after a delete: recalculates the order totals, logs non-validation
    ''' failures and reports the outcome to the user and the caller.
    ''' </summary>
    Friend Function PostDelete() As Boolean
      With _cfg.Fields
        If .PurchaseOrderID Is Nothing Then
          global.RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK("Post Delete Field PurchaseOrderID is NULL", False)
          Return False
        End If
        Dim isPostSaveSuccessful = True
        Dim postSaveError As ZALRONOR.Common.DAL.Framework.ProcResult
        postSaveError = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_CalcTotals.Execute(.PurchaseOrderID)
        If postSaveError.Success = False Then
          isPostSaveSuccessful = False
          If postSaveError.IsNotValidation Then
            MainForm.LogScreenProcResultError(postSaveError)
          End If
          RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(postSaveError.UserErrorMessage, False)
        End If
        Return isPostSaveSuccessful
      End With
    End Function

  End Class

End Namespace
