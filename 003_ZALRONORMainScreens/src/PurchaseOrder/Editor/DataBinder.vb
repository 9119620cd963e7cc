' Loads the purchase order editor's values and controls, checks the scheduled delivery date before
' saving, and saves through DataLayer.PurchaseOrder. RefreshControls fills Fields from the shared
' CacheItem when PurchaseOrderID is set. When there is no PurchaseOrderID, it fills them from
' SpawnParameters or fixed defaults, but only while the configuration is not yet initialised.
' SetControlInitialValues should run after a load, because Main_PreSave compares the picker
' against the InitialValue it records. Main_Save writes the new ID back into Fields, so later
' refreshes take the existing-order branches.
Imports ZALRONOR.Common.DAL.Silos.PurchaseOrder.Fields
Imports ZALRONOR.Common.Helpers.RENNONOR
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Settings

Namespace PurchaseOrder.Editor
Public Class DataBinder

#Region "Declarations"

  Private ReadOnly _cfg As Configuration
  Public Property IsDirty As Boolean = False

#End Region

#Region "Constructor"

  Public Sub New(configuration As Configuration)
    _cfg = configuration
    IsDirty = False
  End Sub

#End Region

#Region "Screen Constructors"


#End Region

#Region "Methods"
  Private Sub LoadScreenData()

  End Sub
#End Region

#Region "Public"

  Public Sub RefreshControls()

    Dim fld = _cfg.Fields

    ' Suppression stays on through every assignment below. It is switched off again either in the
    ' Finally on the load path or in the Else on the abort path.
    WFSV.IsSuppressEvents = True

    ' Before first initialisation every value is blanked, including PurchaseOrderID. The branches
    ' below then decide between cached and default values on a clean slate.
    If Not _cfg.IsInitialised Then

      fld.DeliveryExcVAT = Nothing
      fld.DeliveryLocationID = Nothing
      fld.PrivateNotes = Nothing
      fld.PublicNotes = Nothing
      fld.PurchaseByUID = Nothing
      fld.PurchaseOrderID = Nothing
      fld.PurchaseByUserDisplayNameTextBox.Value = Nothing
      fld.ScheduledDeliveryDateTimeDateTimePicker.Value = Nothing
      fld.SupplierIDComboBox.SelectedValue = Nothing
      fld.IsAutoPopulateCheckBox.IsChecked = False

    End If

    LoadScreenData()

    ' On abort nothing is loaded and IsDirty is left unchanged; only event suppression is undone.
    If Not _cfg.IsAbortAndClose Then

      Try
      ' Each value pairs an existing-order branch with a new-order branch. A new order gets
      ' defaults only on the uninitialised pass. For example, a first refresh sets DeliveryExcVAT
      ' to 0.00 and takes DeliveryLocationID from SpawnParameters, while a later refresh with no
      ' ID keeps whatever the fields already hold.
      If fld.PurchaseOrderID IsNot Nothing Then
        fld.DeliveryExcVAT = CacheItem.GetSingleValue(Of Decimal?)(DELIVERYEXCVAT, True)
      End If

      If fld.PurchaseOrderID Is Nothing Then
        If Not _cfg.IsInitialised Then fld.DeliveryExcVAT = 0.00
      End If

      If fld.PurchaseOrderID IsNot Nothing Then
        fld.DeliveryLocationID = CacheItem.GetSingleValue(Of Integer?)(DELIVERYLOCATIONID, True)
      End If

      If fld.PurchaseOrderID Is Nothing Then
        If Not _cfg.IsInitialised Then fld.DeliveryLocationID = _cfg.SpawnParameters.DeliveryLocationID
      End If

      If fld.PurchaseOrderID IsNot Nothing Then
        fld.PrivateNotes = CacheItem.GetSingleValue(Of String)(PRIVATENOTES, True)
      End If

      If fld.PurchaseOrderID IsNot Nothing Then
        fld.PublicNotes = CacheItem.GetSingleValue(Of String)(PUBLICNOTES, True)
      End If

      If fld.PurchaseOrderID IsNot Nothing Then
        fld.PurchaseByUID = CacheItem.GetSingleValue(Of Integer?)(PURCHASEBYUID, True)
      End If

      If fld.PurchaseOrderID Is Nothing Then
        If Not _cfg.IsInitialised Then fld.PurchaseByUID = _cfg.SpawnParameters.PurchaseByUID
      End If

      If fld.PurchaseOrderID IsNot Nothing Then
        fld.PurchaseByUserDisplayNameTextBox.Value = CacheItem.GetSingleValue(Of String)(PURCHASEBYUSERDISPLAYNAME, True)
      End If

      If fld.PurchaseOrderID Is Nothing Then
        If Not _cfg.IsInitialised Then fld.PurchaseByUserDisplayNameTextBox.Value = _cfg.SpawnParameters.PurchaseByUserDisplayName
      End If

      If fld.PurchaseOrderID IsNot Nothing Then
        fld.ScheduledDeliveryDateTimeDateTimePicker.Value = CacheItem.GetSingleValue(Of DateTime?)(SCHEDULEDDELIVERYDATETIME, True)
      End If

      ' The argument is True only for a new order. The result is kept in SCREENDATA so IsValid can
      ' check its expiry. A failed fetch throws, and the Finally still releases event suppression.
      SupplierIDComboBox_CACHEITEM = DataLayer.Supplier_SimpleList.Get(fld.PurchaseOrderID Is Nothing)
      If Not SupplierIDComboBox_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(SupplierIDComboBox_CACHEITEM, False)
      fld.SupplierIDComboBox.Initialize(SupplierIDComboBox_CACHEITEM.Data, _
                                 ZALRONOR.Common.DAL.Silos.Supplier_SimpleList.Fields.SUPPLIERID, _
                                 ZALRONOR.Common.DAL.Silos.Supplier_SimpleList.Fields.SUPPLIERNAME)

      ' The selection is applied after Initialize so it is picked from the freshly loaded supplier
      ' list.
      If fld.PurchaseOrderID IsNot Nothing Then
        fld.SupplierIDComboBox.SelectedValue = CacheItem.GetSingleValue(Of Integer?)(SUPPLIERID, True)
      End If

      If fld.PurchaseOrderID IsNot Nothing Then
        If Not _cfg.IsInitialised Then fld.IsAutoPopulateCheckBox.IsChecked = False
      End If

      If fld.PurchaseOrderID Is Nothing Then
        If Not _cfg.IsInitialised Then fld.IsAutoPopulateCheckBox.IsChecked = _cfg.SpawnParameters.IsAutoPopulate
      End If

      Finally
      WFSV.IsSuppressEvents = False
      End Try

      ' A completed load counts as clean, so the assignments above do not leave the screen dirty.
      IsDirty = False

    Else

      WFSV.IsSuppressEvents = False

    End If

  End Sub

  ''' <summary>
  ''' Captures the loaded date so Main_PreSave can tell whether the user changed it.
  ''' </summary>
  Public Sub SetControlInitialValues()
    Dim fld = _cfg.Fields
    With fld
      .ScheduledDeliveryDateTimeDateTimePicker.InitialValue = .ScheduledDeliveryDateTimeDateTimePicker.Value
    End With
  End Sub
#End Region

#Region "Event Methods"


#End Region

#Region "Validation"

  Public Function Main_PreSave() As Boolean

    Dim fld = _cfg.Fields
    With fld

      Dim errs As New List(Of String)

      ' A range check applies only to a non-null date that differs from InitialValue. For example,
      ' a loaded 31/12/1999 left untouched passes, but changing it to 01/06/1999 fails against
      ' MinValue 01/01/2000. Both messages are gathered and shown together in one box.
      If .ScheduledDeliveryDateTimeDateTimePicker.Value IsNot Nothing AndAlso Not .ScheduledDeliveryDateTimeDateTimePicker.Value.Equals(.ScheduledDeliveryDateTimeDateTimePicker.InitialValue) AndAlso .ScheduledDeliveryDateTimeDateTimePicker.Value < .ScheduledDeliveryDateTimeDateTimePicker.MinValue Then
        errs.Add(String.Format("* Scheduled Delivery is before the minimum date ({0:dd/MM/yyyy})", .ScheduledDeliveryDateTimeDateTimePicker.MinValue))
      End If

      If .ScheduledDeliveryDateTimeDateTimePicker.Value IsNot Nothing AndAlso Not .ScheduledDeliveryDateTimeDateTimePicker.Value.Equals(.ScheduledDeliveryDateTimeDateTimePicker.InitialValue) AndAlso .ScheduledDeliveryDateTimeDateTimePicker.Value > .ScheduledDeliveryDateTimeDateTimePicker.MaxValue Then
        errs.Add(String.Format("* Scheduled Delivery is after the maximum date ({0:dd/MM/yyyy})", .ScheduledDeliveryDateTimeDateTimePicker.MaxValue))
      End If

      If errs.Count > 0 Then
        Helpers.MessageBoxHelper.ShowOK(String.Join(vbNewLine, errs), False)
        Return False
      End If

      Return True

    End With

  End Function

#End Region

#Region "Methods"

  Public Function Main_Save() As Boolean

    Dim fld = _cfg.Fields
    With fld

      ' PurchaseOrderID is Nothing for a new order. On success the returned value becomes the ID,
      ' so the screen then treats the order as existing.
      Dim res = DataLayer.PurchaseOrder.Save(.DeliveryExcVAT, .DeliveryLocationID, .IsAutoPopulateCheckBox.IsChecked, .PrivateNotes, .PublicNotes, .PurchaseByUID, .PurchaseOrderID, .ScheduledDeliveryDateTimeDateTimePicker.Value, .SupplierIDComboBox.SelectedValue)

      If res.Success Then
        .PurchaseOrderID = res.ReturnValue
        IsDirty = False
      Else
        ' Only non-validation failures are logged, but the user message is shown for every
        ' failure.
        If res.IsNotValidation Then MainForm.LogScreenProcResultError(res)
        Helpers.MessageBoxHelper.ShowOK(res.UserErrorMessage, False)
      End If

      ' This is copied on success and on failure alike.
      _cfg.HasRowVersionValidation = res.HasRowVersionValidation

      Return res.Success

    End With

  End Function

#End Region

End Class
End Namespace
