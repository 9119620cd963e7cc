Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports DS = ZALRONOR.Common.DAL.Silos
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition

Namespace PurchaseOrder.Details
  
  Partial Public Class Fields
    Implements IFields

#Region "Lookup Fields"

    ''' <summary>
    ''' The constructor builds the whole screen in one fixed sequence: lookup values, header labels,
    ''' tabs with their buttons, toolbar and grid buttons, filter combos, the main field boxes with
    ''' their labels, then the columns and grid for each of the four grids, and finally the tab
    ''' strip. The configuration argument is stored without any check, so a Nothing argument reaches
    ''' the key-handler call at the end unchanged. Apart from the key-handler call, every step is an
    ''' assignment, so a failure here can only come from a control constructor or from reading the
    ''' current user.
    ''' </summary>
    Public Sub New(configuration As Configuration)

      ' A plain literal assigned before any control exists, so every Fields instance carries the
      ' same screen ID. Nothing else in this constructor reads or derives it.
      AppScreenID = 2342
      ' Every lookup value starts as Nothing, so a new Fields holds no order, supplier or status
      ' until these values are assigned after construction.
      DeliveryLocationID = Nothing
      ' HasLineItems, IsNotPending and IsPending are three separate values. Nothing in this
      ' constructor ties IsPending and IsNotPending together, so both start as Nothing rather than
      ' as opposites.
      HasLineItems = Nothing
      IsNotPending = Nothing
      IsPending = Nothing
      OrderStatusID = Nothing
      PurchaseByUID = Nothing
      PurchaseOrderID = Nothing
      PurchaseOrderNo = Nothing
      SubtitleText = Nothing
      SupplierID = Nothing
      ' IsAutoPopulate is reset with the other lookup values, so it also starts as Nothing rather
      ' than False or True.
      IsAutoPopulate = Nothing

      ' The configuration is stored here because the key handlers set on the tab strip at the end
      ' of the constructor read _cfg.
      _cfg = configuration

#Region "Header"
      ' The caption here is the same text as MainTab's caption further down. Changing one leaves
      ' the header and the first tab reading differently.
      HeaderPanelTitleLabel = New Label With {
        .Font = StyleHelper.GetFont(14),
        .ForeColor = Color.White,
        .Caption = "Purchase Details"}

      ' Only the font and colour are set here. The label gets no caption in this constructor, and
      ' SubtitleText above also starts as Nothing, so the subtitle starts blank.
      HeaderPanelSubTitleLabel = New Label With {
        .Font = StyleHelper.GetFont(12),
        .ForeColor = Color.Yellow}

      ' The caption is built once, when the screen is constructed, from the current user's display
      ' name and role. A later change of user or role does not update it.
      ' Settings.WFSV.CurrentUser must be set before this constructor runs, because both members
      ' are read from it directly.
      HeaderPanelUserInfoLabel = New Label With {
        .Caption = Settings.WFSV.CurrentUser.DisplayName & " - " & Settings.WFSV.CurrentUser.UserRole,
        .AutoSize = False,
        .Font = StyleHelper.GetFont(8.25F),
        .ForeColor = Color.White,
        .TextAlignment = ContentAlignment.TopRight}
#End Region

#Region "Tabs"

      ' The TabStrip at the end of this constructor refers to the Name "Main" again, so the two
      ' must change together.
      MainTab = New Tab With {.Name = "Main", .Caption = "Purchase Details"}
      ' The five tabs built after this one use this same "Purchasing" group, so one group name
      ' gates the whole tab set.
      MainTab.ControlPermissions.SecurityGroup = "Purchasing"

      ' The & before a letter makes that letter the button's access key. This Cancel button gets
      ' no security group, unlike Save below, and DefaultTabStop is False on both.
      MainCancelButton = New Button With {.Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}

      ' The Save button is marked as a data action and carries the Purchasing group, while the
      ' Cancel button above has neither. Both use a height of 29, like the toolbar buttons, while
      ' grid-level buttons use 23.
      MainSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
      ' Without this group, Save would carry no security group at all, the same as the Cancel
      ' button beside it.
      MainSaveButton.ControlPermissions.SecurityGroup = "Purchasing"

#Region "PurchaseOrderLineGrid"

      ' Only this tab and MainTab get their own Cancel and Save pair. The stock allocation,
      ' delivery, credit and report tabs are built with no buttons of their own.
      PurchaseOrderLineTab = New Tab With {.Name = "PurchaseOrderLine", .Caption = "Purchase Order Lines"}
      PurchaseOrderLineTab.ControlPermissions.SecurityGroup = "Purchasing"
      ' These settings repeat the main Cancel button exactly: same caption, access key, height and
      ' DefaultTabStop, and no security group.
      PurchaseOrderLineCancelButton = New Button With {.Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
      ' This repeats the main Save button's settings. A change to one pair of Save buttons has to
      ' be copied by hand to the other.
      PurchaseOrderLineSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
      ' As on the main tab, only Save is gated by Purchasing and Cancel is left open.
      PurchaseOrderLineSaveButton.ControlPermissions.SecurityGroup = "Purchasing"

#End Region

#Region "StockAllocationGrid"
      ' This tab only gets a name, a caption and the security group. Its grid and filter combos
      ' are built separately further down.
      StockAllocationTab = New Tab With {.Name = "StockAllocation", .Caption = "Stock Allocation"}
      StockAllocationTab.ControlPermissions.SecurityGroup = "Purchasing"

#End Region

#Region "PurchaseOrderLine_DeliveryGrid"
      ' The tab name keeps the underscore form used by the PurchaseOrderLine_DeliveryGrid built
      ' later, while its caption is the plain word "Deliveries".
      PurchaseOrderLine_DeliveryTab = New Tab With {.Name = "PurchaseOrderLine_Delivery", .Caption = "Deliveries"}
      PurchaseOrderLine_DeliveryTab.ControlPermissions.SecurityGroup = "Purchasing"

#End Region

#Region "PurchaseOrderCreditLineGrid"

      ' Here the name and the caption differ in wording ("PurchaseOrderCreditLine" against "Credit
      ' Requests"), so searching the caption will not find the name.
      PurchaseOrderCreditLineTab = New Tab With {.Name = "PurchaseOrderCreditLine", .Caption = "Credit Requests"}
      PurchaseOrderCreditLineTab.ControlPermissions.SecurityGroup = "Purchasing"

#End Region


#Region "Report"
      ' The report tab's caption repeats neither its name nor MainTab's caption. Its Tools region
      ' further down is empty, so it gets no filters or buttons here.
      ReportTab = New Tab With {.Name = "Report", .Caption = "Purchase Order"}
      ReportTab.ControlPermissions.SecurityGroup = "Purchasing"
#End Region

#End Region

#Region "MultiToolBar"
      ' Each toolbar button has a Name set separately from its caption, so the caption and its
      ' access-key letter can change without renaming the button.
      AddPurchaseOrderButton = New Button With {.Caption = "Add Purchas&e Order", .Name = "AddPurchaseOrder", .Height = 29, .IsDataAction = True}
      ' All four toolbar buttons share this pattern: height 29, IsDataAction True, and the
      ' Purchasing group. Each access key is a different letter (e, O, P), and the Pending button
      ' has none.
      AddPurchaseOrderButton.ControlPermissions.SecurityGroup = "Purchasing"
      ' The access key is placed on "O", so the caption does not compete with the "&Cancel"
      ' buttons on the tabs, which use "C".
      CancelPurchaseOrderButton = New Button With {.Caption = "Cancel Purchase &Order", .Name = "CancelPurchaseOrder", .Height = 29, .IsDataAction = True}
      CancelPurchaseOrderButton.ControlPermissions.SecurityGroup = "Purchasing"
      ' The caption has no "&", so this is the only toolbar button without an access key. Its Name
      ' also differs from its caption.
      PendingPurchaseOrderButton = New Button With {.Caption = "Pending", .Name = "PendingPurchaseOrder", .Height = 29, .IsDataAction = True}
      PendingPurchaseOrderButton.ControlPermissions.SecurityGroup = "Purchasing"
      ' The Name puts "Process" after an underscore following "EditPurchaseOrder", while the
      ' caption reads "Process Purchase Order". Code that looks buttons up by Name must use the
      ' Name as written.
      EditPurchaseOrder_ProcessButton = New Button With {.Caption = "&Process Purchase Order", .Name = "EditPurchaseOrder_Process", .Height = 29, .IsDataAction = True}
      ' This line completes the rule that every toolbar button carries the Purchasing group. No
      ' toolbar button is left without one.
      EditPurchaseOrder_ProcessButton.ControlPermissions.SecurityGroup = "Purchasing"

#End Region

#Region "PurchaseOrderLineGrid"
      ' Grid-toolbar buttons use a height of 23, matching the text boxes and combos, rather than
      ' the 29 used by tab and toolbar buttons. The Name drops the PurchaseOrderLine_ prefix that
      ' the field name carries.
      PurchaseOrderLine_AddPurchaseOrderLineButton = New Button With {.Caption = "&Add Purchase Order Line", .Name = "AddPurchaseOrderLine", .Height = 23, .IsDataAction = True}
      PurchaseOrderLine_AddPurchaseOrderLineButton.ControlPermissions.SecurityGroup = "Purchasing"
      ' Its access key "r" sits mid-word, leaving "A" to the Add Purchase Order Line button on the
      ' same tab.
      PurchaseOrderLine_AddProductButton = New Button With {.Caption = "Add P&roduct", .Name = "AddProduct", .Height = 23, .IsDataAction = True}
      ' This button is gated by the Products group instead of Purchasing, so purchasing rights
      ' alone do not cover adding a product. The two view buttons below likewise use the Product
      ' Prices and Stock groups.
      PurchaseOrderLine_AddProductButton.ControlPermissions.SecurityGroup = "Products"
      ' This is a data action gated by Purchasing, like the add-line button, whereas the two view
      ' buttons that follow are not data actions.
      PurchaseOrderLine_UpdateSupplierPricesButton = New Button With {.Caption = "Update Suppl&ier Prices", .Name = "UpdateSupplierPrices", .Height = 23, .IsDataAction = True}
      PurchaseOrderLine_UpdateSupplierPricesButton.ControlPermissions.SecurityGroup = "Purchasing"
      ' Apart from the Stock History button below, this is the only button given IsDataAction =
      ' False explicitly. The Cancel buttons simply leave it unset. The ">>" suffix in the caption
      ' is shared with the Stock History button.
      PurchaseOrderLine_ViewSupplierProductButton = New Button With {.Caption = "Current Supp&lier Prices >>", .Name = "ViewSupplierProduct", .Height = 23, .IsDataAction = False}
      PurchaseOrderLine_ViewSupplierProductButton.ControlPermissions.SecurityGroup = "Product Prices"
      ' The field name carries the PurchaseOrderLine_Delivery_ prefix, yet it sits in the
      ' PurchaseOrderLineGrid region among the order-line buttons. Its Name, "ViewStock_Movement",
      ' follows neither the field name nor the caption.
      PurchaseOrderLine_Delivery_ViewStock_MovementButton = New Button With {.Caption = "Stock H&istory >>", .Name = "ViewStock_Movement", .Height = 23, .IsDataAction = False}
      ' Stock History is a non-data-action button like Current Supplier Prices, but it uses its
      ' own group, "Stock".
      PurchaseOrderLine_Delivery_ViewStock_MovementButton.ControlPermissions.SecurityGroup = "Stock"
#End Region

#Region "PurchaseOrderCreditLineGrid"
      ' This is the only button built for the credit-line grid. Its caption uses "&A", the same
      ' key letter as the add-line button, but on the separate credit tab.
      PurchaseOrderCreditLine_AddPurchaseOrderCreditLineButton = New Button With {.Caption = "&Add Credit Item", .Name = "AddPurchaseOrderCreditLine", .Height = 23, .IsDataAction = True}
      PurchaseOrderCreditLine_AddPurchaseOrderCreditLineButton.ControlPermissions.SecurityGroup = "Purchasing"
#End Region


#Region "Tools"
#Region "StockAllocationGrid"
      ' The filters set a design permission of Enabled but no security group, unlike the order
      ' fields. The Name is set explicitly and repeats the variable name.
      StockAllocation_JobIDFilterComboBox = New ComboBox With {.Name = "StockAllocation_JobIDFilterComboBox", .IsFilter = True, .Height = 23}
      ' The permission goes on the combo itself, not on its label. The label gets its own
      ' permission on the line after next.
      StockAllocation_JobIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
      ' Labels here get no Name, only a caption. Code that must reach a filter label has to use
      ' the field, not a lookup by name.
      StockAllocation_JobIDFilterComboBox_Label = New Label() With {.Caption = "Job:"}
      StockAllocation_JobIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Enabled

      ' The Job and Product filters match by name the JobID and ProductID columns that the stock
      ' allocation grid declares further down with no caption.
      StockAllocation_ProductIDFilterComboBox = New ComboBox With {.Name = "StockAllocation_ProductIDFilterComboBox", .IsFilter = True, .Height = 23}
      StockAllocation_ProductIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
      ' Each filter pairs a combo with a captioned label, and both get the Enabled design
      ' permission. The caption ends in a colon, like the other field labels.
      StockAllocation_ProductIDFilterComboBox_Label = New Label() With {.Caption = "Product:"}
      StockAllocation_ProductIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Enabled
#End Region
#Region "PurchaseOrderLine_DeliveryGrid"
      ' This is the only filter for the delivery grid. That grid declares a DeliveryStatusID
      ' column with no caption further down, and, unlike the stock allocation grid, it has no
      ' visible status name column.
      PurchaseOrderLine_Delivery_DeliveryStatusIDFilterComboBox = New ComboBox With {.Name = "PurchaseOrderLine_Delivery_DeliveryStatusIDFilterComboBox", .IsFilter = True, .Height = 23}
      PurchaseOrderLine_Delivery_DeliveryStatusIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
      ' The label reads "Status:", the same wording as the StockAllocationGrid column caption for
      ' DeliveryStatusName.
      PurchaseOrderLine_Delivery_DeliveryStatusIDFilterComboBox_Label = New Label() With {.Caption = "Status:"}
      PurchaseOrderLine_Delivery_DeliveryStatusIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Enabled
#End Region

#Region "Report"
#End Region
#End Region



#Region "Main Fields"
      ' The read-only money and quantity boxes have no MinValue, MaxValue or IsRequired. Only the
      ' editable delivery charge is range-checked.
      CreditExcVATTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "CreditExcVATTextBox", .FormatString = "c2", .TextAlignment = HorizontalAlignment.Right, .Height = 23}
      ' Every main field and its label carry the Purchasing group. The read-only state comes only
      ' from the design permission on the box, never from the label.
      CreditExcVATTextBox.ControlPermissions.SecurityGroup = "Purchasing"
      CreditExcVATTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      ' Labels take only the security group. None of them gets a design permission type, unlike
      ' the filter labels above.
      CreditExcVATTextBox_Label = New Label With {.Caption = "Credit:"}
      CreditExcVATTextBox_Label.ControlPermissions.SecurityGroup = "Purchasing"

      ' This is the only editable money field. It is required and limited to zero up to one
      ' trillion, so a negative delivery charge is refused. "c2" shows two decimals with the
      ' current culture's currency symbol, e.g. 1234.5 shows as £1,234.50 under en-GB.
      DeliveryExcVATTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "DeliveryExcVATTextBox", .IsRequired = True, .MinValue = Decimal.Zero, .MaxValue = 1000000000000D, .FormatString = "c2", .TextAlignment = HorizontalAlignment.Right, .Height = 23}
      ' This field alone among the money boxes gets the Enabled design permission. The others are
      ' ReadOnly.
      DeliveryExcVATTextBox.ControlPermissions.SecurityGroup = "Purchasing"
      DeliveryExcVATTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
      ' The asterisk marks a required field. Keep it in step with IsRequired on the box above.
      DeliveryExcVATTextBox_Label = New Label With {.Caption = "Delivery: *"}
      DeliveryExcVATTextBox_Label.ControlPermissions.SecurityGroup = "Purchasing"

      ' A plain NonMaskedTextBox with no MaxLength, unlike the notes boxes. The DeliveryLocationID
      ' lookup value set to Nothing above is a separate member from this displayed name.
      DeliveryLocationNameTextBox = New NonMaskedTextBox With {.Name = "DeliveryLocationNameTextBox", .Height = 23}
      DeliveryLocationNameTextBox.ControlPermissions.SecurityGroup = "Purchasing"
      DeliveryLocationNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      DeliveryLocationNameTextBox_Label = New Label With {.Caption = "Delivery Location:"}
      DeliveryLocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Purchasing"

      ' Same settings as the credit box: "c2", right-aligned, ReadOnly, no bounds. Only the Name
      ' and label caption differ.
      GoodsExcVATTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "GoodsExcVATTextBox", .FormatString = "c2", .TextAlignment = HorizontalAlignment.Right, .Height = 23}
      GoodsExcVATTextBox.ControlPermissions.SecurityGroup = "Purchasing"
      GoodsExcVATTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      GoodsExcVATTextBox_Label = New Label With {.Caption = "Goods:"}
      GoodsExcVATTextBox_Label.ControlPermissions.SecurityGroup = "Purchasing"

      ' Date? lets the box hold no date at all. "MMM" gives the current culture's abbreviated
      ' month name, and "HH" gives a 24-hour clock.
      LastDeliveryDateTimeTextBox = New MaskedDateTimeTextBox(Of Date?) With {.Name = "LastDeliveryDateTimeTextBox", .FormatString = "dd MMM yyyy HH:mm", .Height = 23}
      ' ReadOnly, like the order date. Only the scheduled delivery field further down is an
      ' editable date.
      LastDeliveryDateTimeTextBox.ControlPermissions.SecurityGroup = "Purchasing"
      LastDeliveryDateTimeTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      LastDeliveryDateTimeTextBox_Label = New Label With {.Caption = "Actual Delivery:"}
      LastDeliveryDateTimeTextBox_Label.ControlPermissions.SecurityGroup = "Purchasing"

      ' Same type, format and permission as the actual delivery box. Only the Name and caption
      ' change.
      OrderDateTimeTextBox = New MaskedDateTimeTextBox(Of Date?) With {.Name = "OrderDateTimeTextBox", .FormatString = "dd MMM yyyy HH:mm", .Height = 23}
      OrderDateTimeTextBox.ControlPermissions.SecurityGroup = "Purchasing"
      OrderDateTimeTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      OrderDateTimeTextBox_Label = New Label With {.Caption = "PO Date:"}
      OrderDateTimeTextBox_Label.ControlPermissions.SecurityGroup = "Purchasing"

      ' The displayed status name is held apart from the OrderStatusID lookup value reset to
      ' Nothing at the top.
      OrderStatusNameTextBox = New NonMaskedTextBox With {.Name = "OrderStatusNameTextBox", .Height = 23}
      OrderStatusNameTextBox.ControlPermissions.SecurityGroup = "Purchasing"
      OrderStatusNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      OrderStatusNameTextBox_Label = New Label With {.Caption = "Order Status:"}
      OrderStatusNameTextBox_Label.ControlPermissions.SecurityGroup = "Purchasing"

      ' MaxLength limits input to 500 characters. IsMultiLine allows line breaks, even though the
      ' starting height is a single 23-unit row. Public notes below use the same limits.
      PrivateNotesTextBox = New NonMaskedTextBox With {.Name = "PrivateNotesTextBox", .MaxLength = 500, .IsMultiLine = True, .Height = 23}
      ' Both notes boxes are Enabled, so they and the delivery charge and scheduled delivery are
      ' the editable fields on the main tab.
      PrivateNotesTextBox.ControlPermissions.SecurityGroup = "Purchasing"
      PrivateNotesTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
      PrivateNotesTextBox_Label = New Label With {.Caption = "Private Notes:"}
      PrivateNotesTextBox_Label.ControlPermissions.SecurityGroup = "Purchasing"

      ' The settings match the private notes box. Only the Name and caption differ, so a limit
      ' change must be made in both.
      PublicNotesTextBox = New NonMaskedTextBox With {.Name = "PublicNotesTextBox", .MaxLength = 500, .IsMultiLine = True, .Height = 23}
      PublicNotesTextBox.ControlPermissions.SecurityGroup = "Purchasing"
      PublicNotesTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
      PublicNotesTextBox_Label = New Label With {.Caption = "Public Notes:"}
      PublicNotesTextBox_Label.ControlPermissions.SecurityGroup = "Purchasing"

      ' ReadOnly display of the buyer's name. The PurchaseByUID lookup value at the top is a
      ' separate member and starts as Nothing.
      PurchaseByUserDisplayNameTextBox = New NonMaskedTextBox With {.Name = "PurchaseByUserDisplayNameTextBox", .Height = 23}
      PurchaseByUserDisplayNameTextBox.ControlPermissions.SecurityGroup = "Purchasing"
      PurchaseByUserDisplayNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      PurchaseByUserDisplayNameTextBox_Label = New Label With {.Caption = "Purchase By:"}
      PurchaseByUserDisplayNameTextBox_Label.ControlPermissions.SecurityGroup = "Purchasing"

      ' The field name repeats "Text" ("NoTextTextBox"), and the Name string repeats it too, so
      ' both must be used as written.
      PurchaseOrderNoTextTextBox = New NonMaskedTextBox With {.Name = "PurchaseOrderNoTextTextBox", .Height = 23}
      PurchaseOrderNoTextTextBox.ControlPermissions.SecurityGroup = "Purchasing"
      PurchaseOrderNoTextTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      PurchaseOrderNoTextTextBox_Label = New Label With {.Caption = "PO No:"}
      PurchaseOrderNoTextTextBox_Label.ControlPermissions.SecurityGroup = "Purchasing"

      ' Both bounds use 01 for day and month, so they read the same whether the text is parsed
      ' day-first or month-first. Keep that property if a bound changes. Entry uses a numeric
      ' day/month/year format, unlike the month-name format on the read-only date boxes.
      ScheduledDeliveryDateTimeDateTimePicker = New DateTimePicker With {.Name = "ScheduledDeliveryDateTimeDateTimePicker",
.IsRequired = True,
.MinValue = "01/01/2000 00:00",
.MaxValue = "01/01/2050 00:00",
.FormatString = "dd/MM/yyyy HH:mm",
.Height = 23}
      ' The picker uses the same Purchasing group as the other main fields.
      ScheduledDeliveryDateTimeDateTimePicker.ControlPermissions.SecurityGroup = "Purchasing"
      ' Enabled, so this picker and the delivery charge are the two required, editable inputs on
      ' the main tab.
      ScheduledDeliveryDateTimeDateTimePicker.ControlPermissions.DesignPermissionType = PermissionType.Enabled
      ' The asterisk in the caption marks the field as required. Keep it in step with IsRequired
      ' on the picker above.
      ScheduledDeliveryDateTimeDateTimePicker_Label = New Label With {.Caption = "Scheduled Delivery: *"}
      ScheduledDeliveryDateTimeDateTimePicker_Label.ControlPermissions.SecurityGroup = "Purchasing"

      ' ReadOnly, like the other name fields. The SupplierID lookup value at the top is held
      ' separately.
      SupplierNameTextBox = New NonMaskedTextBox With {.Name = "SupplierNameTextBox", .Height = 23}
      SupplierNameTextBox.ControlPermissions.SecurityGroup = "Purchasing"
      SupplierNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      SupplierNameTextBox_Label = New Label With {.Caption = "Supplier:"}
      SupplierNameTextBox_Label.ControlPermissions.SecurityGroup = "Purchasing"

      ' The "g" format gives no thousands grouping, so a quantity of 1500 shows as 1500, not
      ' 1,500. This differs from the grouped quantity formats used in the grids.
      TotalCreditItemQtyTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "TotalCreditItemQtyTextBox", .FormatString = "g", .TextAlignment = HorizontalAlignment.Right, .Height = 23}
      TotalCreditItemQtyTextBox.ControlPermissions.SecurityGroup = "Purchasing"
      TotalCreditItemQtyTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      TotalCreditItemQtyTextBox_Label = New Label With {.Caption = "Total Credit Item Qty:"}
      TotalCreditItemQtyTextBox_Label.ControlPermissions.SecurityGroup = "Purchasing"

      ' Same "g" format and ReadOnly setting as the credit item quantity box.
      TotalDeliveryItemQtyTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "TotalDeliveryItemQtyTextBox", .FormatString = "g", .TextAlignment = HorizontalAlignment.Right, .Height = 23}
      TotalDeliveryItemQtyTextBox.ControlPermissions.SecurityGroup = "Purchasing"
      TotalDeliveryItemQtyTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      TotalDeliveryItemQtyTextBox_Label = New Label With {.Caption = "Total Delivery Item Qty:"}
      TotalDeliveryItemQtyTextBox_Label.ControlPermissions.SecurityGroup = "Purchasing"

      ' The total uses "c2" like the goods and credit boxes.
      TotalExcVATTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "TotalExcVATTextBox", .FormatString = "c2", .TextAlignment = HorizontalAlignment.Right, .Height = 23}
      TotalExcVATTextBox.ControlPermissions.SecurityGroup = "Purchasing"
      TotalExcVATTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      TotalExcVATTextBox_Label = New Label With {.Caption = "Total:"}
      TotalExcVATTextBox_Label.ControlPermissions.SecurityGroup = "Purchasing"

      ' Third of the four quantity boxes, all using "g", right alignment and ReadOnly.
      TotalItemQtyTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "TotalItemQtyTextBox", .FormatString = "g", .TextAlignment = HorizontalAlignment.Right, .Height = 23}
      TotalItemQtyTextBox.ControlPermissions.SecurityGroup = "Purchasing"
      TotalItemQtyTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      TotalItemQtyTextBox_Label = New Label With {.Caption = "Total Item Qty:"}
      TotalItemQtyTextBox_Label.ControlPermissions.SecurityGroup = "Purchasing"

      ' This label has neither a security group nor a Name, unlike the field labels in this
      ' region.
      ExcVAT_Label = New Label With {.Caption = "Exc VAT"}

#End Region

      ' Each grid below repeats these six bookkeeping columns with identical settings. They have
      ' no caption and PermissionType.None, and only COLUMN_ERRORBUTTON has a width and is pinned
      ' left. Keep the four sets in step when one of them changes.
      PurchaseOrderLineGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.SpreadField, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      PurchaseOrderLineGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.SpreadField, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      PurchaseOrderLineGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.SpreadField, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      PurchaseOrderLineGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.SpreadField, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' Width 21 and the Left pin make this the only bookkeeping column with a visible footprint
      ' setting. The other five leave width as Nothing.
      PurchaseOrderLineGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.SpreadField, Nothing, 21, PinnedColumnPosition.Left, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      PurchaseOrderLineGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.SpreadField, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      ' Key and link columns take their names from the DS field constants, with no caption and
      ' PermissionType.None. This contrasts with the captioned ReadOnly columns that follow.
      PurchaseOrderLineGrid_Columns.PurchaseOrderID = New GridColumn(DS.PurchaseOrderLine_GridList.Fields.PURCHASEORDERID, ColumnType.SpreadNumericField, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' This column and the grid's key further down use the same DS constant, PURCHASEORDERLINEID.
      PurchaseOrderLineGrid_Columns.PurchaseOrderLineID = New GridColumn(DS.PurchaseOrderLine_GridList.Fields.PURCHASEORDERLINEID, ColumnType.SpreadNumericField, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' A hidden numeric column. The delivery grid declares a TrafficLightID column the same way,
      ' from its own DS list.
      PurchaseOrderLineGrid_Columns.TrafficLightID = New GridColumn(DS.PurchaseOrderLine_GridList.Fields.TRAFFICLIGHTID, ColumnType.SpreadNumericField, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      ' The line number and the separator after it are pinned left, next to the pinned error
      ' button column, so each row stays identifiable while the grid scrolls sideways.
      PurchaseOrderLineGrid_Columns.PurchaseOrderLineNoText = New GridColumn(DS.PurchaseOrderLine_GridList.Fields.PURCHASEORDERLINENOTEXT, ColumnType.SpreadField, "Line No", Nothing, PinnedColumnPosition.Left, PermissionType.ReadOnly, False, False, False, False, 21, Nothing, Nothing, "Purchasing", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' The name is a literal string, not a DS constant, and SeparatorField carries no data. The
      ' width of 5 only adds spacing inside the left-pinned block.
      PurchaseOrderLineGrid_Columns.PostSeparator40698 = New GridColumn("PostSeparator40698", ColumnType.SeparatorField, Nothing, 5, PinnedColumnPosition.Left, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' Text columns leave the fourth argument, the width, as Nothing and put a number in a later
      ' position instead. The numbers vary by column: 25 here, 50, 103 and 100 below.
      PurchaseOrderLineGrid_Columns.ProductTypeName = New GridColumn(DS.PurchaseOrderLine_GridList.Fields.PRODUCTTYPENAME, ColumnType.SpreadField, "Product Type", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Purchasing", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      PurchaseOrderLineGrid_Columns.ProductName = New GridColumn(DS.PurchaseOrderLine_GridList.Fields.PRODUCTNAME, ColumnType.SpreadField, "Product", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Purchasing", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' The caption "Supplier Code" differs from the DS field name PRODUCTCODE, so a search by
      ' caption will not find the field constant.
      PurchaseOrderLineGrid_Columns.ProductCode = New GridColumn(DS.PurchaseOrderLine_GridList.Fields.PRODUCTCODE, ColumnType.SpreadField, "Supplier Code", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Purchasing", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' The caption "Description" is shown over the SHORTPRODUCTNOTES field. Only the caption
      ' changes. The bound field stays as named.
      PurchaseOrderLineGrid_Columns.ShortProductNotes = New GridColumn(DS.PurchaseOrderLine_GridList.Fields.SHORTPRODUCTNOTES, ColumnType.SpreadField, "Description", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 103, Nothing, Nothing, "Purchasing", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' Product option is the last unpinned text column before the numeric block, which uses fixed
      ' widths of 60 and 90.
      PurchaseOrderLineGrid_Columns.ProductOptionName = New GridColumn(DS.PurchaseOrderLine_GridList.Fields.PRODUCTOPTIONNAME, ColumnType.SpreadField, "Product Option", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 100, Nothing, Nothing, "Purchasing", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      ' "n0" shows a whole number with thousands separators, e.g. 1500 shows as 1,500. Any
      ' fraction is rounded in the display only, not in the stored value.
      PurchaseOrderLineGrid_Columns.BatchSize = New GridColumn(DS.PurchaseOrderLine_GridList.Fields.BATCHSIZE, ColumnType.SpreadNumericField, "Batch Size", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Purchasing", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)

      ' The custom format groups thousands and shows up to three decimals, dropping trailing
      ' zeros. For example, 1234.5 shows as 1,234.5 and 7 shows as 7. Every quantity column in
      ' these grids repeats the same pair of formats.
      PurchaseOrderLineGrid_Columns.BatchQty = New GridColumn(DS.PurchaseOrderLine_GridList.Fields.BATCHQTY, ColumnType.SpreadNumericField, "Batch Qty", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Purchasing", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)

      ' Item Qty uses the same width, alignment and pair of formats as Batch Qty.
      PurchaseOrderLineGrid_Columns.ItemQty = New GridColumn(DS.PurchaseOrderLine_GridList.Fields.ITEMQTY, ColumnType.SpreadNumericField, "Item Qty", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Purchasing", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)

      ' Prices use "c2" for both formats, e.g. 12.5 shows as £12.50 under en-GB. Unlike the
      ' quantities, there is no custom grouping pattern.
      PurchaseOrderLineGrid_Columns.BatchPrice = New GridColumn(DS.PurchaseOrderLine_GridList.Fields.BATCHPRICE, ColumnType.SpreadNumericField, "Batch Price", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Purchasing", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
      ' ControlChars.CrLf splits the header into two lines, "Delivery" over "Item Price", so a
      ' 90-wide column can carry a longer caption. Several captions below use the same split.
      PurchaseOrderLineGrid_Columns.DeliveryItemPrice = New GridColumn(DS.PurchaseOrderLine_GridList.Fields.DELIVERYITEMPRICE, ColumnType.SpreadNumericField, "Delivery" & ControlChars.CrLf & "Item Price", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Purchasing", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)

      ' This separator and every column after it are pinned right, so the prices and row buttons
      ' stay in view while the middle columns scroll. The width of 5 only spaces the pinned block
      ' from the rest.
      PurchaseOrderLineGrid_Columns.PreSeparator40678 = New GridColumn("PreSeparator40678", ColumnType.SeparatorField, Nothing, 5, PinnedColumnPosition.Right, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' Sum totals this column over the grid's rows in a footer shown as "c2", e.g. lines of 10.00
      ' and 2.50 give 12.50. TotalLinePrice below is summed the same way.
      PurchaseOrderLineGrid_Columns.LinePrice = New GridColumn(DS.PurchaseOrderLine_GridList.Fields.LINEPRICE, ColumnType.SpreadNumericField, "Total Price", 90, PinnedColumnPosition.Right, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Purchasing", ColumnSummaryType.Sum, "c2", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
      ' The second summed column. Its two-line caption reads "Line Price" over "Inc Delivery", and
      ' its footer uses the same "c2" summary format as Total Price.
      PurchaseOrderLineGrid_Columns.TotalLinePrice = New GridColumn(DS.PurchaseOrderLine_GridList.Fields.TOTALLINEPRICE, ColumnType.SpreadNumericField, "Line Price" & ControlChars.CrLf & "Inc Delivery", 90, PinnedColumnPosition.Right, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Purchasing", ColumnSummaryType.Sum, "c2", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)

      ' Button columns are not bound to a DS field. Their names are literals built from the grid
      ' name and the button name in capitals.
      PurchaseOrderLineGrid_Columns.EditPurchaseOrderLineButton = New GridColumn("PURCHASEORDERLINEGRID_EDITPURCHASEORDERLINEBUTTON", ColumnType.Button, ">>", 28, PinnedColumnPosition.Right, PermissionType.Enabled, True, True, False, False, Nothing, Nothing, Nothing, "Purchasing", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' The delete column differs from the edit column in caption ("X"), width (21 against 28) and
      ' the first Boolean after the permission. Both are pinned right and Enabled under
      ' Purchasing.
      PurchaseOrderLineGrid_Columns.DeleteButton = New GridColumn("PURCHASEORDERLINEGRID_DELETEBUTTON", ColumnType.Button, "X", 21, PinnedColumnPosition.Right, PermissionType.Enabled, False, True, False, False, Nothing, Nothing, Nothing, "Purchasing", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      ' The grid's key field comes from the same DS constant as the PurchaseOrderLineID column
      ' above, so renaming the field in DS moves both together.
      PurchaseOrderLineGrid = New Grid("PurchaseOrderLineGrid", GetType(PurchaseOrderLineGrid_Columns), DS.PurchaseOrderLine_GridList.Fields.PURCHASEORDERLINEID, PermissionType.Enabled, False, False, True, False, False, False, "Purchasing", False, Nothing, Nothing, Nothing, False, False)

      ' The stock allocation grid repeats the six bookkeeping columns with the same arguments as
      ' the order-line grid.
      StockAllocationGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.SpreadField, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      StockAllocationGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.SpreadField, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      StockAllocationGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.SpreadField, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      StockAllocationGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.SpreadField, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' As in every grid here, the error button column is the only bookkeeping column pinned left
      ' with width 21.
      StockAllocationGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.SpreadField, Nothing, 21, PinnedColumnPosition.Left, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      StockAllocationGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.SpreadField, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      ' The four hidden ID columns in this grid come from DS.StockAllocation rather than from a
      ' grid list. None of them is captioned or visible by permission.
      StockAllocationGrid_Columns.JobID = New GridColumn(DS.StockAllocation.Fields.JOBID, ColumnType.SpreadNumericField, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      StockAllocationGrid_Columns.ProductID = New GridColumn(DS.StockAllocation.Fields.PRODUCTID, ColumnType.SpreadNumericField, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      StockAllocationGrid_Columns.PurchaseOrderID = New GridColumn(DS.StockAllocation.Fields.PURCHASEORDERID, ColumnType.SpreadNumericField, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' The grid built below uses this same constant, STOCKALLOCATIONID, as its key.
      StockAllocationGrid_Columns.StockAllocationID = New GridColumn(DS.StockAllocation.Fields.STOCKALLOCATIONID, ColumnType.SpreadNumericField, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      ' A custom format made only of # placeholders has no zero digit, so a job number of 0 shows
      ' as an empty cell. A value such as 4521 shows as 4521, with no grouping.
      StockAllocationGrid_Columns.JobNo = New GridColumn(DS.StockAllocation.Fields.JOBNO, ColumnType.SpreadNumericField, "Job No", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Purchasing", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#################", "d0", Nothing)
      ' The text columns repeat the order-line grid's settings (25, 50, 100 and "Purchasing"), but
      ' there is no Description column and no pinned line number.
      StockAllocationGrid_Columns.ProductTypeName = New GridColumn(DS.StockAllocation.Fields.PRODUCTTYPENAME, ColumnType.SpreadField, "Product Type", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Purchasing", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      StockAllocationGrid_Columns.ProductName = New GridColumn(DS.StockAllocation.Fields.PRODUCTNAME, ColumnType.SpreadField, "Product", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Purchasing", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      StockAllocationGrid_Columns.ProductCode = New GridColumn(DS.StockAllocation.Fields.PRODUCTCODE, ColumnType.SpreadField, "Supplier Code", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Purchasing", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' Product option uses 100 in the same later argument as in the other grids.
      StockAllocationGrid_Columns.ProductOptionName = New GridColumn(DS.StockAllocation.Fields.PRODUCTOPTIONNAME, ColumnType.SpreadField, "Product Option", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 100, Nothing, Nothing, "Purchasing", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' "Status" shows the delivery status name with 20 in the same later argument. It is the
      ' shortest of the text columns that set it.
      StockAllocationGrid_Columns.DeliveryStatusName = New GridColumn(DS.StockAllocation.Fields.DELIVERYSTATUSNAME, ColumnType.SpreadField, "Status", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 20, Nothing, Nothing, "Purchasing", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' The caption reads "Allocated Qty", while the bound field is ITEMQTY, the same field name
      ' used by the order-line and delivery grids.
      StockAllocationGrid_Columns.ItemQty = New GridColumn(DS.StockAllocation.Fields.ITEMQTY, ColumnType.SpreadNumericField, "Allocated Qty", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Purchasing", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)

      ' Compared with the order-line grid, the only argument that changes apart from name, column
      ' type and key is the fifth, False here and True there.
      StockAllocationGrid = New Grid("StockAllocationGrid", GetType(StockAllocationGrid_Columns), DS.StockAllocation.Fields.STOCKALLOCATIONID, PermissionType.Enabled, False, False, False, False, False, False, "Purchasing", False, Nothing, Nothing, Nothing, False, False)

      ' The delivery grid starts with the same six bookkeeping columns, in the same order.
      PurchaseOrderLine_DeliveryGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.SpreadField, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      PurchaseOrderLine_DeliveryGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.SpreadField, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      PurchaseOrderLine_DeliveryGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.SpreadField, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      PurchaseOrderLine_DeliveryGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.SpreadField, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' The left-pinned error button is again the only bookkeeping column with a width.
      PurchaseOrderLine_DeliveryGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.SpreadField, Nothing, 21, PinnedColumnPosition.Left, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      PurchaseOrderLine_DeliveryGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.SpreadField, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      ' This hidden numeric status ID is the only status column in the delivery grid. No status
      ' name column is declared for it.
      PurchaseOrderLine_DeliveryGrid_Columns.DeliveryStatusID = New GridColumn(DS.PurchaseOrderLine_DeliveryList.Fields.DELIVERYSTATUSID, ColumnType.SpreadNumericField, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      PurchaseOrderLine_DeliveryGrid_Columns.PurchaseOrderID = New GridColumn(DS.PurchaseOrderLine_DeliveryList.Fields.PURCHASEORDERID, ColumnType.SpreadNumericField, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' The grid below is keyed on this column's DS constant.
      PurchaseOrderLine_DeliveryGrid_Columns.PurchaseOrderLineID = New GridColumn(DS.PurchaseOrderLine_DeliveryList.Fields.PURCHASEORDERLINEID, ColumnType.SpreadNumericField, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' Hidden, like the TrafficLightID column in the order-line grid, but taken from the
      ' PurchaseOrderLine_DeliveryList fields.
      PurchaseOrderLine_DeliveryGrid_Columns.TrafficLightID = New GridColumn(DS.PurchaseOrderLine_DeliveryList.Fields.TRAFFICLIGHTID, ColumnType.SpreadNumericField, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      ' Unlike in the order-line grid, the line number here is not pinned, and this grid has no
      ' separator columns, so nothing stays fixed while it scrolls.
      PurchaseOrderLine_DeliveryGrid_Columns.PurchaseOrderLineNoText = New GridColumn(DS.PurchaseOrderLine_DeliveryList.Fields.PURCHASEORDERLINENOTEXT, ColumnType.SpreadField, "Line No", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 21, Nothing, Nothing, "Purchasing", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      PurchaseOrderLine_DeliveryGrid_Columns.ProductTypeName = New GridColumn(DS.PurchaseOrderLine_DeliveryList.Fields.PRODUCTTYPENAME, ColumnType.SpreadField, "Product Type", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Purchasing", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' The delivery grid has no Supplier Code or Description column. It goes from product name
      ' straight to product option.
      PurchaseOrderLine_DeliveryGrid_Columns.ProductName = New GridColumn(DS.PurchaseOrderLine_DeliveryList.Fields.PRODUCTNAME, ColumnType.SpreadField, "Product", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Purchasing", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      PurchaseOrderLine_DeliveryGrid_Columns.ProductOptionName = New GridColumn(DS.PurchaseOrderLine_DeliveryList.Fields.PRODUCTOPTIONNAME, ColumnType.SpreadField, "Product Option", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 100, Nothing, Nothing, "Purchasing", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' The grouped format keeps up to three decimals, so 0.125 shows as 0.125 and 0.1234 shows as
      ' 0.123.
      PurchaseOrderLine_DeliveryGrid_Columns.ItemQty = New GridColumn(DS.PurchaseOrderLine_DeliveryList.Fields.ITEMQTY, ColumnType.SpreadNumericField, "Item Qty", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Purchasing", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)
      ' Two-line caption, "Delivered" over "Item Qty". The six quantity columns from here to
      ' Outstanding share width 90, right alignment and the same format pair.
      PurchaseOrderLine_DeliveryGrid_Columns.DeliveryQty = New GridColumn(DS.PurchaseOrderLine_DeliveryList.Fields.DELIVERYQTY, ColumnType.SpreadNumericField, "Delivered" & ControlChars.CrLf & "Item Qty", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Purchasing", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)
      PurchaseOrderLine_DeliveryGrid_Columns.FaultyQty = New GridColumn(DS.PurchaseOrderLine_DeliveryList.Fields.FAULTYQTY, ColumnType.SpreadNumericField, "Faulty" & ControlChars.CrLf & "Item Qty", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Purchasing", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)
      PurchaseOrderLine_DeliveryGrid_Columns.RejectQty = New GridColumn(DS.PurchaseOrderLine_DeliveryList.Fields.REJECTQTY, ColumnType.SpreadNumericField, "Rejected" & ControlChars.CrLf & "Item Qty", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Purchasing", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)
      ' The caption splits as "Non Delivered" over "Item Qty". The bound field is NONDELIVERYQTY.
      PurchaseOrderLine_DeliveryGrid_Columns.NonDeliveryQty = New GridColumn(DS.PurchaseOrderLine_DeliveryList.Fields.NONDELIVERYQTY, ColumnType.SpreadNumericField, "Non Delivered" & ControlChars.CrLf & "Item Qty", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Purchasing", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)
      PurchaseOrderLine_DeliveryGrid_Columns.ReturnQty = New GridColumn(DS.PurchaseOrderLine_DeliveryList.Fields.RETURNQTY, ColumnType.SpreadNumericField, "Returned" & ControlChars.CrLf & "Item Qty", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Purchasing", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)
      ' Outstanding is the last column. This grid ends without button columns and without summed
      ' footers.
      PurchaseOrderLine_DeliveryGrid_Columns.OutstandingQty = New GridColumn(DS.PurchaseOrderLine_DeliveryList.Fields.OUTSTANDINGQTY, ColumnType.SpreadNumericField, "Outstanding" & ControlChars.CrLf & "Item Qty", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Purchasing", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)

      ' This grid is keyed by the order line ID from PurchaseOrderLine_DeliveryList, not by a
      ' delivery ID. No delivery key column is declared for it.
      PurchaseOrderLine_DeliveryGrid = New Grid("PurchaseOrderLine_DeliveryGrid", GetType(PurchaseOrderLine_DeliveryGrid_Columns), DS.PurchaseOrderLine_DeliveryList.Fields.PURCHASEORDERLINEID, PermissionType.Enabled, False, False, True, False, False, False, "Purchasing", False, Nothing, Nothing, Nothing, False, False)

      ' The credit-line grid repeats the same six bookkeeping columns as the other three grids.
      PurchaseOrderCreditLineGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.SpreadField, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      PurchaseOrderCreditLineGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.SpreadField, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      PurchaseOrderCreditLineGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.SpreadField, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      PurchaseOrderCreditLineGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.SpreadField, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' Width 21, pinned left, like the error button column in each other grid.
      PurchaseOrderCreditLineGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.SpreadField, Nothing, 21, PinnedColumnPosition.Left, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      PurchaseOrderCreditLineGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.SpreadField, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      ' This ID column shares its DS constant with the credit grid's key further down.
      PurchaseOrderCreditLineGrid_Columns.PurchaseOrderCreditLineID = New GridColumn(DS.PurchaseOrderCreditLine.Fields.PURCHASEORDERCREDITLINEID, ColumnType.SpreadNumericField, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      PurchaseOrderCreditLineGrid_Columns.PurchaseOrderID = New GridColumn(DS.PurchaseOrderCreditLine.Fields.PURCHASEORDERID, ColumnType.SpreadNumericField, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      ' The credit type name leads the visible columns and uses 25 in the same later argument as
      ' the product type columns elsewhere.
      PurchaseOrderCreditLineGrid_Columns.CreditTypeName = New GridColumn(DS.PurchaseOrderCreditLine.Fields.CREDITTYPENAME, ColumnType.SpreadField, "Credit Type", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Purchasing", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' The caption "Purchase Line" differs from the "Line No" caption the other grids put on the
      ' same PURCHASEORDERLINENOTEXT field.
      PurchaseOrderCreditLineGrid_Columns.PurchaseOrderLineNoText = New GridColumn(DS.PurchaseOrderCreditLine.Fields.PURCHASEORDERLINENOTEXT, ColumnType.SpreadField, "Purchase Line", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 21, Nothing, Nothing, "Purchasing", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' This column uses 87 in the later argument, a value not used by any other text column here.
      PurchaseOrderCreditLineGrid_Columns.OrderLineSummary = New GridColumn(DS.PurchaseOrderCreditLine.Fields.ORDERLINESUMMARY, ColumnType.SpreadField, "Line Summary", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 87, Nothing, Nothing, "Purchasing", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' "n0" rounds the shown quantity to a whole number, e.g. 3.6 shows as 4. The width is 60,
      ' narrower than the 90 used by quantity columns elsewhere.
      PurchaseOrderCreditLineGrid_Columns.CreditItemQty = New GridColumn(DS.PurchaseOrderCreditLine.Fields.CREDITITEMQTY, ColumnType.SpreadNumericField, "Credit" & ControlChars.CrLf & "Qty (Items)", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Purchasing", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)

      ' The per-item credit uses "c2" for both formats, like the price columns in the order-line
      ' grid.
      PurchaseOrderCreditLineGrid_Columns.CreditItemPrice = New GridColumn(DS.PurchaseOrderCreditLine.Fields.CREDITITEMPRICE, ColumnType.SpreadNumericField, "Item Credit", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Purchasing", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)

      ' Only the line credit gets a footer total. Item credit and quantity are not summed.
      PurchaseOrderCreditLineGrid_Columns.CreditLinePrice = New GridColumn(DS.PurchaseOrderCreditLine.Fields.CREDITLINEPRICE, ColumnType.SpreadNumericField, "Line Credit", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Purchasing", ColumnSummaryType.Sum, "c2", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)

      ' Notes uses 103 in the later argument, the same value as the Description column in the
      ' order-line grid.
      PurchaseOrderCreditLineGrid_Columns.ShortNotes = New GridColumn(DS.PurchaseOrderCreditLine.Fields.SHORTNOTES, ColumnType.SpreadField, "Notes", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 103, Nothing, Nothing, "Purchasing", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      ' Credit lines get an edit button but, unlike order lines, no delete column.
      PurchaseOrderCreditLineGrid_Columns.EditPurchaseOrderCreditLineButton = New GridColumn("PURCHASEORDERCREDITLINEGRID_EDITPURCHASEORDERCREDITLINEBUTTON", ColumnType.Button, ">>", 28, PinnedColumnPosition.Right, PermissionType.Enabled, True, True, False, False, Nothing, Nothing, Nothing, "Purchasing", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      ' This grid uses the same Boolean pattern as the stock allocation grid (the fifth argument
      ' False), while the order-line and delivery grids pass True there.
      PurchaseOrderCreditLineGrid = New Grid("PurchaseOrderCreditLineGrid", GetType(PurchaseOrderCreditLineGrid_Columns), DS.PurchaseOrderCreditLine.Fields.PURCHASEORDERCREDITLINEID, PermissionType.Enabled, False, False, False, False, False, False, "Purchasing", False, Nothing, Nothing, Nothing, False, False)

      ' The string "Main" must equal MainTab.Name. Renaming either one alone leaves the strip
      ' naming a tab that no tab carries. The list also sets the tab order, and a tab built above
      ' but left out of this list never becomes part of the strip.
      Me.Tabs = New TabStrip(New List(Of Tab)({MainTab, PurchaseOrderLineTab, StockAllocationTab, PurchaseOrderLine_DeliveryTab, PurchaseOrderCreditLineTab, ReportTab}), "Main")

      ' Tabs must already exist and _cfg must already hold the constructor argument before this
      ' call, so it stays last in the constructor, after the assignment to _cfg near the top.
      Me.Tabs.UseCustomKeyHandlers(_cfg)

    End Sub

#End Region
  End Class
End Namespace
