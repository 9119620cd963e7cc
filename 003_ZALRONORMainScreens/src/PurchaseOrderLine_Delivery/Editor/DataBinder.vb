' Moves one purchase order line's delivery data between the data layer and the editor fields, and
' sends the confirmed delivery back as a stock delivery movement. RefreshControls fetches the line
' into SCREENDATA.CacheItem through LoadScreenData, copies its columns into hidden ID fields and
' visible boxes, and fills the stock location combo. On the first load it also clears everything
' and takes the line ID from SpawnParameters. Main_PreSave checks quantity ranges, and Main_Save
' executes the movement and replaces the line ID with the returned value.
#If Not QuoteApp Then

Imports ZALRONOR.Common
Imports ZALRONOR.Common.DAL
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Structures
Imports ZALRONOR.Main.Common
Imports ZALRONOR.Main.Screens.Prompts.ConfirmDelete
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports System
Imports System.Collections.Generic
Imports System.Linq


Namespace PurchaseOrderLine_Delivery.Editor


Public Class DataBinder

    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' True marks unsaved edits, and Configuration.Refresh reloads while it is set. This class
    ''' clears it after a completed load and after a successful save.
    ''' </summary>
    Public Property IsDirty As Boolean = False

    Public Sub New(ByVal configuration As Configuration)
        _cfg = configuration
        Me.IsDirty = False
    End Sub

    #Region "Refresh"
    ''' <summary>
    ''' With no line ID the cache is cleared instead of fetched. A failed fetch, or one that returns
    ''' anything other than exactly one row, throws ScreenDataException to the caller.
    ''' </summary>
    Private Sub LoadScreenData()
        With _cfg.Fields
            If .PurchaseOrderLineID.HasValue Then
                Dim ci As CacheItem = RENNONOR.DataLayer.PurchaseOrderLine_Delivery.Get(.PurchaseOrderLineID)
                If Not ci.Success Then Throw New ScreenDataException(ci)
                If Not ci.IsSingleRow Then Throw New ScreenDataException(ci, True)

                SCREENDATA.CacheItem = ci
            Else
                SCREENDATA.CacheItem = Nothing
            End If
        End With
    End Sub

    ''' <exception cref="ScreenDataException">
    ''' ScreenDataException.
    ''' </exception>
    Public Sub RefreshControls()

        With _cfg.Fields
            ' Event suppression covers the whole load.
            WFSV.IsSuppressEvents = True
            Try

            ' Only on the first load: every field and box is blanked so nothing survives from an
            ' earlier record.
            If Not _cfg.IsInitialised Then
                _cfg.Fields.DeliveryLocationID = Nothing
                _cfg.Fields.ProductID = Nothing
                _cfg.Fields.PurchaseOrderID = Nothing
                _cfg.Fields.PurchaseOrderLineID = Nothing
                _cfg.Fields.PurchaseOrderNo = Nothing
                _cfg.Fields.SupplierID = Nothing
                _cfg.Fields.DeliveryFromDate = Nothing
                _cfg.Fields.DeliveryToDate = Nothing
                _cfg.Fields.DeliveryQtyTextBox.Value = Nothing
                _cfg.Fields.DeliveryStockLocationIDComboBox.SelectedValue = Nothing
                _cfg.Fields.ItemQtyTextBox.Value = Nothing
                _cfg.Fields.NotesTextBox.Value = Nothing
                _cfg.Fields.OutstandingQtyTextBox.Value = Nothing
                _cfg.Fields.ProductNameTextBox.Value = Nothing
                _cfg.Fields.ProductOptionNameTextBox.Value = Nothing
                _cfg.Fields.PurchaseOrderLineNoTextTextBox.Value = Nothing
                _cfg.Fields.SupplierNameTextBox.Value = Nothing
                _cfg.Fields.FaultyQtyTextBox.Value = Nothing
                _cfg.Fields.NonDeliveryQtyTextBox.Value = Nothing
                _cfg.Fields.RejectQtyTextBox.Value = Nothing

                ' Later refreshes skip this and keep the current ID, which Main_Save may have
                ' replaced with the value the movement returned.
                _cfg.Fields.PurchaseOrderLineID = _cfg.SpawnParameters.PurchaseOrderLineID
            End If

            LoadScreenData()
            ' Returning here still runs the Finally block, so events are re-enabled, but IsDirty
            ' keeps its value.
            If _cfg.IsAbortAndClose Then
                Return
            End If

            ' Every column copy is guarded by the line ID, because SCREENDATA.CacheItem is Nothing
            ' when there is no ID.
            If _cfg.Fields.PurchaseOrderLineID.HasValue Then _cfg.Fields.DeliveryLocationID = SCREENDATA.CacheItem.GetSingleValue(Of Int32?)(Silos.PurchaseOrderLine_Delivery.Fields.DELIVERYLOCATIONID, True)
            If _cfg.Fields.PurchaseOrderLineID.HasValue Then _cfg.Fields.ProductID = SCREENDATA.CacheItem.GetSingleValue(Of Int32?)(Silos.PurchaseOrderLine_Delivery.Fields.PRODUCTID, True)
            If _cfg.Fields.PurchaseOrderLineID.HasValue Then _cfg.Fields.PurchaseOrderID = SCREENDATA.CacheItem.GetSingleValue(Of Int32?)(Silos.PurchaseOrderLine_Delivery.Fields.PURCHASEORDERID, True)
            If _cfg.Fields.PurchaseOrderLineID.HasValue Then _cfg.Fields.PurchaseOrderNo = SCREENDATA.CacheItem.GetSingleValue(Of Int32?)(Silos.PurchaseOrderLine_Delivery.Fields.PURCHASEORDERNO, True)
            If _cfg.Fields.PurchaseOrderLineID.HasValue Then _cfg.Fields.SupplierID = SCREENDATA.CacheItem.GetSingleValue(Of Int32?)(Silos.PurchaseOrderLine_Delivery.Fields.SUPPLIERID, True)
            ' The delivery quantity starts at the outstanding quantity, not the item quantity. For
            ' example, a line of 10 with 4 outstanding opens with 4 to deliver.
            If _cfg.Fields.PurchaseOrderLineID.HasValue Then _cfg.Fields.DeliveryQtyTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.PurchaseOrderLine_Delivery.Fields.OUTSTANDINGQTY, True)
            ' The combo's list is fetched on every refresh, with True passed only when there is no
            ' line ID. A failed fetch aborts the load.
            SCREENDATA.DeliveryStockLocationIDComboBox_CACHEITEM = RENNONOR.DataLayer.StockLocation.Get(_cfg.Fields.PurchaseOrderLineID Is Nothing)
            If Not SCREENDATA.DeliveryStockLocationIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.DeliveryStockLocationIDComboBox_CACHEITEM)
            ' The list must be bound before SelectedValue is set on the next line, which picks the
            ' line's default delivery stock location by ID.
            _cfg.Fields.DeliveryStockLocationIDComboBox.Initialize(SCREENDATA.DeliveryStockLocationIDComboBox_CACHEITEM.Data, Silos.StockLocation.Fields.STOCKLOCATIONID, Silos.StockLocation.Fields.STOCKLOCATIONNAME)
            If _cfg.Fields.PurchaseOrderLineID.HasValue Then _cfg.Fields.DeliveryStockLocationIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Int32?)(Silos.PurchaseOrderLine_Delivery.Fields.DELIVERYDEFAULTSTOCKLOCATIONID, True)       ' ID izabranog stocklocationcombobox elementa, NOT icon_text!!!
            If _cfg.Fields.PurchaseOrderLineID.HasValue Then _cfg.Fields.ItemQtyTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.PurchaseOrderLine_Delivery.Fields.ITEMQTY, True)
            If _cfg.Fields.PurchaseOrderLineID.HasValue Then _cfg.Fields.NotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.PurchaseOrderLine_Delivery.Fields.NOTES, True)
            If _cfg.Fields.PurchaseOrderLineID.HasValue Then _cfg.Fields.OutstandingQtyTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.PurchaseOrderLine_Delivery.Fields.OUTSTANDINGQTY, True)
            If _cfg.Fields.PurchaseOrderLineID.HasValue Then _cfg.Fields.ProductNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.PurchaseOrderLine_Delivery.Fields.PRODUCTNAME, True)
            If _cfg.Fields.PurchaseOrderLineID.HasValue Then _cfg.Fields.ProductOptionNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.PurchaseOrderLine_Delivery.Fields.PRODUCTOPTIONNAME, True)
            If _cfg.Fields.PurchaseOrderLineID.HasValue Then _cfg.Fields.PurchaseOrderLineNoTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.PurchaseOrderLine_Delivery.Fields.PURCHASEORDERLINENOTEXT, True)
            If _cfg.Fields.PurchaseOrderLineID.HasValue Then _cfg.Fields.SupplierNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.PurchaseOrderLine_Delivery.Fields.SUPPLIERNAME, True)
            ' These six lines set the faulty, non-delivery and reject quantities to 0 on the first
            ' load, whether or not a line ID exists. Later refreshes keep what the user typed.
            If _cfg.Fields.PurchaseOrderLineID.HasValue Then If Not _cfg.IsInitialised Then _cfg.Fields.FaultyQtyTextBox.Value = 0
            If Not _cfg.Fields.PurchaseOrderLineID.HasValue Then If Not _cfg.IsInitialised Then _cfg.Fields.FaultyQtyTextBox.Value = 0
            If _cfg.Fields.PurchaseOrderLineID.HasValue Then If Not _cfg.IsInitialised Then _cfg.Fields.NonDeliveryQtyTextBox.Value = 0
            If Not _cfg.Fields.PurchaseOrderLineID.HasValue Then If Not _cfg.IsInitialised Then _cfg.Fields.NonDeliveryQtyTextBox.Value = 0
            If _cfg.Fields.PurchaseOrderLineID.HasValue Then If Not _cfg.IsInitialised Then _cfg.Fields.RejectQtyTextBox.Value = 0
            If Not _cfg.Fields.PurchaseOrderLineID.HasValue Then If Not _cfg.IsInitialised Then _cfg.Fields.RejectQtyTextBox.Value = 0

            Finally
            ' Runs even when a ScreenDataException escapes, so events are never left suppressed
            ' while Configuration.Refresh turns the exception into an abort.
            WFSV.IsSuppressEvents = False
            End Try

            ' Reached only when the load neither threw nor returned early.
            Me.IsDirty = False

        End With

    End Sub
    #End Region

    #Region "SetControlInitialValues"
    ''' <summary>
    ''' ShowScreen calls this after Refresh; it sets nothing.
    ''' </summary>
    Public Sub SetControlInitialValues()
    End Sub
    #End Region

    #Region "Save"

    ''' <summary>
    ''' Collects every range failure before showing any, joins them with line breaks in one message
    ''' box, and returns True only when the list is empty. Empty boxes skip the checks. Delivery
    ''' quantity is tested against both bounds, and the other three only against their minimum. For
    ''' example, with a minimum of 0, a faulty quantity of -1 adds one message and the result is
    ''' False.
    ''' </summary>
    Public Function Main_PreSave() As Boolean

        With _cfg.Fields
            Dim errorMessageList As New List(Of String)

            'DeliveryQtyTextBox
            If .DeliveryQtyTextBox.Value IsNot Nothing AndAlso .DeliveryQtyTextBox.Value < .DeliveryQtyTextBox.MinValue Then errorMessageList.Add(String.Format("* Delivery Qty is less than the minimum value ({0})", .DeliveryQtyTextBox.MinValue))
            If .DeliveryQtyTextBox.Value IsNot Nothing AndAlso .DeliveryQtyTextBox.Value > .DeliveryQtyTextBox.MaxValue Then errorMessageList.Add(String.Format("* Delivery Qty is greater than the maximum value ({0})", .DeliveryQtyTextBox.MaxValue))

            'FaultyQtyTextBox
            If .FaultyQtyTextBox.Value IsNot Nothing AndAlso .FaultyQtyTextBox.Value < .FaultyQtyTextBox.MinValue Then errorMessageList.Add(String.Format("* Faulty Item Qty is less than the minimum value ({0})", .FaultyQtyTextBox.MinValue))

            'NonDeliveryQtyTextBox
            If .NonDeliveryQtyTextBox.Value IsNot Nothing AndAlso .NonDeliveryQtyTextBox.Value < .NonDeliveryQtyTextBox.MinValue Then errorMessageList.Add(String.Format("* Non-delivered Item Qty is less than the minimum value ({0})", .NonDeliveryQtyTextBox.MinValue))

            'RejectQtyTextBox
            If .RejectQtyTextBox.Value IsNot Nothing AndAlso .RejectQtyTextBox.Value < .RejectQtyTextBox.MinValue Then errorMessageList.Add(String.Format("* Rejected Item Qty is less than the minimum value ({0})", .RejectQtyTextBox.MinValue))

            If errorMessageList.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbCrLf, errorMessageList))

            Return (errorMessageList.Count = 0)
        End With

    End Function

    Public Function Main_Save() As Boolean

        With _cfg.Fields
            Dim pr As ProcResult
            ' Hidden IDs, dates and all box values go to the movement in one call, and the outcome
            ' and messages come back in the ProcResult.
            pr = RENNONOR.DataLayer.Movement_PurchaseStockDelivery.Execute(.DeliveryFromDate, .DeliveryLocationID, .DeliveryQtyTextBox.Value, .DeliveryStockLocationIDComboBox.SelectedValue, .DeliveryToDate, .FaultyQtyTextBox.Value, .NonDeliveryQtyTextBox.Value, .NotesTextBox.Value, .PurchaseOrderID, .PurchaseOrderLineID, .PurchaseOrderNo, .RejectQtyTextBox.Value, .SupplierID)
            If pr.Success Then
                ' The returned value becomes the line ID, so the next refresh loads that record.
                .PurchaseOrderLineID = pr.ReturnValue()
                Me.IsDirty = False
            Else
                ' Only non-validation failures are logged, but the user message is shown for every
                ' failure.
                If pr.IsNotValidation Then MainForm.LogScreenProcResultError(pr)
                MessageBoxHelper.ShowOK(pr.UserErrorMessage)
            End If

            ' Copied whether or not the save succeeded.
            _cfg.HasRowVersionValidation = pr.HasRowVersionValidation

            Return pr.Success
        End With

    End Function
    #End Region

End Class
End Namespace

#End If
