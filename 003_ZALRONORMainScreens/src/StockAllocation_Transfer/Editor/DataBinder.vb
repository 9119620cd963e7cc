' Loads one available stock allocation row into the screen, checks the transfer quantity and
' submits the transfer. RefreshControls clears the fields on first load and takes the row id from
' the spawn parameters. It then has LoadScreenData fetch that row into SCREENDATA.CacheItem and
' copies each value from the cached row into the plain fields and the controls. The target-job
' list is built from the product and option read from that row, so it can only be filled after the
' row is loaded. Main_Save sends the quantity, source job, purchase order line and chosen target
' job, and on success keeps the returned id as the new RowID.
Imports ZALRONOR.Common
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Structures
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings

Namespace StockAllocation_Transfer.Editor

	Public Class DataBinder

		''' <summary>
		''' Cleared by the constructor, by a completed refresh and by a successful save; nothing in
		''' this class sets it to True.
		''' </summary>
		Public Property IsDirty As Boolean = False

		Private ReadOnly _cfg As Configuration

		Public Sub New(configuration As Configuration)

			_cfg = configuration
			IsDirty = False

		End Sub

		''' <summary>
		''' Throws ScreenDataException when the fetch fails (second argument False) or does not
		''' return exactly one row (True). Without a RowID it clears the cached row, which is why
		''' every later read is guarded by RowID.
		''' </summary>
		Private Sub LoadScreenData()

			With _cfg.Fields

				If .RowID.HasValue Then
					Dim ci = RENNONOR.DataLayer.StockAllocation_Available.Get(.RowID)
					If ci.Success = False Then Throw New ScreenDataException(ci, False)
					If ci.IsSingleRow = False Then Throw New ScreenDataException(ci, True)
					SCREENDATA.CacheItem = ci
				Else
					SCREENDATA.CacheItem = Nothing
				End If

			End With

		End Sub

		Public Sub RefreshControls()

			With _cfg.Fields

				' Events stay suppressed while values are written so change handlers don't fire
				' during the load. The Finally switches them back on.
				WFSV.IsSuppressEvents = True
				Try

				' On first load only, old ids and control values are wiped; RowID is then taken
				' from the spawn parameters and may stay Nothing.
				If Not _cfg.IsInitialised Then
					.JobID = Nothing
					.ProductID = Nothing
					.ProductOptionFullName = Nothing
					.ProductOptionID = Nothing
					.PurchaseOrderLineID = Nothing
					.RowID = Nothing

					.ItemQtyTextBox.Value = Nothing
					.JobFullNameTextBox.Value = Nothing
					.PurchaseOrderLineNoTextTextBox.Value = Nothing
					.ToJobIDComboBox.SelectedValue = Nothing

					.RowID = _cfg.SpawnParameters.RowID
				End If

				LoadScreenData()

				' An abort returns before any value is read; the Finally still turns events back
				' on, and IsDirty is left as it was.
				If _cfg.IsAbortAndClose Then
					Return
				End If

				If .RowID IsNot Nothing Then .JobID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.StockAllocation_Available.Fields.JOBID, True)
				If .RowID IsNot Nothing Then .ProductID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.StockAllocation_Available.Fields.PRODUCTID, True)
				If .RowID IsNot Nothing Then .ProductOptionFullName = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.StockAllocation_Available.Fields.PRODUCTOPTIONFULLNAME, True)
				If .RowID IsNot Nothing Then .ProductOptionID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.StockAllocation_Available.Fields.PRODUCTOPTIONID, True)
				If .RowID IsNot Nothing Then .PurchaseOrderLineID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.StockAllocation_Available.Fields.PURCHASEORDERLINEID, True)

				If .RowID IsNot Nothing Then .ItemQtyTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(DAL.Silos.StockAllocation_Available.Fields.ITEMQTY, True)
				If .RowID IsNot Nothing Then .JobFullNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.StockAllocation_Available.Fields.JOBFULLNAME, True)
				If .RowID IsNot Nothing Then .PurchaseOrderLineNoTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.StockAllocation_Available.Fields.PURCHASEORDERLINENOTEXT, True)

				' For example, a row with ProductID 5 makes the combo required and fills it with
				' the jobs returned for product 5 and its option, using JOBID as the value and
				' JOBTEXT as the text. With no product the combo is disabled and left unfilled.
				If .ProductID IsNot Nothing Then
					.ToJobIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Required
					SCREENDATA.ToJobIDComboBox_CACHEITEM = RENNONOR.DataLayer.JobProduct_Required.Get(.ProductID, .ProductOptionID)
					If SCREENDATA.ToJobIDComboBox_CACHEITEM.Success = False Then Throw New ScreenDataException(SCREENDATA.ToJobIDComboBox_CACHEITEM, False)
					.ToJobIDComboBox.Initialize(SCREENDATA.ToJobIDComboBox_CACHEITEM.Data, DAL.Silos.JobProduct_Required.Fields.JOBID, DAL.Silos.JobProduct_Required.Fields.JOBTEXT)
				Else
					.ToJobIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Disabled
				End If

				If .RowID IsNot Nothing Then .ToJobIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.StockAllocation_Available.Fields.TOJOBID, True)

				Finally
				WFSV.IsSuppressEvents = False
				End Try

				IsDirty = False

			End With

		End Sub

		Public Sub SetControlInitialValues()
		End Sub

		Public Function GetScreenSubTitle() As String
			Return _cfg.Fields.ProductOptionFullName
		End Function

		''' <summary>
		''' An empty quantity passes. For example, a Value of -3 against MinValue 0 adds "* Transfer
		''' Qty is less than the minimum value (0)". All messages are shown together in one box, one
		''' per line, and the result is True only when there were none.
		''' </summary>
		Public Function Main_PreSave() As Boolean

			Dim validationMessages As New List(Of String)

			With _cfg.Fields

				If .ItemQtyTextBox.Value IsNot Nothing AndAlso .ItemQtyTextBox.Value < .ItemQtyTextBox.MinValue Then validationMessages.Add($"* Transfer Qty is less than the minimum value ({ .ItemQtyTextBox.MinValue})")
				If .ItemQtyTextBox.Value IsNot Nothing AndAlso .ItemQtyTextBox.Value > .ItemQtyTextBox.MaxValue Then validationMessages.Add($"* Transfer Qty is greater than the maximum value ({ .ItemQtyTextBox.MaxValue})")

				If validationMessages.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(ControlChars.NewLine, validationMessages), False)

				Return validationMessages.Count = 0

			End With

		End Function

		Public Function Main_Save() As Boolean

			With _cfg.Fields

				Dim r = RENNONOR.DataLayer.StockAllocation_Transfer.Execute(.ItemQtyTextBox.Value, .JobID, .PurchaseOrderLineID, .ToJobIDComboBox.SelectedValue)
				If r.Success Then
					.RowID = r.ReturnValue
					IsDirty = False
				Else
					' Only non-validation failures are logged; the user message is shown either
					' way, and HasRowVersionValidation is copied whether or not the save worked.
					If r.IsNotValidation Then MainForm.LogScreenProcResultError(r)
					MessageBoxHelper.ShowOK(r.UserErrorMessage, False)
				End If
				_cfg.HasRowVersionValidation = r.HasRowVersionValidation
				Return r.Success

			End With

		End Function

	End Class

End Namespace
