' Handlers for a quote detail screen's buttons and option grid, each returning a result object
' (success, cancel, validation or error) to the base framework. All of them work through the
' Configuration given to the constructor, reading and writing its shared fields. The quote-to-job
' pair runs in order: PreNav stops navigation when there is no quote ID, and PostNav then opens
' the job list for the quote the dialog returns. Emailing builds a message with a PDF report, then
' can mark the quote sent, update its status and refresh the screen.
Imports ZALRONOR.Common
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Helpers

Namespace Quote.Details
    Public Class CustomMethods
        Inherits RalnoRo.WinForms.Base.CustomMethods

#Region "Properties"

        ''' <summary>
        ''' Screen configuration holding the fields, data binder and business logic that every
        ''' handler uses.
        ''' </summary>
        Private _cfg As Configuration

#End Region

#Region "Constructors"

        Friend Sub New(config As Configuration)
            Me._cfg = config
        End Sub

#End Region

#Region "Methods"

        ''' <summary>
        ''' Returning cancel when QuoteID has no value stops navigation to the quote-to-job dialog.
        ''' </summary>
        Friend Function EDITQUOTETOJOBBUTTON_PreNav(sender As Object, e As EventArgs) As Structures.ICustomMethodResult
            With _cfg.Fields
                If Not .QuoteID.HasValue Then
                    Return New Structures.CustomMethodCancel
                End If
            End With
            Return New Structures.CustomMethodSuccess
        End Function

        Friend Function EDITQUOTETOJOBBUTTON_PostNav(sender As Object, e As EventArgs, dialogFields As QuoteToJob.Editor.Fields) As Structures.ICustomMethodResult
            ' The job list is filtered by the dialog's QuoteID, not by this screen's field.
            MainForm.OpenScreen(GetType(ZALRONOR.Main.Screens.Job.List.Configuration), New Job.List.SpawnParameters With {.QuoteID = dialogFields.QuoteID})
            Return New Structures.CustomMethodSuccess
        End Function

        Friend Function EmailQuoteButton_Click(sender As Object, e As EventArgs) As Structures.ICustomMethodResult
            Dim myResult As Structures.ICustomMethodResult
            Dim result As DAL.Framework.ProcResult
            With _cfg.Fields
                ' The address is checked before the quote ID, so a quote lacking both reports the
                ' missing address as a validation message rather than a silent cancel.
                If .EmailAddressTextBox.Value Is Nothing Then
                    Return New Structures.CustomMethodValidation("Cannot send Quote as Client Contact has no email address")
                ElseIf Not .QuoteID.HasValue Then
                    Return New Structures.CustomMethodCancel
                Else
                    ' The quote ID was checked above, so .QuoteID.Value holds a value
                    ' here.
                    myResult = SendEmail_Quote(.QuoteID.Value)
                    ' A failure while composing the message returns here, before the user is asked
                    ' about marking the quote as sent.
                    If Not myResult.Success Then
                        Return myResult
                    Else
                        If MessageBoxHelper.ShowYesNo("Do you want to mark this Quote as Sent?") = DialogResult.Yes Then
                            ' The status update runs only after marking succeeds, and the screen
                            ' refreshes only when both calls succeed; either failure returns an
                            ' error and leaves the screen as it is.
                            result = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Quote_MarkAsSent.Execute(.QuoteID)
                            If Not result.Success Then
                                Return New Structures.CustomMethodError(result)
                            Else
                                result = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Quote_SetStatus.Execute(.QuoteID, Nothing)
                                If Not result.Success Then
                                    Return New Structures.CustomMethodError(result)
                                Else
                                    _cfg.Refresh()
                                End If
                            End If
                        Else
                            ' Answering No returns cancel even though the message was already
                            ' composed.
                            Return New Structures.CustomMethodCancel
                        End If
                    End If
                End If
            End With
            Return New Structures.CustomMethodSuccess
        End Function

        Friend Function Main_FileLocationSelectorButton_Click(sender As Object, e As EventArgs) As Structures.ICustomMethodResult
            With _cfg.Fields
                ' The current path seeds the dialog; an empty result leaves the field and the
                ' dirty flag untouched.
                Dim newPath As String = MainFormHelpers.ShowFolderBrowserDialog("Please select the folder containing files for this job", CType(.FileLocationTextBox.Value, String))
                If Not String.IsNullOrEmpty(newPath) Then
                    .FileLocationTextBox.Value = newPath
                    ' After the value changes, the binder is flagged dirty and control permissions
                    ' are evaluated again.
                    _cfg.DataBinder.IsDirty = True
                    _cfg.BusinessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Default)
                End If
            End With
            Return New Structures.CustomMethodSuccess
        End Function

        Friend Function QuoteOptionGrid_IsInsertable() As Boolean
            With _cfg.Fields
                ' Insertion is refused for these four statuses; a Sent quote returns False, while
                ' any other status returns True.
                If .QuoteStatusID = ZALRONOR.Common.DAL.Constants.Enums.QuoteStatus.Sent OrElse _
                    .QuoteStatusID = ZALRONOR.Common.DAL.Constants.Enums.QuoteStatus.Accepted OrElse _
                    .QuoteStatusID = ZALRONOR.Common.DAL.Constants.Enums.QuoteStatus.Rejected OrElse _
                    .QuoteStatusID = ZALRONOR.Common.DAL.Constants.Enums.QuoteStatus.Cancelled Then
                    Return False
                End If
                Return True
            End With
        End Function

        Private Function SendEmail_Quote(quoteID As Integer) As Structures.ICustomMethodResult
            With _cfg.Fields
                'Construct Email
                Dim eh As New ZALRONOR.Common.Helpers.EmailHelper
                eh.Subject = "Northgate Motor Body - Quotation"
                eh.Body = "Please see the attached document(s) relating to your quotation."

                'Add Attachments
                Dim myResult As Structures.JobHelperResult
                ' Only critical errors abort here; other results let the message go ahead.
                myResult = eh.AttachPDFReport(New ZALRONOR.Common.Reports.Quotation.Custom.Report(quoteID))
                If myResult.IsCriticalError Then
                    Return New Structures.CustomMethodError(myResult)
                End If

                ' Add Recipient(s)
                eh.AddRecipient(.EmailAddressTextBox.Value, .ClientContactName)

                'Send Mail
                myResult = eh.OpenOutlookMessage()
                ' As with the attachment, only a critical error from opening the message is
                ' returned as a failure.
                If myResult.IsCriticalError Then
                    Return New Structures.CustomMethodError(myResult)
                End If

                Return New Structures.CustomMethodSuccess
            End With
        End Function

#End Region

    End Class
End Namespace
