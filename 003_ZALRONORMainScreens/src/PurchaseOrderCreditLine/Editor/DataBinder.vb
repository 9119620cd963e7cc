' Loads one purchase order credit line into the editor's controls, checks its numeric fields
' against their ranges, and saves or deletes it through the RENNONOR data layer. RefreshControls
' drives loading. On first use it clears the fields and takes the credit line ID from the spawn
' parameters. LoadScreenData then puts the matching row into SCREENDATA.CacheItem, and each
' control is filled from that row or, for a new line, from the parent purchase order and purchase
' order line. The configuration passed to the constructor holds the fields, spawn parameters,
' custom methods and flags that every method here reads or writes. Main_PreSave returns False when
' a range check fails, and Main_Save writes the returned ID back so the next refresh reads the
' saved row.
Imports Security = RalnoRo.WinForms.Security
Imports ZALRONOR.Common
Imports ZALRONOR.Common.Structures
Imports ZALRONOR.Common.DAL
Imports ZALRONOR.Common.Helpers
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Controls.Lookup

Namespace PurchaseOrderCreditLine.Editor
    Public Class DataBinder


        ''' <summary>
        ''' Shared editor state: Fields holds the controls and key values, and the configuration
        ''' also carries SpawnParameters, CustomMethods, CustomMethodResult and the IsInitialised,
        ''' IsAbortAndClose and HasRowVersionValidation flags.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Cleared after a full refresh and after a successful save; Delete and an aborted refresh
        ''' leave it unchanged.
        ''' </summary>
        Public Property IsDirty As Boolean

        Public Sub New(ByVal configuration As Configuration)
            IsDirty = False
            _cfg = configuration
            IsDirty = False
        End Sub


        ''' <summary>
        ''' Fills SCREENDATA.CacheItem, which every existing-record branch of RefreshControls reads,
        ''' so it must run before any binding.
        ''' </summary>
        Private Sub LoadScreenData()

            With _cfg.Fields
                If .PurchaseOrderCreditLineID IsNot Nothing Then
                    Dim cacheItem As Framework.CacheItem = RENNONOR.DataLayer.PurchaseOrderCreditLine.Get(.PurchaseOrderCreditLineID, Nothing)
                    ' A failed fetch throws, and so does a result that is not exactly one row
                    ' (second argument True), so RefreshControls can rely on GetSingleValue
                    ' reading a single row.
                    If (Not cacheItem.Success) Then Throw New ScreenDataException(cacheItem)
                    If (Not cacheItem.IsSingleRow) Then Throw New ScreenDataException(cacheItem, True)
                    SCREENDATA.CacheItem = cacheItem
                Else
                    ' A new line has no row, so the cache is cleared and RefreshControls takes its
                    ' defaults from other sources.
                    SCREENDATA.CacheItem = Nothing
                End If
            End With
        End Sub

        ''' <summary>
        ''' Every field follows the same pattern: with a credit line ID the value comes from the
        ''' cached row; without one it is defaulted from the spawn parameters, the purchase order or
        ''' the purchase order line.
        ''' </summary>
        Public Sub RefreshControls()


            'Since this is a custom user control, the _bLoading flag has been already set to true.
            'Don't change it here, it will be changed in the base form's RefreshControl method 

            With _cfg.Fields

                ' Stays set until the Finally block below, so it is lifted even when a
                ' ScreenDataException is thrown part way through.
                WFSV.IsSuppressEvents = True
                Try


                ' Runs only before the configuration is initialised, so a later refresh of a new
                ' line keeps what the user has already entered, such as a chosen
                ' PurchaseOrderLineID.
                If (Not _cfg.IsInitialised) Then
                    .IsCancelled = False
                    .IsPending = False
                    .PurchaseOrderCreditLineID = Nothing
                    .PurchaseOrderID = Nothing
                    .SubtitleText = Nothing
                    .NotesTextBox.Value = Nothing
                    .SupplierID = Nothing
                    .CreditTypeIDComboBox.SelectedValue = Nothing
                    .OrderDateTimeTextBox.Value = Nothing
                    .SupplierNameTextBox.Value = Nothing
                    .PurchaseOrderLineID = Nothing
                    .ProductID = Nothing
                    .CreditItemPriceTextBox.Value = Nothing
                    .CreditItemQtyTextBox.Value = Nothing
                    .CreditLinePriceTextBox.Value = Nothing
                    .OrderLineSummaryTextBox.Value = Nothing
                    .ProductOptionIDComboBox.SelectedValue = Nothing
                    ' The ID is assigned after the reset, so LoadScreenData sees the record asked
                    ' for by whoever opened the screen.
                    .PurchaseOrderCreditLineID = _cfg.SpawnParameters.PurchaseOrderCreditLineID
                End If

                LoadScreenData()

                ' Returning here still runs the Finally block, but IsDirty is then not reset.
                If (_cfg.IsAbortAndClose) Then
                    Return
                End If

                '////////////////  Bind Data To Controls  \\\\\\\\\\\\\\\\\

                If (.PurchaseOrderCreditLineID IsNot Nothing) Then .IsCancelled = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.PurchaseOrderCreditLine.Fields.ISCANCELLED)
                If (.PurchaseOrderCreditLineID Is Nothing) AndAlso (Not _cfg.IsInitialised) Then .IsCancelled = False

                If (.PurchaseOrderCreditLineID IsNot Nothing) Then .IsPending = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.PurchaseOrderCreditLine.Fields.ISPENDING)
                If (.PurchaseOrderCreditLineID Is Nothing) AndAlso (Not _cfg.IsInitialised) Then .IsPending = False

                If (.PurchaseOrderCreditLineID IsNot Nothing) Then .PurchaseOrderID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.PurchaseOrderCreditLine.Fields.PURCHASEORDERID)
                ' For a new line the parent order comes from the spawn parameters, and only on the
                ' first refresh.
                If (.PurchaseOrderCreditLineID Is Nothing) AndAlso (Not _cfg.IsInitialised) Then .PurchaseOrderID = _cfg.SpawnParameters.PurchaseOrderID

                If (.PurchaseOrderCreditLineID IsNot Nothing) Then .SubtitleText = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.PurchaseOrderCreditLine.Fields.SUBTITLETEXT)

                If (.PurchaseOrderCreditLineID IsNot Nothing) Then .NotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.PurchaseOrderCreditLine.Fields.NOTES)

                If (.PurchaseOrderCreditLineID IsNot Nothing) Then .SupplierID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.PurchaseOrderCreditLine.Fields.SUPPLIERID)
                ' Each purchase order default (supplier, order date, supplier name) issues its own
                ' PurchaseOrder.Get call for the same order.
                If (.PurchaseOrderCreditLineID Is Nothing) AndAlso (.PurchaseOrderID IsNot Nothing) Then _
                    .SupplierID = RENNONOR.DataLayer.PurchaseOrder.Get(.PurchaseOrderID).GetSingleValue(Of Integer?)(Silos.PurchaseOrder.Fields.SUPPLIERID)

                .CreditTypeIDComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.DependencyIsVisible
                ' The list is requested with the current credit line ID, which is Nothing for a
                ' new line, and a failed request throws before the combo box is initialised.
                SCREENDATA.CreditTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.CreditType_ByPurchaseOrderCreditLine.Get(.PurchaseOrderCreditLineID)
                If (Not SCREENDATA.CreditTypeIDComboBox_CACHEITEM.Success) Then Throw New ScreenDataException(SCREENDATA.CreditTypeIDComboBox_CACHEITEM)
                .CreditTypeIDComboBox.Initialize(SCREENDATA.CreditTypeIDComboBox_CACHEITEM.Data,
                    Silos.CreditType_ByPurchaseOrderCreditLine.Fields.CREDITTYPEID, Silos.CreditType_ByPurchaseOrderCreditLine.Fields.CREDITTYPENAME)
                If (.PurchaseOrderCreditLineID IsNot Nothing) Then .CreditTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.PurchaseOrderCreditLine.Fields.CREDITTYPEID)
                ' After Initialize, a new line may already have a selected value, and the handler
                ' is then called directly because it would not run on its own while
                ' IsSuppressEvents is set; its user message, if any, is shown.
                If (.PurchaseOrderCreditLineID Is Nothing) AndAlso (.CreditTypeIDComboBox.SelectedValue IsNot Nothing) Then
                    _cfg.CustomMethodResult = _cfg.CustomMethods.CreditTypeIDComboBox_SelectedValueChanged(.CreditTypeIDComboBox, Nothing)
                    If (_cfg.CustomMethodResult.HasUserErrorMessage) Then RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserErrorMessage)
                End If


                If (.PurchaseOrderCreditLineID IsNot Nothing) Then .OrderDateTimeTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of DateTime?)(Silos.PurchaseOrderCreditLine.Fields.ORDERDATETIME)
                If (.PurchaseOrderCreditLineID Is Nothing) AndAlso (.PurchaseOrderID IsNot Nothing) Then _
                    .OrderDateTimeTextBox.Value = RENNONOR.DataLayer.PurchaseOrder.Get(.PurchaseOrderID).GetSingleValue(Of DateTime?)(Silos.PurchaseOrder.Fields.ORDERDATETIME)

                If (.PurchaseOrderCreditLineID IsNot Nothing) Then .SupplierNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.PurchaseOrderCreditLine.Fields.SUPPLIERNAME)
                If (.PurchaseOrderCreditLineID Is Nothing) AndAlso (.PurchaseOrderID IsNot Nothing) Then _
                    .SupplierNameTextBox.Value = RENNONOR.DataLayer.PurchaseOrder.Get(.PurchaseOrderID).GetSingleValue(Of String)(Silos.PurchaseOrder.Fields.SUPPLIERNAME)


                ' The line selector button is shown only when both the order and its supplier are
                ' known; for example, a new line opened without a PurchaseOrderID keeps it hidden.
                If (.PurchaseOrderID IsNot Nothing) And (.SupplierID IsNot Nothing) Then
                    .PurchaseOrderLineIDSelector_Button.ControlPermissions.DependencyPermissionType = Security.PermissionType.DependencyIsVisible
                Else
                    .PurchaseOrderLineIDSelector_Button.ControlPermissions.DependencyPermissionType = Security.PermissionType.DependencyIsHidden
                End If

                If (.PurchaseOrderCreditLineID IsNot Nothing) Then .PurchaseOrderLineID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.PurchaseOrderCreditLine.Fields.PURCHASEORDERLINEID)
                ' Must come after the PurchaseOrderLineID assignment above, because the display
                ' text is looked up from that ID.
                PurchaseOrderLineIDSelector_SetDisplayValue()

                If (.PurchaseOrderCreditLineID IsNot Nothing) Then .ProductID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.PurchaseOrderCreditLine.Fields.PRODUCTID)
                ' For a new line these defaults come from whichever purchase order line is set,
                ' which is Nothing after the first-use reset until one is chosen.
                If (.PurchaseOrderCreditLineID Is Nothing) AndAlso (.PurchaseOrderLineID IsNot Nothing) Then _
                    .ProductID = RENNONOR.DataLayer.PurchaseOrderLine.Get(.PurchaseOrderLineID).GetSingleValue(Of Integer?)(Silos.PurchaseOrderLine.Fields.PRODUCTID)

                If (.PurchaseOrderCreditLineID IsNot Nothing) Then .CreditItemPriceTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.PurchaseOrderCreditLine.Fields.CREDITITEMPRICE)
                If (.PurchaseOrderCreditLineID Is Nothing) AndAlso (.PurchaseOrderLineID IsNot Nothing) Then _
                    .CreditItemPriceTextBox.Value = RENNONOR.DataLayer.PurchaseOrderLine.Get(.PurchaseOrderLineID).GetSingleValue(Of Decimal?)(Silos.PurchaseOrderLine.Fields.ITEMPRICE)
                ' CalcPrice is run after each of the three numeric values is defaulted, in order:
                ' item price, item quantity, line price, each time with that text box as the
                ' sender.
                If (.PurchaseOrderCreditLineID Is Nothing) AndAlso (.CreditItemPriceTextBox.Value IsNot Nothing) Then
                    _cfg.CustomMethodResult = _cfg.CustomMethods.CalcPrice(.CreditItemPriceTextBox, Nothing)
                    If (_cfg.CustomMethodResult.HasUserErrorMessage) Then RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserErrorMessage)
                End If

                If (.PurchaseOrderCreditLineID IsNot Nothing) Then .CreditItemQtyTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.PurchaseOrderCreditLine.Fields.CREDITITEMQTY)
                If (.PurchaseOrderCreditLineID Is Nothing) AndAlso (.PurchaseOrderLineID IsNot Nothing) Then _
                    .CreditItemQtyTextBox.Value = RENNONOR.DataLayer.PurchaseOrderLine.Get(.PurchaseOrderLineID).GetSingleValue(Of Decimal?)(Silos.PurchaseOrderLine.Fields.ITEMQTY)
                If (.PurchaseOrderCreditLineID Is Nothing) AndAlso (.CreditItemQtyTextBox.Value IsNot Nothing) Then
                    _cfg.CustomMethodResult = _cfg.CustomMethods.CalcPrice(.CreditItemQtyTextBox, Nothing)
                    If (_cfg.CustomMethodResult.HasUserErrorMessage) Then RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserErrorMessage)
                End If

                If (.PurchaseOrderCreditLineID IsNot Nothing) Then .CreditLinePriceTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.PurchaseOrderCreditLine.Fields.CREDITLINEPRICE)
                If (.PurchaseOrderCreditLineID Is Nothing) AndAlso (.PurchaseOrderLineID IsNot Nothing) Then _
                    .CreditLinePriceTextBox.Value = RENNONOR.DataLayer.PurchaseOrderLine.Get(.PurchaseOrderLineID).GetSingleValue(Of Decimal?)(Silos.PurchaseOrderLine.Fields.LINEPRICE)
                If (.PurchaseOrderCreditLineID Is Nothing) AndAlso (.CreditLinePriceTextBox.Value IsNot Nothing) Then
                    _cfg.CustomMethodResult = _cfg.CustomMethods.CalcPrice(.CreditLinePriceTextBox, Nothing)
                    If (_cfg.CustomMethodResult.HasUserErrorMessage) Then RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserErrorMessage)
                End If

                If (.PurchaseOrderCreditLineID IsNot Nothing) Then .OrderLineSummaryTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.PurchaseOrderCreditLine.Fields.ORDERLINESUMMARY)
                If (.PurchaseOrderCreditLineID Is Nothing) AndAlso (.PurchaseOrderLineID IsNot Nothing) Then _
                    .OrderLineSummaryTextBox.Value = RENNONOR.DataLayer.PurchaseOrderLine.Get(.PurchaseOrderLineID).GetSingleValue(Of String)(Silos.PurchaseOrderLine.Fields.ORDERLINESUMMARY)


                ' Product options are loaded only when a product is known; otherwise the combo box
                ' is hidden.
                If (.ProductID IsNot Nothing) Then
                    .ProductOptionIDComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.DependencyIsVisible
                    ' The first argument is True for a new line and False for an existing one.
                    SCREENDATA.ProductOptionIDComboBox_CACHEITEM = RENNONOR.DataLayer.ProductOption.Get(.PurchaseOrderCreditLineID Is Nothing, .ProductID, Nothing, Nothing)
                    If (Not SCREENDATA.ProductOptionIDComboBox_CACHEITEM.Success) Then Throw New ScreenDataException(SCREENDATA.ProductOptionIDComboBox_CACHEITEM)
                    .ProductOptionIDComboBox.Initialize(SCREENDATA.ProductOptionIDComboBox_CACHEITEM.Data,
                        Silos.ProductOption.Fields.PRODUCTOPTIONID, Silos.ProductOption.Fields.PRODUCTOPTIONNAME)
                Else
                    .ProductOptionIDComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.DependencyIsHidden
                End If
                ' The selected value is still assigned when the combo box is hidden and was not
                ' initialised in this call.
                If (.PurchaseOrderCreditLineID IsNot Nothing) Then .ProductOptionIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.PurchaseOrderCreditLine.Fields.PRODUCTOPTIONID)
                If (.PurchaseOrderCreditLineID Is Nothing) AndAlso (.PurchaseOrderLineID IsNot Nothing) Then _
                    .ProductOptionIDComboBox.SelectedValue = RENNONOR.DataLayer.PurchaseOrderLine.Get(.PurchaseOrderLineID).GetSingleValue(Of Integer?)(Silos.PurchaseOrderLine.Fields.PRODUCTOPTIONID)

                Finally
                WFSV.IsSuppressEvents = False
                End Try
                ' Reached only when binding completes, since a thrown exception or the abort
                ' return skips it.
                IsDirty = False

            End With

        End Sub

        Public Sub SetControlInitialValues()
            'You can handle this in the main form class if required.
        End Sub

        ''' <summary>
        ''' Shows the order line's text in the selector by searching on the line ID and reading the
        ''' first result row; no ID or no matching row clears the display.
        ''' </summary>
        Public Sub PurchaseOrderLineIDSelector_SetDisplayValue()

            With _cfg.Fields

                If .PurchaseOrderLineID IsNot Nothing Then
                    Dim dt As DataTable = RENNONOR.DataLayer.PurchaseOrderLine_Search.Get(Nothing, Nothing, .PurchaseOrderLineID, Nothing).Data
                    If GeneralHelpers.IsNotEmpty(dt) Then
                        .PurchaseOrderLineIDSelector.Value = dt.Rows(0).Field(Of String)(Silos.PurchaseOrderLine_Search.Fields.PURCHASEORDERLINENOTEXT).ToString
                    Else
                        .PurchaseOrderLineIDSelector.Value = Nothing
                    End If
                Else
                    .PurchaseOrderLineIDSelector.Value = Nothing
                End If

            End With

        End Sub

        ''' <summary>
        ''' SubtitleText is filled from the cached row only for an existing line; for a new line it
        ''' stays Nothing after the first-use reset.
        ''' </summary>
        Public Function GetScreenSubTitle() As String
            Return _cfg.Fields.SubtitleText
        End Function

#Region " Entity Manipulation Methods "

        ''' <summary>
        ''' Checks only the range of each of the three numeric text boxes; empty values pass. All
        ''' errors are gathered and shown in one message box, one per line. For example, an item
        ''' credit of -1 against a MinValue of 0 adds "* Item Credit is less than the minimum value
        ''' (0)" and makes the function return False.
        ''' </summary>
        Public Function Main_PreSave() As Boolean

            ' Perform any pre-save empty field checks here.
            ' Example code for checking a text box with an empty check has been included below.
            ' Usage is if(Fields.MyTextBox.IsValueEmptyOrWhiteSpace()) errors.Add("My text box is empty")

            With _cfg.Fields

                Dim errors As New Generic.List(Of String)

                If (.CreditItemPriceTextBox.Value IsNot Nothing) AndAlso (.CreditItemPriceTextBox.Value < .CreditItemPriceTextBox.MinValue) Then errors.Add(String.Format("* Item Credit is less than the minimum value ({0})", .CreditItemPriceTextBox.MinValue))
                If (.CreditItemPriceTextBox.Value IsNot Nothing) AndAlso (.CreditItemPriceTextBox.Value > .CreditItemPriceTextBox.MaxValue) Then errors.Add(String.Format("* Item Credit is greater than the maximum value ({0})", .CreditItemPriceTextBox.MaxValue))
                If (.CreditItemQtyTextBox.Value IsNot Nothing) AndAlso (.CreditItemQtyTextBox.Value < .CreditItemQtyTextBox.MinValue) Then errors.Add(String.Format("* Credit Qty (Items) is less than the minimum value ({0})", .CreditItemQtyTextBox.MinValue))
                If (.CreditItemQtyTextBox.Value IsNot Nothing) AndAlso (.CreditItemQtyTextBox.Value > .CreditItemQtyTextBox.MaxValue) Then errors.Add(String.Format("* Credit Qty (Items) is greater than the maximum value ({0})", .CreditItemQtyTextBox.MaxValue))
                If (.CreditLinePriceTextBox.Value IsNot Nothing) AndAlso (.CreditLinePriceTextBox.Value < .CreditLinePriceTextBox.MinValue) Then errors.Add(String.Format("* Line Credit is less than the minimum value ({0})", .CreditLinePriceTextBox.MinValue))
                If (.CreditLinePriceTextBox.Value IsNot Nothing) AndAlso (.CreditLinePriceTextBox.Value > .CreditLinePriceTextBox.MaxValue) Then errors.Add(String.Format("* Line Credit is greater than the maximum value ({0})", .CreditLinePriceTextBox.MaxValue))

                If errors.Count > 0 Then
                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(vbNewLine, errors))
                End If

                Return (errors.Count = 0)
            End With

        End Function

        ''' <summary>
        ''' Sends the current control values and keys to the data layer in one call;
        ''' PurchaseOrderCreditLineID is passed as it stands, so it is Nothing for a line that has
        ''' never been saved.
        ''' </summary>
        Public Function Main_Save() As Boolean

            With _cfg.Fields

                Dim p As Framework.ProcResult = RENNONOR.DataLayer.PurchaseOrderCreditLine.Save(
                    .CreditItemPriceTextBox.Value,
                    .CreditItemQtyTextBox.Value,
                    .CreditLinePriceTextBox.Value,
                    .CreditTypeIDComboBox.SelectedValue,
                    .NotesTextBox.Value,
                    .ProductID,
                    .ProductOptionIDComboBox.SelectedValue,
                    .PurchaseOrderCreditLineID,
                    .PurchaseOrderID,
                    .PurchaseOrderLineID
                )

                If (p.Success) Then
                    ' Storing the returned value as the line ID means the next RefreshControls
                    ' reloads this row through LoadScreenData instead of treating the line as new.
                    .PurchaseOrderCreditLineID = p.ReturnValue
                    IsDirty = False
                Else
                    ' Validation failures are only shown to the user; any other failure is also
                    ' logged before its message is shown.
                    If (p.IsNotValidation) Then MainForm.LogScreenProcResultError(p)
                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(p.UserErrorMessage)
                End If

                ' Copied on success and on failure, so callers can check it after every save
                ' attempt.
                _cfg.HasRowVersionValidation = p.HasRowVersionValidation
                Return p.Success

            End With

        End Function

        ''' <summary>
        ''' Deletes the line by its current ID and returns True only on success; on failure it logs
        ''' non-validation errors, shows the user message and returns False, and IsDirty is not
        ''' changed either way.
        ''' </summary>
        Public Function Delete() As Boolean

            With _cfg.Fields

                Dim p As Framework.ProcResult = RENNONOR.DataLayer.PurchaseOrderCreditLine.Delete(.PurchaseOrderCreditLineID)

                If (p.Success) Then Return True
                If (p.IsNotValidation) Then MainForm.LogScreenProcResultError(p)
                RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(p.UserErrorMessage)

                Return False

            End With

        End Function

#End Region

    End Class
End Namespace
