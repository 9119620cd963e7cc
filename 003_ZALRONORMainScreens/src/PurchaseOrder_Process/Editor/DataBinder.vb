' Copies a purchase order's stored values into the editor's Fields and controls. RefreshControls
' drives it. On the first pass, before the configuration is initialised, it clears every field and
' takes the order ID from the spawn parameters. LoadScreenData then fetches that order into the
' shared SCREENDATA cache, and each field is copied from the cached row only when an ID is
' present. The communication-type combo is filled from a second per-order lookup, also kept in
' SCREENDATA.
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Security
Namespace PurchaseOrder_Process.Editor
Public Class DataBinder
  Private ReadOnly _cfg As Configuration

  Public Property IsDirty As Boolean = False

  Public Sub New(configuration As Configuration)
    _cfg = configuration
    IsDirty = False
  End Sub

  ''' <summary>
  ''' Throws ScreenDataException when the lookup fails or does not return a single row, passing True
  ''' only for the row-count case; with no ID the cache is set to Nothing so an earlier order's row
  ''' does not linger.
  ''' </summary>
  Private Sub LoadScreenData()
    With _cfg.Fields
      If .PurchaseOrderID IsNot Nothing Then
        Dim rtn = Common.Helpers.RENNONOR.DataLayer.PurchaseOrder.Get(.PurchaseOrderID)
        If Not rtn.Success Then Throw New Common.Structures.ScreenDataException(rtn, False)
        If Not rtn.IsSingleRow Then Throw New Common.Structures.ScreenDataException(rtn, True)
        SCREENDATA.CacheItem = rtn
      Else
        SCREENDATA.CacheItem = Nothing 
      End If
    End With
  End Sub

  Public Sub RefreshControls()
    With _cfg.Fields
      ' The suppression flag stays raised while values are pushed into controls; the Finally block
      ' lowers it even when a load throws or the abort check exits early.
      WFSV.IsSuppressEvents = True
      Try
      If Not _cfg.IsInitialised Then
        .IsCancelled = False
        .IsConfirmed = False
        .IsDraft = False
        .OrderStatusID = Nothing
        .PurchaseOrderID = Nothing
        .SentDateTime = Nothing
        .SubtitleText = Nothing
        .SupplierContactEmailTextBox.Value = Nothing
        .Confirm_Purchase_OrderCheckBox.IsChecked = False
        .Send_Purchase_OrderCheckBox.IsChecked = False
        .CommTypeIDComboBox.SelectedValue = Nothing

        ' The ID is read from the spawn parameters only on this uninitialised pass; later
        ' refreshes reuse whatever ID the fields already hold.
        .PurchaseOrderID = _cfg.SpawnParameters.PurchaseOrderID 
      End If       
      LoadScreenData()
      ' Leaving here skips every field copy and the IsDirty reset, though the Finally block still
      ' runs.
      If _cfg.IsAbortAndClose Then
        Exit Sub
      End If
      ' GetSingleValue reads one column of the single cached row. With no ID, the three flags fall
      ' back to False only on the first pass, while status, sent time, subtitle and email keep
      ' their previous values.
      If .PurchaseOrderID IsNot Nothing Then
          .IsCancelled = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.PurchaseOrder.Fields.ISCANCELLED, True)
      Else
        If Not _cfg.IsInitialised Then .IsCancelled = False 
      End If
      If .PurchaseOrderID IsNot Nothing Then
          .IsConfirmed = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.PurchaseOrder.Fields.ISCONFIRMED, True)
      Else
        If Not _cfg.IsInitialised Then .IsConfirmed = False 
      End If
      If .PurchaseOrderID IsNot Nothing Then
          .IsDraft = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.PurchaseOrder.Fields.ISDRAFT, True)
      Else
        If Not _cfg.IsInitialised Then .IsDraft = False 
      End If
      If .PurchaseOrderID IsNot Nothing Then
          .OrderStatusID = SCREENDATA.CacheItem.GetSingleValue(Of System.Int32?)(Common.DAL.Silos.PurchaseOrder.Fields.ORDERSTATUSID, True)
      End If
      If .PurchaseOrderID IsNot Nothing Then
          .SentDateTime = SCREENDATA.CacheItem.GetSingleValue(Of DateTime?)(Common.DAL.Silos.PurchaseOrder.Fields.SENTDATETIME, True)
      End If
      If .PurchaseOrderID IsNot Nothing Then
          .SubtitleText = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.PurchaseOrder.Fields.SUBTITLETEXT, True)
      End If

      If .PurchaseOrderID IsNot Nothing Then
          .SupplierContactEmailTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.PurchaseOrder.Fields.SUPPLIERCONTACTEMAIL, True)
      End If
      If .PurchaseOrderID IsNot Nothing Then
        If Not _cfg.IsInitialised Then .Confirm_Purchase_OrderCheckBox.IsChecked = False
      Else
        If Not _cfg.IsInitialised Then .Confirm_Purchase_OrderCheckBox.IsChecked = False 
      End If
      If .PurchaseOrderID IsNot Nothing Then
        If Not _cfg.IsInitialised Then .Send_Purchase_OrderCheckBox.IsChecked = False
      Else
        If Not _cfg.IsInitialised Then .Send_Purchase_OrderCheckBox.IsChecked = False 
      End If
      If .PurchaseOrderID IsNot Nothing Then
        .CommTypeIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.VisibleEnabled
        ' The list is fetched for this order and stored in SCREENDATA so IsValid can later check
        ' its expiry; the combo uses COMMTYPEID as its value and shows COMMTYPENAME.
        SCREENDATA.CommTypeIDComboBox_CACHEITEM = Common.Helpers.RENNONOR.DataLayer.CommType_ByPurchaseOrder.Get(.PurchaseOrderID) 
        If Not SCREENDATA.CommTypeIDComboBox_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(SCREENDATA.CommTypeIDComboBox_CACHEITEM, False)
        .CommTypeIDComboBox.Initialize(SCREENDATA.CommTypeIDComboBox_CACHEITEM.Data, Common.DAL.Silos.CommType_ByPurchaseOrder.Fields.COMMTYPEID, Common.DAL.Silos.CommType_ByPurchaseOrder.Fields.COMMTYPENAME) 
        Else
          .CommTypeIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.DisabledVisible
      End If 
      Finally
      WFSV.IsSuppressEvents = False
      End Try
      ' Cleared only after a refresh that reaches this point, so loading values into controls does
      ' not itself leave the screen marked as changed.
      IsDirty = False
    End With
  End Sub

  Public Sub SetControlInitialValues()
  End Sub

  Public Function GetScreenSubTitle() As String
    Return _cfg.Fields.SubtitleText
  End Function

  Public Function Main_PreSave() As Boolean
    With _cfg.Fields
      Dim errorMessages = New List(Of String)()
      If errorMessages.Count > 0 Then RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(vbCrLf, errorMessages), False)
      Return errorMessages.Count = 0
    End With
  End Function

End Class
End Namespace
