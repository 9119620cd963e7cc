' Moves purchase order data between the data layer and the delivery dialog. RefreshControls clears
' the fields when the screen is not initialised, then takes the order ID from the spawn
' parameters. It loads the single order row into SCREENDATA.CacheItem and copies the location,
' number, supplier and display text into Fields. Main_Save sends those values to the delivery
' procedure and stores the ID it returns. IsDirty is cleared after each load and each successful
' save, and Configuration.Refresh reads it to decide whether to reload.
Imports ZALRONOR.Common
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Silos
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Structures
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings

Namespace PurchaseOrder_Delivery.Editor

	''' <summary>
	''' Holds all DataBinding logic.
	''' </summary>
	Public Class DataBinder
		#Region "Declarations"

		Private ReadOnly _cfg As Configuration

		#End Region

		#Region "Properties"

		Public Property IsDirty As Boolean = False

		#End Region

		#Region "Constructor"

		Public Sub New(ByVal configuration As Configuration)
			_cfg = configuration
			IsDirty = False
		End Sub

		#End Region

		#Region "Methods"

		''' <summary>
		''' Gets the CacheItem from the Data Access Layer and stores it in the SCREENDATA.CacheItem object.
		''' </summary>
		Private Sub LoadScreenData()
			With _cfg.Fields
				' With no ID the cache is cleared. A failed fetch, or one that does not return
				' exactly one row, throws a ScreenDataException, which Configuration.Refresh turns
				' into an abort-and-close.
				If .PurchaseOrderID.HasValue Then
					Dim cacheItem As CacheItem = RENNONOR.DataLayer.PurchaseOrder.Get(.PurchaseOrderID)
					If Not cacheItem.Success Then _
						Throw New ScreenDataException(cacheItem)
					If Not cacheItem.IsSingleRow Then _
						Throw New ScreenDataException(cacheItem, True)
					SCREENDATA.CacheItem = cacheItem
				Else
					SCREENDATA.CacheItem = Nothing
				End If
			End With
		End Sub

		Public Sub RefreshControls()
			With _cfg.Fields
				' Field writes happen with suppression on. The Finally block turns it off even
				' when LoadScreenData throws or the method exits early.
				WFSV.IsSuppressEvents = True
				Try

				If Not _cfg.IsInitialised Then
					.DeliveryLocationID = Nothing
					.PurchaseOrderID = Nothing
					.PurchaseOrderNo = Nothing
					.SupplierID = Nothing
					.PurchaseOrderNoTextTextBox.Value = Nothing
					.SupplierNameTextBox.Value = Nothing
					.PurchaseOrderID = _cfg.SpawnParameters.PurchaseOrderID
				End If

				LoadScreenData()
				' An early exit here still runs the Finally block, but it skips the IsDirty reset.
				If _cfg.IsAbortAndClose Then
					Exit Sub
				End If

				' Each value is read only when an ID is present, because the cache is Nothing
				' otherwise.
				If .PurchaseOrderID.HasValue Then .DeliveryLocationID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(ZALRONOR.Common.DAL.Silos.PurchaseOrder.Fields.DELIVERYLOCATIONID)
				If .PurchaseOrderID.HasValue Then .PurchaseOrderNo = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(ZALRONOR.Common.DAL.Silos.PurchaseOrder.Fields.PURCHASEORDERNO)
				If .PurchaseOrderID.HasValue Then .SupplierID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(ZALRONOR.Common.DAL.Silos.PurchaseOrder.Fields.SUPPLIERID)
				If .PurchaseOrderID.HasValue Then .PurchaseOrderNoTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(ZALRONOR.Common.DAL.Silos.PurchaseOrder.Fields.PURCHASEORDERNOTEXT)
				If .PurchaseOrderID.HasValue Then .SupplierNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(ZALRONOR.Common.DAL.Silos.PurchaseOrder.Fields.SUPPLIERNAME)

				Finally
				WFSV.IsSuppressEvents = False
				End Try
				Me.IsDirty = False
			End With
		End Sub

		Public Sub SetControlInitialValues()
		End Sub

		Public Function Main_PreSave() As Boolean
			With _cfg.Fields
				Dim messageBoxText As New List(Of String)
				If messageBoxText.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(ControlChars.NewLine, messageBoxText))
				' The save goes ahead only when no messages have been collected.
				Return (messageBoxText.Count = 0)
			End With
		End Function

		Public Function Main_Save() As Boolean
			With _cfg.Fields
				' The delivery procedure receives the location, order ID, order number and
				' supplier. Every other argument is passed as Nothing.
				Dim result As ProcResult = RENNONOR.DataLayer.Movement_PurchaseStockDelivery.Execute(Nothing, .DeliveryLocationID, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, .PurchaseOrderID, Nothing, .PurchaseOrderNo, Nothing, .SupplierID)
				If result.Success Then
					' The returned value replaces the order ID. MainSaveButton_Click then copies
					' it into the spawn parameters for the reload.
					.PurchaseOrderID = result.ReturnValue
					Me.IsDirty = False
				Else
					If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
					MessageBoxHelper.ShowOK(result.UserErrorMessage)
				End If
				' This flag is recorded after both successful and failed calls.
				_cfg.HasRowVersionValidation = result.HasRowVersionValidation
				Return result.Success
			End With
		End Function

		#End Region

	End Class

End Namespace
