' Runs the purchase order process editor: it sets defaults when the editor opens, then confirms
' and/or sends the order on save. PostInitialise picks a communication type from whether a
' supplier contact email exists and mirrors the confirmed state into the checkbox. Main_Save
' validates the checkboxes, then runs confirm, totals, print, email and mark-as-sent calls in a
' fixed order, and stops at the first failing step. SendEmail_PurchaseOrder is used only by
' Main_Save to email the report to the order's recipient list.
Imports RalnoRo
Imports ZALRONOR.Common
Imports ZALRONOR.Common.Constants
Imports ZALRONOR.Common.Enumerations
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Structures

Namespace PurchaseOrder_Process.Editor

  Public Class CustomMethods
    Inherits RalnoRo.WinForms.Base.CustomMethods

    Private _cfg As Configuration

    Friend Sub New(config As Configuration)
      _cfg = config
    End Sub

#Region " Post Initialise "

    ''' <summary>
    ''' Event suppression is switched on around the default assignments so that setting the combo
    ''' and checkbox does not fire their change handlers.
    ''' </summary>
    Friend Function PostInitialise() As ICustomMethodResult
      With _cfg.Fields

        WinForms.Settings.WFSV.IsSuppressEvents = True


        'SET Defaults
        If Not String.IsNullOrEmpty(.SupplierContactEmailTextBox.Value) Then
          ' A non-empty supplier contact email defaults to EmailOnly, and otherwise to PrintOnly.
          .CommTypeIDComboBox.SelectedValue = ZALRONOR.Common.DAL.Constants.Enums.CommType.EmailOnly
        Else
          .CommTypeIDComboBox.SelectedValue = ZALRONOR.Common.DAL.Constants.Enums.CommType.PrintOnly
        End If

        .Confirm_Purchase_OrderCheckBox.IsChecked = .IsConfirmed

        WinForms.Settings.WFSV.IsSuppressEvents = False


      End With

      Return New CustomMethodSuccess
    End Function

#End Region

    Friend Function Main_Save() As ICustomMethodResult

      With _cfg.Fields

        Dim EmailOnce As Boolean
        Dim PrintOnce As Boolean

        If (.Send_Purchase_OrderCheckBox.IsChecked = False AndAlso
          .Confirm_Purchase_OrderCheckBox.IsChecked = False) Then Return New CustomMethodValidation("Please select ""Send Purchase Order"", ""Confirm Purchase Order"" or both")

        ' EmailAndPrint sets both flags. For example, EmailOnly gives EmailOnce True and PrintOnce
        ' False, and any other value leaves both False.
        EmailOnce = (.CommTypeIDComboBox.SelectedValue = ZALRONOR.Common.DAL.Constants.Enums.CommType.EmailOnly OrElse .CommTypeIDComboBox.SelectedValue = ZALRONOR.Common.DAL.Constants.Enums.CommType.EmailAndPrint)

        PrintOnce = (.CommTypeIDComboBox.SelectedValue = ZALRONOR.Common.DAL.Constants.Enums.CommType.PrintOnly OrElse .CommTypeIDComboBox.SelectedValue = ZALRONOR.Common.DAL.Constants.Enums.CommType.EmailAndPrint)

        'Confirm
        If (.Confirm_Purchase_OrderCheckBox.IsChecked AndAlso Not .IsConfirmed) Then

          If Not (WinForms.Helpers.MessageBoxHelper.ShowYesNo("Are you sure you want to confirm and lock this Purchase Order?", False) = DialogResult.Yes) Then Return New CustomMethodCancel

          Dim result As DAL.Framework.ProcResult
          ' Confirm, then line totals, then order totals, in that order. Each failure returns at
          ' once, so a failed later step leaves earlier ones applied.
          result = RENNONOR.DataLayer.PurchaseOrder_Confirm.Execute(.PurchaseOrderID)
          If Not result.Success Then Return New CustomMethodError(result)

          result = RENNONOR.DataLayer.PurchaseOrderLine_CalcTotals.Execute(.PurchaseOrderID)
          If Not result.Success Then Return New CustomMethodError(result)

          result = RENNONOR.DataLayer.PurchaseOrder_CalcTotals.Execute(.PurchaseOrderID)
          If Not result.Success Then Return New CustomMethodError(result)


        End If

        'Send
        If (.Send_Purchase_OrderCheckBox.IsChecked AndAlso Not .IsCancelled AndAlso .SentDateTime Is Nothing) Then

          Dim report = New ZALRONOR.Common.Reports.PurchaseOrder.Custom.Report(.PurchaseOrderID)

          'Print
          If PrintOnce Then
            ' Printing happens before the email is attempted, so an email failure returns after
            ' the report has already been printed and before the order is marked sent.
            WinForms.PrintHelper.PrintReportList(New List(Of RalnoRo.Reporting.Interfaces.IReport) From {report}, Nothing)
          End If

          'Email
          If EmailOnce Then

            Dim result As ICustomMethodResult

            result = SendEmail_PurchaseOrder(report)
            If Not result.Success Then Return result

          End If

          'Mark as Sent
          Dim result1 As DAL.Framework.ProcResult
          ' The order is marked sent even when the comm type set neither flag, as long as the send
          ' conditions held.
          result1 = RENNONOR.DataLayer.PurchaseOrder_Sent.Execute(.PurchaseOrderID)
          If Not result1.Success Then Return New CustomMethodError(result1)

          'Calculate Totals - Recalculates Freight and updates
          result1 = RENNONOR.DataLayer.PurchaseOrder_CalcTotals.Execute(.PurchaseOrderID)
          If Not result1.Success Then Return New CustomMethodError(result1)

        End If

      End With


      Return New CustomMethodSuccess
    End Function

    ''' <summary>
    ''' Builds one email with the report attached as a PDF, addresses it from the order's recipient
    ''' list, and sends it. Only results flagged IsCriticalError abort it; other results let the
    ''' steps continue.
    ''' </summary>
    Private Function SendEmail_PurchaseOrder(report As RalnoRo.Reporting.Interfaces.IReport) As ICustomMethodResult

      With _cfg.Fields


        'Send Single Email to Supplier Contact
        Dim emailer As New Helpers.EmailHelper(Nothing, Nothing)

        ' Draft orders get a subject and body asking for a quotation, and other orders get the
        ' plain order wording.
        If .IsDraft Then
          emailer.Subject = "Your DRAFT Purchase Order from Fairview Vehicle Builders, for quotation"
          emailer.Body = "Please see the attached document(s) relating to our DRAFT Order, for quotation"
        Else
          emailer.Subject = "Your Purchase Order from Fairview Vehicle Builders"
          emailer.Body = "Please see the attached document(s) relating to our Order"
        End If
        Dim result As Structures.JobHelperResult
        result = emailer.AttachPDFReport(report)
        If result.IsCriticalError Then Return New CustomMethodError(result)

        'To
        Dim cacheItem = RENNONOR.DataLayer.PurchaseOrder_RecipientList.Get(.PurchaseOrderID)
        If Not cacheItem.Success Then Return New CustomMethodError(cacheItem)

        result = emailer.AddRecipientData(cacheItem,
                                      DAL.Silos.PurchaseOrder_RecipientList.Fields.EMAILADDRESS,
                                      DAL.Silos.PurchaseOrder_RecipientList.Fields.USERDISPLAYNAME,
                                      DAL.Silos.PurchaseOrder_RecipientList.Fields.ISCC, Nothing,
                                      DAL.Silos.PurchaseOrder_RecipientList.Fields.ISREPLYTO)
        If result.IsCriticalError Then Return New CustomMethodError(result)

        result = emailer.Send(True, Nothing, 2)
        If result.IsCriticalError Then Return New CustomMethodError(result)

      End With

      Return New CustomMethodSuccess
    End Function

  End Class

End Namespace
