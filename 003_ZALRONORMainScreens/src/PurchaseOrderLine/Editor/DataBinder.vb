' Binds a purchase order line editor's fields and controls to the data layer. RefreshControls
' calls LoadScreenData to put the saved row into the shared SCREENDATA cache, then copies each
' column into _cfg.Fields. For a new line it instead seeds defaults from the spawn parameters and
' from the parent purchase order. The combo boxes are filled in dependency order: product types,
' then supplier products for the chosen type and supplier, then product options for the chosen
' supplier product. Main_PreSave range-checks values before Main_Save writes the line and keeps
' the returned ID, and Delete removes the line by that ID.
Imports ZALRONOR.Common.DAL
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Silos
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Structures
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Controls.ListViews
Imports RalnoRo.WinForms.Controls.TreeViews
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings

Namespace PurchaseOrderLine.Editor

	''' <summary>
	''' Holds no screen values itself; every value is read from or written to the Configuration's
	''' Fields.
	''' </summary>
	Public Class DataBinder

#Region " Private Fields "

		''' <summary>
		''' Supplies the fields, spawn parameters, custom methods and flags that every method here
		''' reads or sets.
		''' </summary>
		Private ReadOnly _cfg As Configuration

#End Region

#Region " Public Properties "

		''' <summary>
		''' Set False on construction, after a refresh that reaches its end and after a successful
		''' save; nothing in this class sets it True.
		''' </summary>
		Public Property IsDirty As Boolean = False

#End Region

#Region " Construction "

		Public Sub New(configuration As Configuration)

			Me._cfg = configuration
			Me.IsDirty = False

		End Sub

#End Region

#Region " Private Methods "

		''' <summary>
		''' With a line ID, requires a successful result holding exactly one row and throws
		''' ScreenDataException otherwise, passing True only for the row-count case. Without an ID
		''' the cache item is cleared, which is why every later read of CacheItem is guarded by the
		''' ID check.
		''' </summary>
		Private Sub LoadScreenData()
			With _cfg.Fields
				If .PurchaseOrderLineID.HasValue Then
					Dim scData = RENNONOR.DataLayer.PurchaseOrderLine.Get(.PurchaseOrderLineID)
					If Not scData.Success Then
						Throw New ScreenDataException(scData, False)
					ElseIf Not scData.IsSingleRow Then
						Throw New ScreenDataException(scData, True)
					End If
					SCREENDATA.CacheItem = scData
				Else
					SCREENDATA.CacheItem = Nothing
				End If

			End With

		End Sub

#End Region

#Region " Public Methods "

		Public Sub RefreshControls()

			With _cfg.Fields

				' Events are suppressed while values are pushed into controls; the Finally turns
				' them back on even if a ScreenDataException escapes.
				WFSV.IsSuppressEvents = True
				Try

				' On first load every field and control is blanked and the line ID comes from the
				' spawn parameters. On later refreshes unsaved-line values are kept, and only
				' cached row values overwrite them.
				If Not _cfg.IsInitialised Then

					.BatchSize = Nothing
					.Notes = Nothing
					.PurchaseOrderID = Nothing
					.PurchaseOrderLineID = Nothing
					.SubtitleText = Nothing
					.SupplierID = Nothing
					.BatchPriceTextBox.Value = Nothing
					.BatchQtyTextBox.Value = Nothing
					.ItemQtyTextBox.Value = Nothing
					.LinePriceTextBox.Value = Nothing
					.ProductTypeIDComboBox.SelectedValue = Nothing
					.PurchaseOrderLineNoTextTextBox.Value = Nothing
					.IsCancelled = False
					.IsConfirmed = False
					.IsPending = False
					.SupplierProductIDComboBox.SelectedValue = Nothing
					.ProductOptionIDComboBox.SelectedValue = Nothing

					.PurchaseOrderLineID = _cfg.SpawnParameters.PurchaseOrderLineID

				End If

				' Screen data
				LoadScreenData()

				' Returning here still runs the Finally but skips the IsDirty reset at the end.
				If _cfg.IsAbortAndClose Then
					Return
				End If

				' Values
				If .PurchaseOrderLineID.HasValue Then .BatchSize = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.PurchaseOrderLine.Fields.BATCHSIZE, True)
				If .PurchaseOrderLineID.HasValue Then .Notes = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.PurchaseOrderLine.Fields.NOTES, True)
				' The parent order and supplier come from the row for an existing line, otherwise
				' from the spawn parameters on first load only; for example, a new line opened for
				' order 42 gets PurchaseOrderID 42.
				If .PurchaseOrderLineID.HasValue Then
					.PurchaseOrderID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.PurchaseOrderLine.Fields.PURCHASEORDERID, True)
				ElseIf Not _cfg.IsInitialised Then
					.PurchaseOrderID = _cfg.SpawnParameters.PurchaseOrderID
				End If
				If .PurchaseOrderLineID.HasValue Then .SubtitleText = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.PurchaseOrderLine.Fields.SUBTITLETEXT, True)
				If .PurchaseOrderLineID.HasValue Then
					.SupplierID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.PurchaseOrderLine.Fields.SUPPLIERID, True)
				ElseIf Not _cfg.IsInitialised Then
					.SupplierID = _cfg.SpawnParameters.SupplierID
				End If
				If .PurchaseOrderLineID.HasValue Then .BatchPriceTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.PurchaseOrderLine.Fields.BATCHPRICE, True)
				' For a new line whose price box already holds a value, the custom UpdateControls
				' method is run for that box, because events are suppressed; any user error is
				' shown but loading continues.
				If Not .PurchaseOrderLineID.HasValue AndAlso
				   .BatchPriceTextBox.Value IsNot Nothing Then
					_cfg.CustomMethodResult = _cfg.CustomMethods.UpdateControls(.BatchPriceTextBox, Nothing)
					If _cfg.CustomMethodResult.HasUserErrorMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserErrorMessage, False)
				End If
				If .PurchaseOrderLineID.HasValue Then .BatchQtyTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.PurchaseOrderLine.Fields.BATCHQTY, True)
				' A new line defaults to 1 batch, 0 items and a line price of 0 on first load; on
				' a refresh these are left as they are.
				If Not .PurchaseOrderLineID.HasValue Then
					If Not _cfg.IsInitialised Then .BatchQtyTextBox.Value = 1
				End If
				If Not .PurchaseOrderLineID.HasValue AndAlso
				   .BatchQtyTextBox.Value IsNot Nothing Then
					_cfg.CustomMethodResult = _cfg.CustomMethods.UpdateControls(.BatchQtyTextBox, Nothing)
					If _cfg.CustomMethodResult.HasUserErrorMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserErrorMessage, False)
				End If
				If .PurchaseOrderLineID.HasValue Then .ItemQtyTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.PurchaseOrderLine.Fields.ITEMQTY, True)
				If Not .PurchaseOrderLineID.HasValue Then
					If Not _cfg.IsInitialised Then .ItemQtyTextBox.Value = 0
				End If
				If .PurchaseOrderLineID.HasValue Then .LinePriceTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.PurchaseOrderLine.Fields.LINEPRICE, True)
				If Not .PurchaseOrderLineID.HasValue Then
					If Not _cfg.IsInitialised Then .LinePriceTextBox.Value = 0
				End If

				' Data for Product Type ComboBox
				SCREENDATA.ProductTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.ProductType.Get((Not .PurchaseOrderLineID.HasValue), True)
				' A failed product type fetch aborts the refresh; the first argument to Get is
				' True only for a new line.
				If Not SCREENDATA.ProductTypeIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.ProductTypeIDComboBox_CACHEITEM, False)
				' The combo must be filled before a saved product type can be selected in it.
				.ProductTypeIDComboBox.Initialize(SCREENDATA.ProductTypeIDComboBox_CACHEITEM.Data, Silos.ProductType.Fields.PRODUCTTYPEID, _
				 Silos.ProductType.Fields.PRODUCTTYPENAME)
				If .PurchaseOrderLineID.HasValue Then .ProductTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.PurchaseOrderLine.Fields.PRODUCTTYPEID, True)

				If .PurchaseOrderLineID.HasValue Then .PurchaseOrderLineNoTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.PurchaseOrderLine.Fields.PURCHASEORDERLINENOTEXT, True)
				If .PurchaseOrderLineID.HasValue Then .IsCancelled = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.PurchaseOrderLine.Fields.ISCANCELLED, True)
				' A new line copies its cancelled, confirmed and pending flags from the parent
				' order, fetching the order once per flag. With no order ID the flags keep their
				' current values, which are False after the first-load reset.
				If Not .PurchaseOrderLineID.HasValue Then
					If .PurchaseOrderID.HasValue Then
						.IsCancelled = CType(RENNONOR.DataLayer.PurchaseOrder.Get(.PurchaseOrderID), CacheItem).GetSingleValue(Of Boolean)(Silos.PurchaseOrder.Fields.ISCANCELLED, True)
					End If
				End If
				If .PurchaseOrderLineID.HasValue Then .IsConfirmed = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.PurchaseOrderLine.Fields.ISCONFIRMED, True)
				If Not .PurchaseOrderLineID.HasValue Then
					If .PurchaseOrderID.HasValue Then
						.IsConfirmed = CType(RENNONOR.DataLayer.PurchaseOrder.Get(.PurchaseOrderID), CacheItem).GetSingleValue(Of Boolean)(Silos.PurchaseOrder.Fields.ISCONFIRMED, True)
					End If
				End If
				If .PurchaseOrderLineID.HasValue Then .IsPending = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.PurchaseOrderLine.Fields.ISPENDING, True)
				If Not .PurchaseOrderLineID.HasValue Then
					If .PurchaseOrderID.HasValue Then
						.IsPending = CType(RENNONOR.DataLayer.PurchaseOrder.Get(.PurchaseOrderID), CacheItem).GetSingleValue(Of Boolean)(Silos.PurchaseOrder.Fields.ISPENDING, True)
					End If
				End If

				' Data for Supplier Product ComboBox
				If .ProductTypeIDComboBox.SelectedValue.HasValue And
				   .SupplierID.HasValue Then
					' Supplier products need both a product type and a supplier. Without either,
					' the combo's dependency permission is denied and its list is not reloaded.
					.SupplierProductIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Allow
					SCREENDATA.SupplierProductIDComboBox_CACHEITEM = RENNONOR.DataLayer.SupplierProduct_SimpleList.Get((Not .PurchaseOrderLineID.HasValue), .ProductTypeIDComboBox.SelectedValue, .SupplierID)
					If Not SCREENDATA.SupplierProductIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.SupplierProductIDComboBox_CACHEITEM, False)
					.SupplierProductIDComboBox.Initialize(SCREENDATA.SupplierProductIDComboBox_CACHEITEM.Data, Silos.SupplierProduct_SimpleList.Fields.SUPPLIERPRODUCTID, _
					 Silos.SupplierProduct_SimpleList.Fields.SUPPLIERPRODUCTNAME)
				Else
					.SupplierProductIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Deny
				End If
				If .PurchaseOrderLineID.HasValue Then .SupplierProductIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.PurchaseOrderLine.Fields.SUPPLIERPRODUCTID, True)
				' For a new line with a supplier product already selected, UpdateControls is run
				' for that combo as if it had just been chosen.
				If Not .PurchaseOrderLineID.HasValue Then
					If .SupplierProductIDComboBox.SelectedValue IsNot Nothing Then
						_cfg.CustomMethodResult = _cfg.CustomMethods.UpdateControls(.SupplierProductIDComboBox, Nothing)
						If _cfg.CustomMethodResult.HasUserErrorMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserErrorMessage, False)
					End If
				End If

				' Data for Product Option ComboBox
				If .SupplierProductIDComboBox.SelectedValue.HasValue Then
					' Options depend only on the selected supplier product; the two filters before
					' it are passed as Nothing.
					.ProductOptionIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Allow
					SCREENDATA.ProductOptionIDComboBox_CACHEITEM = RENNONOR.DataLayer.ProductOption.Get((Not .PurchaseOrderLineID.HasValue), Nothing, Nothing, .SupplierProductIDComboBox.SelectedValue)
					If Not SCREENDATA.ProductOptionIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.ProductOptionIDComboBox_CACHEITEM, False)
					.ProductOptionIDComboBox.Initialize(SCREENDATA.ProductOptionIDComboBox_CACHEITEM.Data, Silos.ProductOption.Fields.PRODUCTOPTIONID, _
					 Silos.ProductOption.Fields.PRODUCTOPTIONNAME)
				Else
					.ProductOptionIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Deny
				End If
				If .PurchaseOrderLineID.HasValue Then .ProductOptionIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.PurchaseOrderLine.Fields.PRODUCTOPTIONID, True)

				Finally
				' Restored whether the load finished, returned early or threw.
				WFSV.IsSuppressEvents = False
				End Try
				' Reached only when the load completes without an early return or an exception.
				IsDirty = False

			End With

		End Sub

		''' <summary>
		''' Has an empty body; all initial values are set inside RefreshControls.
		''' </summary>
		Public Sub SetControlInitialValues()


		End Sub

		''' <summary>
		''' Returns the subtitle loaded from the row, which is Nothing for a new line after the
		''' first-load reset.
		''' </summary>
		Public Function GetScreenSubTitle() As String

			Return _cfg.Fields.SubtitleText

		End Function

		''' <summary>
		''' Adds one message per out-of-range value and skips empty boxes. It shows all messages in
		''' one dialog joined by new lines and returns True only if there are none. For example,
		''' with a minimum of 1, a batch quantity of 0 adds one line and blocks the save. Item
		''' quantity and line price are checked only against their minimums.
		''' </summary>
		Public Function Main_PreSave() As Boolean

			Dim warnings As New List(Of String)

			With _cfg.Fields

				' Prompt the User to Correct
				If .BatchPriceTextBox.Value IsNot Nothing AndAlso .BatchPriceTextBox.Value < .BatchPriceTextBox.MinValue Then
					warnings.Add(String.Format("* Batch Price is less than the minimum value ({0})", .BatchPriceTextBox.MinValue))
				End If
				If .BatchPriceTextBox.Value IsNot Nothing AndAlso .BatchPriceTextBox.Value > .BatchPriceTextBox.MaxValue Then
					warnings.Add(String.Format("* Batch Price is greater than the maximum value ({0})", .BatchPriceTextBox.MaxValue))
				End If
				If .BatchQtyTextBox.Value IsNot Nothing AndAlso .BatchQtyTextBox.Value < .BatchQtyTextBox.MinValue Then
					warnings.Add(String.Format("* Quantity (Batches) is less than the minimum value ({0})", .BatchQtyTextBox.MinValue))
				End If
				If .BatchQtyTextBox.Value IsNot Nothing AndAlso .BatchQtyTextBox.Value > .BatchQtyTextBox.MaxValue Then
					warnings.Add(String.Format("* Quantity (Batches) is greater than the maximum value ({0})", .BatchQtyTextBox.MaxValue))
				End If
				If .ItemQtyTextBox.Value IsNot Nothing AndAlso .ItemQtyTextBox.Value < .ItemQtyTextBox.MinValue Then
					warnings.Add(String.Format("* Item Quantity is less than the minimum value ({0})", .ItemQtyTextBox.MinValue))
				End If
				If .LinePriceTextBox.Value IsNot Nothing AndAlso .LinePriceTextBox.Value < .LinePriceTextBox.MinValue Then
					warnings.Add(String.Format("* Total Price is less than the minimum value ({0})", .LinePriceTextBox.MinValue))
				End If

			End With

			' Show warning(s) if necessary
			If warnings.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbNewLine, warnings), False)

			Return warnings.Count = 0

		End Function

		Public Function Main_Save() As Boolean


			With _cfg.Fields

				' Item quantity, line price, product type and the status flags are not among the
				' values sent; a Nothing line ID is passed through as-is.
				Dim ar = RENNONOR.DataLayer.PurchaseOrderLine.Save(.BatchPriceTextBox.Value, .BatchQtyTextBox.Value, .BatchSize, .Notes, .ProductOptionIDComboBox.SelectedValue, .PurchaseOrderID, .PurchaseOrderLineID, .SupplierProductIDComboBox.SelectedValue)

				If ar.Success Then

					' Storing the returned value as the line ID makes a newly saved line behave as
					' an existing one on the next refresh or delete.
					.PurchaseOrderLineID = ar.ReturnValue
					Me.IsDirty = False

				Else

					' Only non-validation failures are logged, but every failure shows its user
					' message.
					If ar.IsNotValidation Then MainForm.LogScreenProcResultError(ar, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\PurchaseOrderLine\PurchaseOrderLine.Editor\DataBinder.vb", "Main_Save")
					MessageBoxHelper.ShowOK(ar.UserErrorMessage, False)

				End If

				' Copied from the result on success and on failure alike.
				_cfg.HasRowVersionValidation = ar.HasRowVersionValidation

				Return ar.Success

			End With

		End Function

		''' <summary>
		''' Deletes by the current line ID. On failure it logs non-validation errors, shows the user
		''' message and returns False, leaving the fields unchanged.
		''' </summary>
		Public Function Delete() As Boolean

			Dim ar = RENNONOR.DataLayer.PurchaseOrderLine.Delete(_cfg.Fields.PurchaseOrderLineID)

			If ar.Success Then
				Return True
			Else
				If ar.IsNotValidation Then MainForm.LogScreenProcResultError(ar, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\PurchaseOrderLine\PurchaseOrderLine.Editor\DataBinder.vb", "Delete")
				MessageBoxHelper.ShowOK(ar.UserErrorMessage, False)
				Return False
			End If

		End Function

#End Region

	End Class

End Namespace
