Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Structures
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports System.ComponentModel

Namespace Quote.Details

    ''' <summary>
    ''' This class holds event handlers, validation and permission logic for the quote details
    ''' screen. All of its state is read and written through the Configuration passed in.
    ''' </summary>
    Public Class BusinessLogic

        ''' <summary>
        ''' The screen's Configuration, which it shares with the DataBinder, the custom methods and
        ''' the fields. Every handler here reads and writes screen data only through this reference.
        ''' Apart from it, the class keeps only the three per-tab lock flags that the
        ''' RefreshControlPermissions methods compare against.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' The configuration is stored as given. No data or permissions are evaluated here, so the
        ''' fields may still be empty when the instance is built. The first real work happens in an
        ''' event handler or in RefreshState.
        ''' </summary>
        Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' A full refresh on every tab switch re-evaluates data and permissions for the newly shown
        ''' tab.
        ''' </summary>
        Friend Sub TabChanged(ByVal sender As Object, ByVal e As EventArgs)
            ' sender and e are ignored. The newly selected tab is read later from
            ' Fields.Tabs.SelectedTab by the refresh path. For example, RefreshState uses it to
            ' decide which tab's Save button it resets and applies.
            _cfg.Refresh()
        End Sub

        ''' <summary>
        ''' Opens the quote version editor for the current quote. If the editor returns a new
        ''' QuoteID, that quote opens in another Details screen. RefreshState hides the button while
        ''' adding, and the modal lock hides it while any tab is dirty, so QuoteID normally holds a
        ''' saved ID here.
        ''' </summary>
        Public Sub EDITQUOTEVERSIONBUTTON_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                ' OpenDialog returns a ScreenResult once the editor closes. It carries both the
                ' DialogResult and the editor's own Fields object. Only this screen's QuoteID is
                ' passed in, so the editor must load everything else it needs itself.
                Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(QuoteVersion.Editor.Configuration), New QuoteVersion.Editor.SpawnParameters() With {
                    .QuoteID = _cfg.Fields.QuoteID
                })

                ' The cast runs before the Cancel check, so the dialog must return Fields of this
                ' type even when cancelled.
                Dim fields As QuoteVersion.Editor.Fields = CType(result.Fields, QuoteVersion.Editor.Fields)

                ' The Cancel test comes first, so a cancelled dialog's fields are never read. The
                ' new quote opens in a separate screen, and this one stays open.
                If (result.Result <> DialogResult.Cancel) AndAlso (fields.QuoteID.HasValue = True) Then
                    ' GetType(Configuration) names this Details screen's own configuration type.
                    ' The new version therefore opens in a fresh instance of the same screen,
                    ' while this instance keeps showing the quote as it was before the editor ran.
                    MainForm.OpenScreen(GetType(Configuration), New Main.Screens.Quote.Details.SpawnParameters() With {
                        .QuoteID = fields.QuoteID
                    })
                End If

            End With
        End Sub

        ''' <summary>
        ''' The copy editor follows the same flow as the version handler. It opens the dialog with
        ''' the current QuoteID, reads the QuoteID it returns, and opens a Details screen for the
        ''' copy when one is given.
        ''' </summary>
        Public Sub EDITQUOTECOPYBUTTON_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                ' The copy button shares the Add and modal rules of the version button. The
                ' QuoteID handed to the editor is therefore a saved one in normal use.
                Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(QuoteCopy.Editor.Configuration), New QuoteCopy.Editor.SpawnParameters() With {
                    .QuoteID = _cfg.Fields.QuoteID
                })

                ' As in the version handler, this cast runs whether or not the dialog was
                ' cancelled. The copy editor must always return its own Fields type in
                ' ScreenResult.Fields.
                Dim fields As QuoteCopy.Editor.Fields = CType(result.Fields, QuoteCopy.Editor.Fields)

                ' Both conditions must hold: the result is not Cancel and the returned fields
                ' carry a QuoteID. For example, an OK result with an empty QuoteID opens nothing
                ' and leaves this screen unchanged.
                If (result.Result <> DialogResult.Cancel) AndAlso (fields.QuoteID.HasValue = True) Then
                    ' The copy opens in a separate Details screen and this screen is not
                    ' refreshed. Any change the editor made to the source quote shows here only
                    ' after a later refresh.
                    MainForm.OpenScreen(GetType(Configuration), New Main.Screens.Quote.Details.SpawnParameters() With {
                        .QuoteID = fields.QuoteID
                    })
                End If

            End With
        End Sub

        ''' <summary>
        ''' The pre-navigation hook can veto opening the dialog, and a hook exception also stops it.
        ''' The post-navigation hook runs only when the dialog was not cancelled. Unlike version and
        ''' copy, no QuoteID check is made on the result.
        ''' </summary>
        Public Sub EDITQUOTETOJOBBUTTON_Click(sender As Object, e As EventArgs)
            ' Runs a pre-navigation hook, then opens the quote-to-job dialog, then passes the
            ' dialog's fields to a post-navigation hook. Each hook call has its own Try, so a
            ' failure in either one is logged and ends the handler without an unhandled exception.
            With _cfg.Fields
                Try
                    ' The hook result is kept on _cfg.CustomMethodResult rather than in a local.
                    ' It stays readable on the configuration after this handler returns, and the
                    ' post-navigation call later replaces it.
                    _cfg.CustomMethodResult = _cfg.CustomMethods.EDITQUOTETOJOBBUTTON_PreNav(sender, e)

                    ' A hook that reports failure ends the handler before the dialog opens. A
                    ' message appears only when the hook supplied one, so a hook can also refuse
                    ' without telling the user.
                    If Not _cfg.CustomMethodResult.Success Then
                        If _cfg.CustomMethodResult.HasUserErrorMessage Then
                            RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserErrorMessage)
                        End If
                        Exit Sub
                    End If
                Catch ex As Exception
                    ' The exception is logged under this handler's name. No message box is shown
                    ' here, and the Exit Sub below keeps the dialog from opening.
                    MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Quote\Quote.Details\BusinessLogic.vb", "EDITQUOTETOJOBBUTTON_Click")
                    Exit Sub
                End Try

                ' The dialog receives only the current QuoteID. RefreshState hides this button
                ' while adding and for the New, Accepted, Cancelled and Rejected statuses, and the
                ' modal lock hides it while dirty. It therefore opens only for a saved, clean
                ' quote.
                Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(QuoteToJob.Editor.Configuration), New QuoteToJob.Editor.SpawnParameters() With {
                    .QuoteID = _cfg.Fields.QuoteID
                })

                ' A cancelled dialog ends the handler. The post-navigation hook is not called and
                ' this screen is not refreshed.
                If result.Result <> DialogResult.Cancel Then

                    Try
                        ' The cast of the dialog's Fields runs inside the Try. A Fields object of
                        ' another type therefore ends up in the Catch below and is logged, rather
                        ' than escaping the handler.
                        _cfg.CustomMethodResult = _cfg.CustomMethods.EDITQUOTETOJOBBUTTON_PostNav(sender, e, CType(result.Fields, QuoteToJob.Editor.Fields))

                        ' The message is shown whenever one exists, even when the hook reports
                        ' success.
                        If _cfg.CustomMethodResult.HasUserErrorMessage Then
                            RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserErrorMessage)
                        End If
                    Catch ex As Exception
                        ' A post-navigation failure is logged under the same handler name as a
                        ' pre-navigation failure. The log entry alone does not show which hook
                        ' failed.
                        MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Quote\Quote.Details\BusinessLogic.vb", "EDITQUOTETOJOBBUTTON_Click")
                        Exit Sub
                    End Try
                End If

            End With
        End Sub

        ''' <summary>
        ''' The job list is filtered by this quote. The button shows only for a saved quote that has
        ''' a job.
        ''' </summary>
        Public Sub MAIN_VIEWJOBBUTTON_Click(sender As Object, e As EventArgs)
            ' Opens the job list as an ordinary screen, not a dialog, so nothing comes back and
            ' this screen stays open without refreshing. RefreshState hides the button while
            ' adding and when the quote has no job.
            With _cfg.Fields
                App.MainForm.OpenScreen(GetType(Job.List.Configuration), New ZALRONOR.Main.Screens.Job.List.SpawnParameters() With {
                    .QuoteID = _cfg.Fields.QuoteID
                })
            End With
        End Sub

        ''' <summary>
        ''' The client comes from the combo, not the saved record. While the Main tab is dirty this
        ''' button is hidden, so the combo normally holds the saved client.
        ''' </summary>
        Public Sub MAIN_EDITCLIENTBUTTON_Click(sender As Object, e As EventArgs)
            ' The combo's SelectedValue is passed straight through as the ClientID and is empty
            ' when no client is chosen. RefreshState hides the button while adding, so on a saved
            ' quote a client is normally selected here.
            With _cfg.Fields
                App.MainForm.OpenScreen(GetType(Client.Details.Configuration), New Client.Details.SpawnParameters() With {
                    .ClientID = _cfg.Fields.ClientIDComboBox.SelectedValue
                })
            End With
        End Sub

        ''' <summary>
        ''' All the e-mailing work is done by the custom method. This handler only shows any message
        ''' the method returns and logs any exception it throws.
        ''' </summary>
        Public Sub EmailQuoteButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                Try
                    ' The result replaces whatever an earlier hook left on the configuration.
                    _cfg.CustomMethodResult = _cfg.CustomMethods.EmailQuoteButton_Click(sender, e)

                    ' The message is shown whether the hook succeeded or failed, so a hook can
                    ' report success text through UserErrorMessage.
                    If _cfg.CustomMethodResult.HasUserErrorMessage Then
                        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserErrorMessage)
                    End If
                Catch ex As Exception
                    ' An exception from the hook is logged under this handler's name and the click
                    ' ends quietly. The screen is not refreshed.
                    MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Quote\Quote.Details\BusinessLogic.vb", "EmailQuoteButton_Click")
                    Exit Sub
                End Try
            End With
        End Sub

        ''' <summary>
        ''' The confirmation, status change and refresh all happen inside MarkAsRejected. Its result
        ''' is not used here.
        ''' </summary>
        Public Sub MarkAsRejectedButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                ' MarkAsRejected returns a Boolean that this handler does not read. MarkAsRejected
                ' already shows any error and refreshes the screen on both paths.
                _cfg.BusinessLogic.MarkAsRejected()
            End With
        End Sub

        ''' <summary>
        ''' Delegates to CancelQuote, which asks for confirmation, runs the cancel and status
        ''' procedures and refreshes the screen. Nothing further is needed here.
        ''' </summary>
        Public Sub CancelQuoteButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                ' The Boolean from CancelQuote is discarded. Any error was already shown inside
                ' CancelQuote.
                _cfg.BusinessLogic.CancelQuote()
            End With
        End Sub

        ''' <summary>
        ''' Choosing the file location is left entirely to the custom method. RefreshState hides
        ''' this button while adding, once the quote is sent, and for the Accepted, Cancelled and
        ''' Rejected statuses.
        ''' </summary>
        Public Sub Main_FileLocationSelectorButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                Try
                    ' RefreshState is not called after the hook. The view-folder button's
                    ' visibility, which RefreshState bases on FileLocationTextBox, is therefore
                    ' recomputed only on the next refresh.
                    _cfg.CustomMethodResult = _cfg.CustomMethods.Main_FileLocationSelectorButton_Click(sender, e)

                    If _cfg.CustomMethodResult.HasUserErrorMessage Then
                        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserErrorMessage)
                    End If
                Catch ex As Exception
                    ' An exception is logged under this handler's name and the click ends with no
                    ' message box.
                    MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Quote\Quote.Details\BusinessLogic.vb", "Main_FileLocationSelectorButton_Click")
                    Exit Sub
                End Try
            End With
        End Sub

        ''' <summary>
        ''' The button is hidden when there is no file location, so the value is normally set when
        ''' this runs.
        ''' </summary>
        Public Sub Main_ExtViewFileFolderButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                ' The box's Value is cast to String and passed to MainFormHelpers.ViewItem.
                ' RefreshState hides this button when Value is Nothing, so the helper normally
                ' receives a filled-in location.
                MainFormHelpers.ViewItem(CType(.FileLocationTextBox.Value, String))
            End With
        End Sub

        ''' <summary>
        ''' Handles the screen's keyboard shortcuts in one ElseIf chain, so each key press runs at
        ''' most one branch. F7 and F8 move focus between controls. F12 and F11 focus the selected
        ''' tab's Save or Cancel button. Alt+S and Alt+C also run those buttons' handlers.
        ''' </summary>
        Public Sub KeyDown(ByVal e As KeyEventArgs)
            With _cfg
                ' F7 and F8 both call _cfg.SelectNextControl from the focused control. They differ
                ' only in the Boolean they pass.
                If e.KeyCode = Keys.F7 Then
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                ElseIf e.KeyCode = Keys.F8 Then
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                ElseIf e.KeyCode = Keys.F12 Then
                    ' F12 and F11 only move focus to the current tab's Save or Cancel button.
                    ' Alt+S and Alt+C also run the handler. The tab names must match those used in
                    ' SetScreenTabModalPermissionType.
                    If .Fields.Tabs.SelectedTab = "Main" Then _cfg.Fields.MainSaveButton.Select()
                    ' Tab names are compared as literals. When the Quotation tab is selected, none
                    ' of the three tests match, so F12 does nothing there; that tab has no Save
                    ' button.
                    If .Fields.Tabs.SelectedTab = "QuoteItem" Then _cfg.Fields.QuoteItemSaveButton.Select()
                    If .Fields.Tabs.SelectedTab = "QuoteOption" Then _cfg.Fields.QuoteOptionSaveButton.Select()
                ElseIf e.Alt And (e.KeyCode = Keys.S) Then
                    ' Each Alt shortcut acts only when its button is currently enabled and its own
                    ' tab is selected. Focus is moved to the button before the handler runs.
                    If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "Main" Then
                        ' Focus moves first, so the button rather than the edited control is
                        ' active when the save runs.
                        .Fields.MainSaveButton.Select()
                        ' The handler is called with Nothing for sender and e.
                        ' MainSaveButton_Click reads neither of them and repeats the Enabled check
                        ' itself.
                        .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                    End If

                    ' The item save runs only when QuoteItem_RefreshControlPermissions has enabled
                    ' the button. That needs a dirty screen or grid and a valid item grid.
                    If .Fields.QuoteItemSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "QuoteItem" Then
                        .Fields.QuoteItemSaveButton.Select()
                        .BusinessLogic.QuoteItemSaveButton_Click(Nothing, Nothing)
                    End If

                    ' The option tab follows the same rule. The three tests are separate Ifs, but
                    ' only one tab can be selected at a time, so at most one save runs per key
                    ' press.
                    If .Fields.QuoteOptionSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "QuoteOption" Then
                        .Fields.QuoteOptionSaveButton.Select()
                        .BusinessLogic.QuoteOptionSaveButton_Click(Nothing, Nothing)
                    End If

                ElseIf e.KeyCode = Keys.F11 Then
                    ' F11 only moves focus. Cancelling still needs a click or Alt+C.
                    If .Fields.Tabs.SelectedTab = "Main" Then _cfg.Fields.MainCancelButton.Select()
                    If .Fields.Tabs.SelectedTab = "QuoteItem" Then _cfg.Fields.QuoteItemCancelButton.Select()
                    If .Fields.Tabs.SelectedTab = "QuoteOption" Then _cfg.Fields.QuoteOptionCancelButton.Select()
                ElseIf e.Alt And (e.KeyCode = Keys.C) Then
                    If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "Main" Then
                        .Fields.MainCancelButton.Select()
                        ' All three Alt+C branches call the same CancelButton_Click. That handler
                        ' decides between closing and refreshing by QuoteID, not by the selected
                        ' tab.
                        .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If

                    If .Fields.QuoteItemCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "QuoteItem" Then
                        .Fields.QuoteItemCancelButton.Select()
                        ' The item Cancel button shows only while that tab is modal or while
                        ' adding, so Alt+C here does nothing on a clean saved quote.
                        .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If

                    If .Fields.QuoteOptionCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "QuoteOption" Then
                        .Fields.QuoteOptionCancelButton.Select()
                        ' The option tab uses the same shared cancel handler. Its Cancel button
                        ' follows the same modal-or-adding rule.
                        .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If

                End If
            End With
        End Sub

        ''' <summary>
        ''' The grid is initialised only on first show. Its state permissions are applied before
        ''' deciding whether to reload.
        ''' </summary>
        Public Sub RefreshGrids_QuoteItemTab(sender As Object, e As EventArgs)
            ' Initialise runs only once per grid. Later visits to the tab skip it because
            ' IsInitialised is then True.
            If Not _cfg.Fields.QuoteItemGrid.IsInitialised Then _cfg.Fields.QuoteItemGrid.Initialise()
            ' Column state permissions are set before any reload. Rows bound by the reload below
            ' therefore appear with the current read-only and hidden column rules already in
            ' place.
            _cfg.BusinessLogic.RefreshState_QuoteItemGrid()

            ' Don't refresh if the screen is already initialised and the grid is not dirty
            If (_cfg.IsInitialised = True) AndAlso
               (_cfg.Fields.QuoteItemGrid.IsDirty = False) AndAlso
               QuoteItemGrid_DATA.IsValid() Then
            Else
                ' The Then branch is empty, so the reload happens in the remaining cases: the
                ' screen is not yet initialised, the grid is dirty, or QuoteItemGrid_DATA reports
                ' itself not valid. For example, a clean grid on an initialised screen with valid
                ' data is left as it is.
                _cfg.DataBinder.Refresh_QuoteItemGrid()
            End If
        End Sub

        ''' <summary>
        ''' Follows the item tab's pattern for the option grid: initialise once, apply column state,
        ''' then reload only when needed.
        ''' </summary>
        Public Sub RefreshGrids_QuoteOptionTab(sender As Object, e As EventArgs)
            If Not _cfg.Fields.QuoteOptionGrid.IsInitialised Then _cfg.Fields.QuoteOptionGrid.Initialise()
            ' State permissions are applied before the reload decision, as for the item grid.
            _cfg.BusinessLogic.RefreshState_QuoteOptionGrid()

            ' Don't refresh if the screen is already initialised and the grid is not dirty
            If (_cfg.IsInitialised = True) AndAlso
               (_cfg.Fields.QuoteOptionGrid.IsDirty = False) AndAlso
               QuoteOptionGrid_DATA.IsValid() Then
            Else
                ' Reached when the screen is not yet initialised, the option grid is dirty, or
                ' QuoteOptionGrid_DATA is not valid.
                _cfg.DataBinder.Refresh_QuoteOptionGrid()
            End If
        End Sub

        ''' <summary>
        ''' Sets status-based permissions on the item grid and three of its columns. It resets them,
        ''' raises them for Sent, Accepted, Cancelled or Rejected, then applies only the columns.
        ''' For example, a sent quote with the New status gets a read-only grid, read-only
        ''' ItemTypeID and Notes, and a hidden Delete column.
        ''' </summary>
        Public Sub RefreshState_QuoteItemGrid()
            Try
                With _cfg.Fields
                    ' GetState reads Fields at the moment of the call. The rules therefore follow
                    ' the status and IsSent values the screen currently holds.
                    Dim state As State = Me.GetState

                    ' All resets come before the conditional lines because those lines only ever
                    ' set ReadOnly or NotVisible and never clear them. Without the reset, a
                    ' restriction from an earlier status would remain after the status changes.
                    .QuoteItemGrid.ControlPermissions.ResetState()
                    Fields.QuoteItemGrid_Columns.DeleteButton.ControlPermissions.ResetState()
                    Fields.QuoteItemGrid_Columns.ItemTypeID.ControlPermissions.ResetState()
                    Fields.QuoteItemGrid_Columns.Notes.ControlPermissions.ResetState()

                    ' The item grid becomes wholly read-only once the quote is sent. The option
                    ' grid does not, which leaves its IsConfirmed column editable after sending.
                    If state.IsSent = True Then .QuoteItemGrid.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    ' Each status line writes the same ReadOnly value. When several flags are true
                    ' at once, the result does not depend on their order.
                    If state.QuoteStatusID_Accepted = True Then .QuoteItemGrid.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If state.QuoteStatusID_Cancelled = True Then .QuoteItemGrid.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If state.QuoteStatusID_Rejected = True Then .QuoteItemGrid.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    ' The item columns are locked under the same four conditions as the grid as a
                    ' whole.
                    If state.IsSent = True Then Fields.QuoteItemGrid_Columns.ItemTypeID.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If state.IsSent = True Then Fields.QuoteItemGrid_Columns.Notes.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If state.QuoteStatusID_Accepted = True Then Fields.QuoteItemGrid_Columns.ItemTypeID.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If state.QuoteStatusID_Accepted = True Then Fields.QuoteItemGrid_Columns.Notes.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If state.QuoteStatusID_Cancelled = True Then Fields.QuoteItemGrid_Columns.ItemTypeID.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If state.QuoteStatusID_Cancelled = True Then Fields.QuoteItemGrid_Columns.Notes.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If state.QuoteStatusID_Rejected = True Then Fields.QuoteItemGrid_Columns.ItemTypeID.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If state.QuoteStatusID_Rejected = True Then Fields.QuoteItemGrid_Columns.Notes.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    ' Delete is hidden rather than made read-only, so a locked quote shows no
                    ' delete control at all.
                    If state.IsSent = True Then Fields.QuoteItemGrid_Columns.DeleteButton.ControlPermissions.StatePermissionType = PermissionType.NotVisible

                    If state.QuoteStatusID_Accepted = True Then Fields.QuoteItemGrid_Columns.DeleteButton.ControlPermissions.StatePermissionType = PermissionType.NotVisible

                    If state.QuoteStatusID_Cancelled = True Then Fields.QuoteItemGrid_Columns.DeleteButton.ControlPermissions.StatePermissionType = PermissionType.NotVisible

                    If state.QuoteStatusID_Rejected = True Then Fields.QuoteItemGrid_Columns.DeleteButton.ControlPermissions.StatePermissionType = PermissionType.NotVisible

                    ' Column permissions take effect here. The grid's own state type is applied
                    ' later, by QuoteItem_RefreshControlPermissions.
                    Fields.QuoteItemGrid_Columns.DeleteButton.ControlPermissions.ApplyPermissionType()
                    Fields.QuoteItemGrid_Columns.ItemTypeID.ControlPermissions.ApplyPermissionType()
                    Fields.QuoteItemGrid_Columns.Notes.ControlPermissions.ApplyPermissionType()
                End With
            Catch ex As ScreenDataException
                ' A ScreenDataException keeps its own error type and user message. Any other
                ' exception is recorded as InvalidCodeLogic with its stack trace.
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                ' For an unexpected exception, the stack trace goes in as the parameter text and
                ' no user message is passed.
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
            Finally
                ' This checks the abort flag whether it was set here or earlier, so an abort left
                ' pending by other code is also reported here.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, , "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Quote\Quote.Details\BusinessLogic.vb", "RefreshState_QuoteItemGrid")
            End Try
        End Sub

        ''' <summary>
        ''' The rules differ from the item grid. Sending makes only Notes and PriceExcVAT read-only
        ''' and hides Delete. The whole grid and IsConfirmed lock only when the quote is Accepted,
        ''' Cancelled or Rejected.
        ''' </summary>
        Public Sub RefreshState_QuoteOptionGrid()
            ' Sets status-based permissions on the option grid and four of its columns, using the
            ' same reset, raise and apply sequence as the item grid. For example, an Accepted
            ' quote gets a read-only grid, read-only Notes, PriceExcVAT and IsConfirmed, and a
            ' hidden Delete column.
            Try
                With _cfg.Fields
                    ' State is read from the current Fields, as in the item grid method.
                    Dim state As State = Me.GetState

                    ' The grid and all four columns are reset before the rules, because the rules
                    ' below only raise restrictions and never lower them.
                    .QuoteOptionGrid.ControlPermissions.ResetState()
                    Fields.QuoteOptionGrid_Columns.DeleteButton.ControlPermissions.ResetState()
                    Fields.QuoteOptionGrid_Columns.Notes.ControlPermissions.ResetState()
                    Fields.QuoteOptionGrid_Columns.PriceExcVAT.ControlPermissions.ResetState()
                    Fields.QuoteOptionGrid_Columns.IsConfirmed.ControlPermissions.ResetState()

                    ' IsSent is not among the grid-level rules. A sent quote whose status is not
                    ' Accepted, Cancelled or Rejected keeps an editable option grid.
                    If state.QuoteStatusID_Accepted = True Then .QuoteOptionGrid.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If state.QuoteStatusID_Cancelled = True Then .QuoteOptionGrid.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If state.QuoteStatusID_Rejected = True Then .QuoteOptionGrid.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    ' On a sent quote only Notes and PriceExcVAT lock, so IsConfirmed stays
                    ' editable.
                    If state.IsSent = True Then Fields.QuoteOptionGrid_Columns.Notes.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If state.IsSent = True Then Fields.QuoteOptionGrid_Columns.PriceExcVAT.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If state.QuoteStatusID_Accepted = True Then Fields.QuoteOptionGrid_Columns.Notes.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If state.QuoteStatusID_Accepted = True Then Fields.QuoteOptionGrid_Columns.PriceExcVAT.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    ' IsConfirmed locks only for the three closing statuses, never for Sent alone.
                    If state.QuoteStatusID_Accepted = True Then Fields.QuoteOptionGrid_Columns.IsConfirmed.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If state.QuoteStatusID_Cancelled = True Then Fields.QuoteOptionGrid_Columns.Notes.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If state.QuoteStatusID_Cancelled = True Then Fields.QuoteOptionGrid_Columns.PriceExcVAT.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If state.QuoteStatusID_Cancelled = True Then Fields.QuoteOptionGrid_Columns.IsConfirmed.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If state.QuoteStatusID_Rejected = True Then Fields.QuoteOptionGrid_Columns.Notes.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If state.QuoteStatusID_Rejected = True Then Fields.QuoteOptionGrid_Columns.PriceExcVAT.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If state.QuoteStatusID_Rejected = True Then Fields.QuoteOptionGrid_Columns.IsConfirmed.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    ' Sending hides the Delete column even though the grid stays editable. Options
                    ' on a sent quote can be confirmed but not removed.
                    If state.IsSent = True Then Fields.QuoteOptionGrid_Columns.DeleteButton.ControlPermissions.StatePermissionType = PermissionType.NotVisible

                    If state.QuoteStatusID_Accepted = True Then Fields.QuoteOptionGrid_Columns.DeleteButton.ControlPermissions.StatePermissionType = PermissionType.NotVisible

                    If state.QuoteStatusID_Cancelled = True Then Fields.QuoteOptionGrid_Columns.DeleteButton.ControlPermissions.StatePermissionType = PermissionType.NotVisible

                    If state.QuoteStatusID_Rejected = True Then Fields.QuoteOptionGrid_Columns.DeleteButton.ControlPermissions.StatePermissionType = PermissionType.NotVisible

                    ' The four columns are applied here. The grid's own type waits for
                    ' QuoteOption_RefreshControlPermissions.
                    Fields.QuoteOptionGrid_Columns.DeleteButton.ControlPermissions.ApplyPermissionType()
                    Fields.QuoteOptionGrid_Columns.Notes.ControlPermissions.ApplyPermissionType()
                    Fields.QuoteOptionGrid_Columns.PriceExcVAT.ControlPermissions.ApplyPermissionType()
                    Fields.QuoteOptionGrid_Columns.IsConfirmed.ControlPermissions.ApplyPermissionType()
                End With
            Catch ex As ScreenDataException
                ' A ScreenDataException keeps its own error type, parameter text and user message
                ' when the screen is aborted.
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
            Finally
                ' The abort flag is checked on every exit path, so an abort set before this method
                ' ran is reported here too.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, , "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Quote\Quote.Details\BusinessLogic.vb", "RefreshState_QuoteOptionGrid")
            End Try
        End Sub

        ''' <summary>
        ''' This recomputes the row's ISVALID flag, which QuoteItemGrid_IsValid reads. The
        ''' permission refresh runs even when row is Nothing.
        ''' </summary>
        Public Sub QuoteItemGrid_GridChanged(sender As Object, row As GridRow)
            ' A Nothing row skips the validity update but still reaches the permission refresh.
            If Not row Is Nothing Then
                ' The row's validity is recomputed by QuoteItemGrid_RowIsValid and stored on the
                ' row itself. For example, a new row with no ItemTypeID is stored as False, and
                ' QuoteItemGrid_IsValid then keeps the Save button hidden.
                row.Value(Fields.QuoteItemGrid_Columns.COLUMN_ISVALID) = QuoteItemGrid_RowIsValid(row)
            End If
            ' Passing Grid tells QuoteItem_RefreshControlPermissions that the grid was edited. On
            ' the change from clean to dirty it then locks the AdditionalNotes box rather than the
            ' grid.
            QuoteItem_RefreshControlPermissions(UserInteractionType.Grid, _cfg.Fields.QuoteItemGrid.Name)
        End Sub

        ''' <summary>
        ''' Follows the item grid: store the row's validity flag, then refresh the tab's
        ''' permissions.
        ''' </summary>
        Public Sub QuoteOptionGrid_GridChanged(sender As Object, row As GridRow)
            If Not row Is Nothing Then
                ' QuoteOptionGrid_RowIsValid checks PriceExcVAT, so a missing or negative price
                ' stores False.
                row.Value(Fields.QuoteOptionGrid_Columns.COLUMN_ISVALID) = QuoteOptionGrid_RowIsValid(row)
            End If
            ' QuoteOption_RefreshControlPermissions does not branch on the interaction type. Grid
            ' is passed only to fit the shared signature.
            QuoteOption_RefreshControlPermissions(UserInteractionType.Grid, _cfg.Fields.QuoteOptionGrid.Name)
        End Sub

        ''' <summary>
        ''' Every new row is stamped with this quote's QuoteID so that it saves under this quote.
        ''' The ItemTypeID list is rebound only for new rows. Existing rows keep the combo's
        ''' previous binding.
        ''' </summary>
        Public Sub QuoteItemGrid_CellEditorInitialised(sender As Object, column As GridColumn, row As GridRow)
            ' Runs when a cell editor opens on the item grid. New rows are stamped with the
            ' quote's ID. For the ItemTypeID column on a new row, the item type list is reloaded.
            With _cfg.Fields
                ' A row with no QuoteItemID has not been saved yet.
                If row.Value(Fields.QuoteItemGrid_Columns.QuoteItemID) Is Nothing Then
                    ' A QuoteID already on the row is never overwritten. While adding, .QuoteID
                    ' has no value, but RefreshState hides this tab then, so rows are not edited
                    ' without a saved quote.
                    If row.Value(Fields.QuoteItemGrid_Columns.QuoteID) Is Nothing Then row.Value(Fields.QuoteItemGrid_Columns.QuoteID) = .QuoteID
                End If

                ' Only the ItemTypeID column needs extra setup. Every other column gets nothing
                ' beyond the QuoteID stamp.
                Select Case column.ColumnName
                    Case Fields.QuoteItemGrid_Columns.ItemTypeID.ColumnName
                        If row.Value(Fields.QuoteItemGrid_Columns.QuoteItemID) Is Nothing Then
                            ' The lookup returns a CacheItem whose Success flag is checked, and
                            ' whose Data is bound, below.
                            Dim itemTypes As ZALRONOR.Common.DAL.Framework.CacheItem = RENNONOR.DataLayer.ItemType.Get(True)
                            ' A failed lookup throws out of this handler. Nothing here catches it.
                            If itemTypes.Success = False Then Throw New ScreenDataException(itemTypes, False)
                            ' The fresh list is bound to the grid's combo only for new rows. The
                            ' choices offered reflect the item types at the moment the row is
                            ' first edited.
                            .QuoteItemGrid.RebindCombo(itemTypes.Data)
                        End If
                End Select
            End With
        End Sub

        ''' <summary>
        ''' Option rows need only the QuoteID stamp, because there is no combo column to rebind.
        ''' </summary>
        Public Sub QuoteOptionGrid_CellEditorInitialised(sender As Object, column As GridColumn, row As GridRow)
            With _cfg.Fields
                ' A row with no QuoteOptionID is treated as new.
                If row.Value(Fields.QuoteOptionGrid_Columns.QuoteOptionID) Is Nothing Then
                    ' As for items, a QuoteID already on the row is kept.
                    If row.Value(Fields.QuoteOptionGrid_Columns.QuoteID) Is Nothing Then row.Value(Fields.QuoteOptionGrid_Columns.QuoteID) = .QuoteID
                End If
            End With
        End Sub

        ''' <summary>
        ''' Handles grid button clicks by name. Only the delete button is acted on; any other name
        ''' falls through the Select Case and does nothing.
        ''' </summary>
        Public Sub QuoteItemGrid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
            With _cfg.Fields
                Select Case buttonName
                    ' This literal must match the name the grid reports for its delete button
                    ' column.
                    Case "QUOTEITEMGRID_DELETEBUTTON"
                        ' A row that is not marked as added yet has no QuoteItemID cannot be
                        ' deleted, and is reported instead. The checks use CurrentRow(False), not
                        ' the row argument.
                        If .QuoteItemGrid.CurrentRow(False).IsAdded = False AndAlso (.QuoteItemGrid.CurrentRow(False).Value(Fields.QuoteItemGrid_Columns.QuoteItemID) Is Nothing) Then
                            ' After this message the row stays in place and nothing is marked
                            ' dirty.
                            RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database")
                        Else
                            ' A row with no ID, either Nothing or DBNull, has never been saved, so
                            ' it is removed at once. A saved row is only flagged through
                            ' COLUMN_ISDELETED. Pressing Delete again clears the flag, so the
                            ' deletion happens on the next save and can be undone until then.
                            If (.QuoteItemGrid.CurrentRow(False).Value(Fields.QuoteItemGrid_Columns.QuoteItemID) Is Nothing) OrElse (.QuoteItemGrid.CurrentRow(False).Value(Fields.QuoteItemGrid_Columns.QuoteItemID) Is DBNull.Value) Then
                                ' An unsaved row is removed from the grid at once, so nothing
                                ' about it is sent to the database.
                                .QuoteItemGrid.DeleteCurrentRow()
                            Else
                                ' Not applied to the current COLUMN_ISDELETED value toggles it.
                                ' For example, False becomes True on the first click and goes back
                                ' to False on the second.
                                .QuoteItemGrid.CurrentRow(False).Value(Fields.QuoteItemGrid_Columns.COLUMN_ISDELETED) = Not .QuoteItemGrid.CurrentRow(False).Value(Fields.QuoteItemGrid_Columns.COLUMN_ISDELETED)
                            End If
                            ' The current row is repainted after the change, so its display
                            ' follows the new deletion flag or the removal.
                            .QuoteItemGrid.RepaintCurrentRow()
                            ' The grid is set dirty, and GridChanged is rerun, so validity and the
                            ' modal lock follow the change. After DeleteCurrentRow, the current
                            ' row passed here may be Nothing, which GridChanged allows.
                            .QuoteItemGrid.IsDirty = True
                            ' The grid is passed as sender, and the row current after the change
                            ' is passed as the row.
                            QuoteItemGrid_GridChanged(.QuoteItemGrid, .QuoteItemGrid.CurrentRow(False))
                        End If
                End Select
            End With
        End Sub

        ''' <summary>
        ''' Mirrors the item delete handler for the option grid, keyed on its own button name and on
        ''' QuoteOptionID.
        ''' </summary>
        Public Sub QuoteOptionGrid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
            With _cfg.Fields
                Select Case buttonName
                    Case "QUOTEOPTIONGRID_DELETEBUTTON"
                        ' A row that is not marked as added and has no QuoteOptionID gets a
                        ' message instead of a delete.
                        If .QuoteOptionGrid.CurrentRow(False).IsAdded = False AndAlso (.QuoteOptionGrid.CurrentRow(False).Value(Fields.QuoteOptionGrid_Columns.QuoteOptionID) Is Nothing) Then
                            RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database")
                        Else
                            If (.QuoteOptionGrid.CurrentRow(False).Value(Fields.QuoteOptionGrid_Columns.QuoteOptionID) Is Nothing) OrElse (.QuoteOptionGrid.CurrentRow(False).Value(Fields.QuoteOptionGrid_Columns.QuoteOptionID) Is DBNull.Value) Then
                                ' A row without a saved ID leaves the grid at once.
                                .QuoteOptionGrid.DeleteCurrentRow()
                            Else
                                ' A saved row only has its deletion flag flipped. The database
                                ' delete waits for the next save.
                                .QuoteOptionGrid.CurrentRow(False).Value(Fields.QuoteOptionGrid_Columns.COLUMN_ISDELETED) = Not .QuoteOptionGrid.CurrentRow(False).Value(Fields.QuoteOptionGrid_Columns.COLUMN_ISDELETED)
                            End If
                            .QuoteOptionGrid.RepaintCurrentRow()
                            ' Marking the grid dirty lets QuoteOption_RefreshControlPermissions
                            ' switch on the modal lock and show the Save and Cancel buttons.
                            .QuoteOptionGrid.IsDirty = True
                            ' Recomputes the current row's validity and refreshes the option tab's
                            ' permissions.
                            QuoteOptionGrid_GridChanged(.QuoteOptionGrid, .QuoteOptionGrid.CurrentRow(False))
                        End If
                End Select
            End With
        End Sub

        ''' <summary>
        ''' Shows a row's save error when its error-button cell is clicked. Only that column reacts,
        ''' and only on rows whose error flag is set.
        ''' </summary>
        Friend Sub QuoteItemGrid_RowClick(sender As Object, column As GridColumn, row As GridRow)
            With _cfg.Fields
                ' CBool of a Nothing flag gives False, so a row without an error flag shows
                ' nothing.
                If (column.Equals(Fields.QuoteItemGrid_Columns.COLUMN_ERRORBUTTON) AndAlso CBool(row.Value(Fields.QuoteItemGrid_Columns.COLUMN_ERRORFLAG))) Then
                    ' Comparing with "" treats Nothing as empty, so a missing error text also gets
                    ' the fallback message.
                    If (row.Value(Fields.QuoteItemGrid_Columns.COLUMN_ERRORTEXT) <> "") Then
                        ' The stored error text is shown as it is.
                        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(CStr(row.Value(Fields.QuoteItemGrid_Columns.COLUMN_ERRORTEXT)))
                    Else
                        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK("The error message could not be retrieved")
                    End If
                End If
            End With
        End Sub

        ''' <summary>
        ''' Shows a row's save error for the option grid, in the same way as for items.
        ''' </summary>
        Friend Sub QuoteOptionGrid_RowClick(sender As Object, column As GridColumn, row As GridRow)
            With _cfg.Fields
                ' Clicks on other columns, or on rows without the error flag, are ignored.
                If (column.Equals(Fields.QuoteOptionGrid_Columns.COLUMN_ERRORBUTTON) AndAlso CBool(row.Value(Fields.QuoteOptionGrid_Columns.COLUMN_ERRORFLAG))) Then
                    If (row.Value(Fields.QuoteOptionGrid_Columns.COLUMN_ERRORTEXT) <> "") Then
                        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(CStr(row.Value(Fields.QuoteOptionGrid_Columns.COLUMN_ERRORTEXT)))
                    Else
                        ' Fallback text used when the stored error is empty or Nothing.
                        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK("The error message could not be retrieved")
                    End If
                End If
            End With
        End Sub

        ''' <summary>
        ''' Each field change marks the screen dirty and refreshes Main permissions. That refresh
        ''' puts the main form into modal mode on the first edit. Any exception aborts and closes
        ''' the screen.
        ''' </summary>
        Public Sub BuildTypeIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            ' Wrapped so that any failure while refreshing permissions aborts and closes the
            ' screen, rather than leaving a half-updated screen.
            Try
                With _cfg.Fields
                    ' DataBinder.IsDirty is the flag Main_RefreshControlPermissions reads as
                    ' isModal. Setting it before the call means the first change to this combo
                    ' triggers the modal lock.
                    _cfg.DataBinder.IsDirty = True
                    ' Main_RefreshControlPermissions does not read the interaction type.
                    ' SingleControl only fits the shared signature.
                    Main_RefreshControlPermissions(UserInteractionType.SingleControl)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
            Finally
                ' The Finally runs on every exit, so an abort set in either Catch is reported
                ' under this handler's name.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, , "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Quote\Quote.Details\BusinessLogic.vb", "BuildTypeIDComboBox_SelectedValueChanged")
            End Try
        End Sub

        ''' <summary>
        ''' Plain Main field handler for the cab type combo: mark the screen dirty and refresh Main
        ''' permissions.
        ''' </summary>
        Public Sub CabTypeIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields
                    ' Any value change marks the screen dirty, including a change back to the
                    ' original value.
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.SingleControl)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
            Finally
                ' Reports any pending abort under this handler's name.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, , "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Quote\Quote.Details\BusinessLogic.vb", "CabTypeIDComboBox_SelectedValueChanged")
            End Try
        End Sub

        ''' <summary>
        ''' The contact is cleared first because it belongs to the previous client. The contact list
        ''' is then reloaded for the new client, or the combo is made read-only when there is no
        ''' client.
        ''' </summary>
        Public Sub ClientIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            ' Handles a client change by clearing and reloading the dependent contact combo. Any
            ' failure, including an unsuccessful contact lookup, aborts and closes the screen.
            Try
                With _cfg.Fields
                    ' This runs before events are suppressed. If the combo raises its change
                    ' event, ClientContactIDComboBox_SelectedValueChanged runs and clears the
                    ' e-mail address as well.
                    .ClientContactIDComboBox.SelectedValue = Nothing
                    If .ClientIDComboBox.SelectedValue.HasValue = True Then
                        ' The contact combo's dependency permission is set here. It is separate
                        ' from the state permission that RefreshState sets, so on a sent quote the
                        ' combo can still stay read-only.
                        .ClientContactIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                        ' The third argument is True only while adding a quote.
                        SCREENDATA.ClientContactIDComboBox_CACHEITEM = RENNONOR.DataLayer.Contact_SimpleList.Get(.ClientIDComboBox.SelectedValue, Nothing, Not .QuoteID.HasValue, Nothing)
                        ' The failed CacheItem is wrapped in a ScreenDataException and caught
                        ' below. The screen is then aborted with that item's error details.
                        If SCREENDATA.ClientContactIDComboBox_CACHEITEM.Success = False Then Throw New ScreenDataException(SCREENDATA.ClientContactIDComboBox_CACHEITEM, False)
                        ' Events are suppressed while the combo is repopulated, so filling the
                        ' list does not run the contact change handler. The flag is set back to
                        ' False straight afterwards.
                        WFSV.IsSuppressEvents = True
                        ' CONTACTID supplies the stored value and CONTACTSHORTNAME the shown text.
                        .ClientContactIDComboBox.Initialize(SCREENDATA.ClientContactIDComboBox_CACHEITEM.Data,
                                                            ZALRONOR.Common.DAL.Silos.Contact_SimpleList.Fields.CONTACTID,
                                                            ZALRONOR.Common.DAL.Silos.Contact_SimpleList.Fields.CONTACTSHORTNAME
                                                           )
                        WFSV.IsSuppressEvents = False
                    Else
                        ' With no client selected, the contact combo becomes read-only.
                        .ClientContactIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
                    End If
                    ' The dirty flag is set after the contact list work. The permission refresh
                    ' below then sees both the new client and the cleared contact.
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.SingleControl)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
            Finally
                ' Reports any pending abort under this handler's name.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, , "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Quote\Quote.Details\BusinessLogic.vb", "ClientIDComboBox_SelectedValueChanged")
            End Try
        End Sub

        ''' <summary>
        ''' Plain Main field handler for the end client. Unlike most Main fields, RefreshState also
        ''' locks this combo for Accepted quotes.
        ''' </summary>
        Public Sub EndClientIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields
                    ' Sets the shared dirty flag that Main_RefreshControlPermissions reads.
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.SingleControl)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
            Finally
                ' Reports any pending abort under this handler's name.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, , "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Quote\Quote.Details\BusinessLogic.vb", "EndClientIDComboBox_SelectedValueChanged")
            End Try
        End Sub

        ''' <summary>
        ''' Plain Main field handler for the GVW box: mark the screen dirty and refresh Main
        ''' permissions.
        ''' </summary>
        Public Sub GVWTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields
                    ' TextChanged fires on every edit. Main_RefreshControlPermissions reconfigures
                    ' the main form only on the first change from clean to dirty, so later
                    ' keystrokes only recheck Save and Cancel.
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.SingleControl)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
            Finally
                ' Reports any pending abort under this handler's name.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, , "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Quote\Quote.Details\BusinessLogic.vb", "GVWTextBox_TextChanged")
            End Try
        End Sub

        ''' <summary>
        ''' Plain Main field handler for the height dimension type combo.
        ''' </summary>
        Public Sub HeightDimensionTypeIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields
                    ' Marks the Main tab dirty before its permissions are refreshed.
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.SingleControl)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, , "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Quote\Quote.Details\BusinessLogic.vb", "HeightDimensionTypeIDComboBox_SelectedValueChanged")
            End Try
        End Sub

        ''' <summary>
        ''' Plain Main field handler for the IVA price box.
        ''' </summary>
        Public Sub IVAPriceTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields
                    ' Marks the Main tab dirty before its permissions are refreshed.
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.SingleControl)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, , "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Quote\Quote.Details\BusinessLogic.vb", "IVAPriceTextBox_TextChanged")
            End Try
        End Sub

        ''' <summary>
        ''' Plain Main field handler for the length dimension type combo.
        ''' </summary>
        Public Sub LengthDimensionTypeIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields
                    ' Marks the Main tab dirty before its permissions are refreshed.
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.SingleControl)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, , "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Quote\Quote.Details\BusinessLogic.vb", "LengthDimensionTypeIDComboBox_SelectedValueChanged")
            End Try
        End Sub

        ''' <summary>
        ''' The model list depends on the manufacturer. The model is cleared, then the list is
        ''' reloaded for the new manufacturer, or the combo is made read-only when none is selected.
        ''' </summary>
        Public Sub ManufacturerIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            ' Handles a manufacturer change by clearing and reloading the dependent model combo.
            ' The steps come in the same order as for the client and contact pair.
            Try
                With _cfg.Fields
                    ' The model is cleared before events are suppressed, so the model's own change
                    ' handler may run and mark the screen dirty.
                    .VehicleModelIDComboBox.SelectedValue = Nothing
                    If .ManufacturerIDComboBox.SelectedValue.HasValue = True Then
                        ' A selected manufacturer enables the model combo's dependency permission.
                        .VehicleModelIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                        ' Here the add-mode flag is the first argument and the manufacturer is the
                        ' second, which is the reverse of the contact lookup.
                        SCREENDATA.VehicleModelIDComboBox_CACHEITEM = RENNONOR.DataLayer.VehicleModel.Get(Not .QuoteID.HasValue, .ManufacturerIDComboBox.SelectedValue)
                        ' A failed model lookup is wrapped and caught below, and the screen is
                        ' aborted.
                        If SCREENDATA.VehicleModelIDComboBox_CACHEITEM.Success = False Then Throw New ScreenDataException(SCREENDATA.VehicleModelIDComboBox_CACHEITEM, False)
                        ' Events stay suppressed only while the model list is being filled.
                        WFSV.IsSuppressEvents = True
                        ' VEHICLEMODELID supplies the stored value and VEHICLEMODELNAME the shown
                        ' text.
                        .VehicleModelIDComboBox.Initialize(SCREENDATA.VehicleModelIDComboBox_CACHEITEM.Data,
                                                           ZALRONOR.Common.DAL.Silos.VehicleModel.Fields.VEHICLEMODELID,
                                                           ZALRONOR.Common.DAL.Silos.VehicleModel.Fields.VEHICLEMODELNAME
                                                          )
                        WFSV.IsSuppressEvents = False
                    Else
                        ' Without a manufacturer, the model combo is read-only.
                        .VehicleModelIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
                    End If
                    ' Dirty is set after the model work, so the refresh below sees the final
                    ' state.
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.SingleControl)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, , "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Quote\Quote.Details\BusinessLogic.vb", "ManufacturerIDComboBox_SelectedValueChanged")
            End Try
        End Sub

        ''' <summary>
        ''' Plain Main field handler for the axle count.
        ''' </summary>
        Public Sub NoOfAxlesTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields
                    ' Marks the Main tab dirty before its permissions are refreshed.
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.SingleControl)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, , "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Quote\Quote.Details\BusinessLogic.vb", "NoOfAxlesTextBox_TextChanged")
            End Try
        End Sub

        ''' <summary>
        ''' Plain Main field handler for the notes box.
        ''' </summary>
        Public Sub NotesTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields
                    ' Marks the Main tab dirty before its permissions are refreshed.
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.SingleControl)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, , "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Quote\Quote.Details\BusinessLogic.vb", "NotesTextBox_TextChanged")
            End Try
        End Sub

        ''' <summary>
        ''' Plain Main field handler for the production year.
        ''' </summary>
        Public Sub ProductionYearTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields
                    ' Marks the Main tab dirty before its permissions are refreshed.
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.SingleControl)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, , "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Quote\Quote.Details\BusinessLogic.vb", "ProductionYearTextBox_TextChanged")
            End Try
        End Sub

        ''' <summary>
        ''' Handler for the quote-by combo. Main_IsValid requires this combo, so clearing it keeps
        ''' the Save button hidden.
        ''' </summary>
        Public Sub QuoteByUIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields
                    ' Marks the Main tab dirty. The refresh then re-evaluates Save through
                    ' Main_IsValid.
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.SingleControl)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, , "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Quote\Quote.Details\BusinessLogic.vb", "QuoteByUIDComboBox_SelectedValueChanged")
            End Try
        End Sub

        ''' <summary>
        ''' Handler for the quote date. A date with no value fails Main_IsValid, so Save stays
        ''' hidden until a date is chosen.
        ''' </summary>
        Public Sub QuoteDateDatePicker_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields
                    ' Marks the Main tab dirty before its permissions are refreshed.
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.SingleControl)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, , "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Quote\Quote.Details\BusinessLogic.vb", "QuoteDateDatePicker_ValueChanged")
            End Try
        End Sub

        ''' <summary>
        ''' Handler for the total excluding VAT. It refreshes Main permissions and then
        ''' RefreshState, so status-based visibility is updated as well.
        ''' </summary>
        Public Sub TotalExcVATTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields
                    ' Dirty is set first, so the modal lock is already in place before
                    ' RefreshState reapplies the state rules.
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.SingleControl)

                    ' Unlike the other change handlers, this one also reruns RefreshState, because
                    ' HasNoTotalExcVAT decides whether the Email button is shown.
                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
            Finally
                ' Reports any pending abort under this handler's name.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, , "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Quote\Quote.Details\BusinessLogic.vb", "TotalExcVATTextBox_TextChanged")
            End Try
        End Sub

        ''' <summary>
        ''' Plain Main field handler for the vehicle height.
        ''' </summary>
        Public Sub VehicleHeightTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields
                    ' Marks the Main tab dirty before its permissions are refreshed.
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.SingleControl)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, , "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Quote\Quote.Details\BusinessLogic.vb", "VehicleHeightTextBox_TextChanged")
            End Try
        End Sub

        ''' <summary>
        ''' Plain Main field handler for the vehicle length.
        ''' </summary>
        Public Sub VehicleLengthTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields
                    ' Marks the Main tab dirty before its permissions are refreshed.
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.SingleControl)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, , "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Quote\Quote.Details\BusinessLogic.vb", "VehicleLengthTextBox_TextChanged")
            End Try
        End Sub

        ''' <summary>
        ''' Handler for the vehicle quantity, which Main_IsValid requires to have a value.
        ''' </summary>
        Public Sub VehicleQtyTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields
                    ' Marks the Main tab dirty. If the quantity was emptied, Save is then hidden.
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.SingleControl)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, , "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Quote\Quote.Details\BusinessLogic.vb", "VehicleQtyTextBox_TextChanged")
            End Try
        End Sub

        ''' <summary>
        ''' Plain Main field handler for the vehicle width.
        ''' </summary>
        Public Sub VehicleWidthTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields
                    ' Marks the Main tab dirty before its permissions are refreshed.
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.SingleControl)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, , "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Quote\Quote.Details\BusinessLogic.vb", "VehicleWidthTextBox_TextChanged")
            End Try
        End Sub

        ''' <summary>
        ''' Plain Main field handler for the width dimension type combo.
        ''' </summary>
        Public Sub WidthDimensionTypeIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields
                    ' Marks the Main tab dirty before its permissions are refreshed.
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.SingleControl)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, , "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Quote\Quote.Details\BusinessLogic.vb", "WidthDimensionTypeIDComboBox_SelectedValueChanged")
            End Try
        End Sub

        ''' <summary>
        ''' Handles a contact change by copying or clearing the contact's e-mail address, then marks
        ''' the screen dirty.
        ''' </summary>
        Public Sub ClientContactIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields
                    ' A contact with no value takes the Else path. That includes the clearing done
                    ' by the client change handler.
                    If .ClientContactIDComboBox.SelectedValue.HasValue = True Then
                        ' The e-mail address is copied from the contact record when a contact is
                        ' picked, and cleared when the contact is removed.
                        .EmailAddressTextBox.Value = RENNONOR.DataLayer.Contact_SimpleList.Get(Nothing, .ClientContactIDComboBox.SelectedValue, False, Nothing).GetSingleValue(Of String)(ZALRONOR.Common.DAL.Silos.Contact_SimpleList.Fields.EMAILADDRESS)
                    Else
                        ' Clearing the address stops the box from showing the previous contact's
                        ' e-mail.
                        .EmailAddressTextBox.Value = Nothing
                    End If
                    ' Dirty is set after the address change, so the new address counts as part of
                    ' the unsaved edit.
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.SingleControl)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, , "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Quote\Quote.Details\BusinessLogic.vb", "ClientContactIDComboBox_SelectedValueChanged")
            End Try
        End Sub

        ''' <summary>
        ''' Plain Main field handler for the vehicle model combo: mark the screen dirty and refresh
        ''' Main permissions.
        ''' </summary>
        Public Sub VehicleModelIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields
                    ' Marks the Main tab dirty before its permissions are refreshed.
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.SingleControl)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, , "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Quote\Quote.Details\BusinessLogic.vb", "VehicleModelIDComboBox_SelectedValueChanged")
            End Try
        End Sub

        ''' <summary>
        ''' This box is on the QuoteItem tab, so it refreshes that tab's permissions. It still sets
        ''' the DataBinder dirty flag that the Main tab shares.
        ''' </summary>
        Public Sub AdditionalNotesTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            ' Handler for the additional notes box on the QuoteItem tab.
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    ' SingleControl makes QuoteItem_RefreshControlPermissions lock the item grid
                    ' on the change from clean to dirty, while this box stays editable.
                    QuoteItem_RefreshControlPermissions(UserInteractionType.SingleControl)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, , "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Quote\Quote.Details\BusinessLogic.vb", "AdditionalNotesTextBox_TextChanged")
            End Try
        End Sub

        ''' <summary>
        ''' The modal switch below runs only when isModal differs from this flag, so the main form,
        ''' menus, other screens, tabs and action buttons are reconfigured on the change between
        ''' clean and dirty, not on every keystroke. Each tab method keeps its own flag, so each
        ''' tracks its own transitions. The Save and Cancel buttons after the If are recomputed on
        ''' every call.
        ''' </summary>
        Private QuoteDetails_Main_RefreshControlPermissions_Locked As Boolean
        ''' <summary>
        ''' Recomputes the Main tab's modal state from the DataBinder's dirty flag. On the change to
        ''' dirty it locks the main form, menus, other windows, other tabs and action buttons, and
        ''' on the change back it unlocks them. userInteractionType and gridName are not read here.
        ''' For example, the first keystroke flips the flag and applies the locks; the second goes
        ''' straight to the Save and Cancel checks.
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)
            ' selectIsValid is a fixed True that only feeds allValid.
            Dim selectIsValid As Boolean = True
            ' These two types are assigned only inside the transition block and read only there.
            Dim thisScreenTabHotButtonPermissionType As PermissionType
            Dim otherScreenTabHotButtonPermissionType As PermissionType

            With _cfg.Fields
                ' The Main tab's modal state comes from the DataBinder flag alone, with no grid
                ' flag involved.
                Dim isModal As Boolean = _cfg.DataBinder.IsDirty
                ' selectIsValid is never changed, so allValid equals Main_IsValid.
                Dim allValid As Boolean = selectIsValid And Me.Main_IsValid

                ' The lock flag starts False. A clean screen therefore does nothing here on the
                ' first call, and a dirty one applies the lock.
                If isModal <> QuoteDetails_Main_RefreshControlPermissions_Locked Then
                    QuoteDetails_Main_RefreshControlPermissions_Locked = isModal

                    ' The main form's modal flag follows this tab's state directly. A later
                    ' transition seen by another tab's method can change it again.
                    App.MainForm.IsModal = isModal

                    ' Modal means ReadOnly for this screen's tabs and menus and NotVisible for the
                    ' action buttons. Clean means Enabled for both.
                    If isModal = True Then
                        thisScreenTabHotButtonPermissionType = PermissionType.ReadOnly
                        otherScreenTabHotButtonPermissionType = PermissionType.NotVisible
                    Else
                        thisScreenTabHotButtonPermissionType = PermissionType.Enabled
                        otherScreenTabHotButtonPermissionType = PermissionType.Enabled
                    End If

                    ' SetNonActiveWindows receives both the this-screen type and the other-screen
                    ' type.
                    App.MainForm.SetNonActiveWindows(thisScreenTabHotButtonPermissionType, otherScreenTabHotButtonPermissionType)
                    ' The side and top menus become read-only while modal and are enabled again
                    ' when clean.
                    App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = thisScreenTabHotButtonPermissionType
                    App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = thisScreenTabHotButtonPermissionType

                    ' Every tab except Main takes this type, which is ReadOnly while modal. This
                    ' stops the user from switching tabs away from unsaved Main changes.
                    Me.SetScreenTabModalPermissionType("Main", thisScreenTabHotButtonPermissionType)

                    ' The action buttons are hidden while dirty, so versions, copies, jobs,
                    ' e-mails and status changes never start from unsaved edits.
                    .EditQuoteVersionButton.ControlPermissions.ModalPermissionType = otherScreenTabHotButtonPermissionType
                    ' The copy button gets the same modal type as the version button above.
                    .EditQuoteCopyButton.ControlPermissions.ModalPermissionType = otherScreenTabHotButtonPermissionType
                    .EmailQuoteButton.ControlPermissions.ModalPermissionType = otherScreenTabHotButtonPermissionType
                    .EditQuoteToJobButton.ControlPermissions.ModalPermissionType = otherScreenTabHotButtonPermissionType
                    .MarkAsRejectedButton.ControlPermissions.ModalPermissionType = otherScreenTabHotButtonPermissionType
                    .CancelQuoteButton.ControlPermissions.ModalPermissionType = otherScreenTabHotButtonPermissionType
                    .DeleteButton.ControlPermissions.ModalPermissionType = otherScreenTabHotButtonPermissionType
                    ' These last three buttons are set only by the Main tab's method. The
                    ' QuoteItem and QuoteOption methods leave their modal types unchanged.
                    .Main_ViewJobButton.ControlPermissions.ModalPermissionType = otherScreenTabHotButtonPermissionType
                    .Main_ExtViewFileFolderButton.ControlPermissions.ModalPermissionType = otherScreenTabHotButtonPermissionType
                    .Main_EditClientButton.ControlPermissions.ModalPermissionType = otherScreenTabHotButtonPermissionType
                End If

                ' Save is offered only when there are changes and the required fields are filled.
                ' For example, a dirty screen with no client keeps Save hidden.
                If (isModal = True) AndAlso (allValid = True) Then
                    ' For example, a dirty screen with client, quote-by, date and quantity all
                    ' filled shows Save.
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.NotVisible
                End If

                ' Cancel also shows while adding (no QuoteID), even with nothing typed, so an
                ' unsaved new quote can be abandoned.
                If isModal OrElse (.QuoteID.HasValue = False) Then
                    ' For example, a clean saved quote hides Cancel, while a clean new quote still
                    ' shows it.
                    .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.NotVisible
                End If
            End With
        End Sub

        ''' <summary>
        ''' Lock flag for the QuoteItem tab. It is kept apart from the Main and QuoteOption flags,
        ''' so each method reacts only to its own transitions.
        ''' </summary>
        Private QuoteDetails_QuoteItem_RefreshControlPermissions_Locked As Boolean
        ''' <summary>
        ''' Computes the QuoteItem tab's modal state from the DataBinder flag and the item grid's
        ''' dirty flag, and locks or unlocks the screen on a change. It then chooses which of the
        ''' grid and the notes box to lock, recomputes Save and Cancel, and finally applies the
        ''' grid's own permissions.
        ''' </summary>
        Public Sub QuoteItem_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)
            ' A fixed True that only feeds allValid.
            Dim selectIsValid As Boolean = True
            Dim thisScreenTabHotButtonPermissionType As PermissionType
            Dim otherScreenTabHotButtonPermissionType As PermissionType

            With _cfg.Fields
                ' The DataBinder dirty flag is shared with the Main tab and
                ' AdditionalNotesTextBox, so this tab counts as modal when either the shared flag
                ' or the grid's own flag is set. For example, an unsaved Main field edit also
                ' makes this tab modal.
                Dim isModal As Boolean = _cfg.DataBinder.IsDirty Or _cfg.Fields.QuoteItemGrid.IsDirty
                ' Validity here covers the item grid only, through QuoteItemGrid_IsValid.
                Dim allValid As Boolean = selectIsValid And Me.QuoteItemGrid_IsValid

                ' Compared with this tab's own flag, so the main form is reconfigured once per
                ' change between clean and dirty on this tab.
                If isModal <> QuoteDetails_QuoteItem_RefreshControlPermissions_Locked Then
                    QuoteDetails_QuoteItem_RefreshControlPermissions_Locked = isModal

                    ' The main form's modal flag ends up as set by whichever tab method last saw a
                    ' transition.
                    App.MainForm.IsModal = isModal

                    If isModal = True Then
                        thisScreenTabHotButtonPermissionType = PermissionType.ReadOnly
                        otherScreenTabHotButtonPermissionType = PermissionType.NotVisible
                    Else
                        thisScreenTabHotButtonPermissionType = PermissionType.Enabled
                        otherScreenTabHotButtonPermissionType = PermissionType.Enabled
                    End If

                    App.MainForm.SetNonActiveWindows(thisScreenTabHotButtonPermissionType, otherScreenTabHotButtonPermissionType)
                    App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = thisScreenTabHotButtonPermissionType
                    App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = thisScreenTabHotButtonPermissionType

                    ' Every tab except QuoteItem gets this type, which is ReadOnly while modal.
                    Me.SetScreenTabModalPermissionType("QuoteItem", thisScreenTabHotButtonPermissionType)

                    ' The action buttons are hidden while this tab is dirty.
                    .EditQuoteVersionButton.ControlPermissions.ModalPermissionType = otherScreenTabHotButtonPermissionType
                    .EditQuoteCopyButton.ControlPermissions.ModalPermissionType = otherScreenTabHotButtonPermissionType
                    .EmailQuoteButton.ControlPermissions.ModalPermissionType = otherScreenTabHotButtonPermissionType
                    .EditQuoteToJobButton.ControlPermissions.ModalPermissionType = otherScreenTabHotButtonPermissionType
                    .MarkAsRejectedButton.ControlPermissions.ModalPermissionType = otherScreenTabHotButtonPermissionType
                    .CancelQuoteButton.ControlPermissions.ModalPermissionType = otherScreenTabHotButtonPermissionType
                    ' The Main-only buttons, such as ViewJob and EditClient, are not touched here.
                    .DeleteButton.ControlPermissions.ModalPermissionType = otherScreenTabHotButtonPermissionType

                    ' The grid and the notes box lock each other. A grid edit gives the notes box
                    ' the tab type, which is ReadOnly while modal. A notes edit does the same to
                    ' the grid. All, and a clean screen, set both, so only one of the two can be edited before saving
                    ' or cancelling.
                    If userInteractionType = UserInteractionType.Grid Then
                        .AdditionalNotesTextBox.ControlPermissions.ModalPermissionType = thisScreenTabHotButtonPermissionType
                    ElseIf userInteractionType = UserInteractionType.SingleControl Then
                        .QuoteItemGrid.ControlPermissions.ModalPermissionType = thisScreenTabHotButtonPermissionType
                    ElseIf userInteractionType = UserInteractionType.All OrElse Not isModal Then
                        .QuoteItemGrid.ControlPermissions.ModalPermissionType = thisScreenTabHotButtonPermissionType
                        .AdditionalNotesTextBox.ControlPermissions.ModalPermissionType = thisScreenTabHotButtonPermissionType
                    End If
                End If

                ' For example, a dirty grid whose rows are all valid shows Save. A new row with no
                ' item type hides Save until a type is chosen.
                If (isModal = True) AndAlso (allValid = True) Then
                    .QuoteItemSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .QuoteItemSaveButton.ControlPermissions.ModalPermissionType = PermissionType.NotVisible
                End If

                ' Cancel shows while the tab is dirty or while a quote is being added.
                If isModal OrElse (.QuoteID.HasValue = False) Then
                    .QuoteItemCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .QuoteItemCancelButton.ControlPermissions.ModalPermissionType = PermissionType.NotVisible
                End If

                ' RefreshState_QuoteItemGrid sets the grid's state type but applies only its
                ' columns. The grid's own permissions take effect here, after both the state and
                ' the modal types are set.
                .QuoteItemGrid.ApplyPermissionType()
            End With
        End Sub

        ''' <summary>
        ''' Lock flag for the QuoteOption tab, independent of the other two tabs' flags.
        ''' </summary>
        Private QuoteDetails_QuoteOption_RefreshControlPermissions_Locked As Boolean
        ''' <summary>
        ''' Computes the QuoteOption tab's modal state from the DataBinder flag and the option
        ''' grid's dirty flag. It applies the same lock, Save and Cancel rules as the QuoteItem tab,
        ''' but without the grid-and-notes pairing, because this tab has no notes box.
        ''' </summary>
        Public Sub QuoteOption_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)
            Dim selectIsValid As Boolean = True
            Dim thisScreenTabHotButtonPermissionType As PermissionType
            Dim otherScreenTabHotButtonPermissionType As PermissionType

            With _cfg.Fields
                ' The option tab counts as modal when either the shared DataBinder flag or the
                ' option grid's own dirty flag is set.
                Dim isModal As Boolean = _cfg.DataBinder.IsDirty Or _cfg.Fields.QuoteOptionGrid.IsDirty
                ' Validity covers only the option grid.
                Dim allValid As Boolean = selectIsValid And Me.QuoteOptionGrid_IsValid

                If isModal <> QuoteDetails_QuoteOption_RefreshControlPermissions_Locked Then
                    QuoteDetails_QuoteOption_RefreshControlPermissions_Locked = isModal

                    App.MainForm.IsModal = isModal

                    If isModal = True Then
                        thisScreenTabHotButtonPermissionType = PermissionType.ReadOnly
                        otherScreenTabHotButtonPermissionType = PermissionType.NotVisible
                    Else
                        thisScreenTabHotButtonPermissionType = PermissionType.Enabled
                        otherScreenTabHotButtonPermissionType = PermissionType.Enabled
                    End If

                    App.MainForm.SetNonActiveWindows(thisScreenTabHotButtonPermissionType, otherScreenTabHotButtonPermissionType)
                    App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = thisScreenTabHotButtonPermissionType
                    App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = thisScreenTabHotButtonPermissionType

                    ' Every tab except QuoteOption gets this type.
                    Me.SetScreenTabModalPermissionType("QuoteOption", thisScreenTabHotButtonPermissionType)

                    .EditQuoteVersionButton.ControlPermissions.ModalPermissionType = otherScreenTabHotButtonPermissionType
                    .EditQuoteCopyButton.ControlPermissions.ModalPermissionType = otherScreenTabHotButtonPermissionType
                    .EmailQuoteButton.ControlPermissions.ModalPermissionType = otherScreenTabHotButtonPermissionType
                    .EditQuoteToJobButton.ControlPermissions.ModalPermissionType = otherScreenTabHotButtonPermissionType
                    .MarkAsRejectedButton.ControlPermissions.ModalPermissionType = otherScreenTabHotButtonPermissionType
                    .CancelQuoteButton.ControlPermissions.ModalPermissionType = otherScreenTabHotButtonPermissionType
                    .DeleteButton.ControlPermissions.ModalPermissionType = otherScreenTabHotButtonPermissionType
                End If

                ' For example, a dirty grid where every row has a PriceExcVAT of zero or more
                ' shows Save.
                If (isModal = True) AndAlso (allValid = True) Then
                    .QuoteOptionSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .QuoteOptionSaveButton.ControlPermissions.ModalPermissionType = PermissionType.NotVisible
                End If

                ' Cancel shows while the tab is dirty or while a quote is being added.
                If isModal OrElse (.QuoteID.HasValue = False) Then
                    .QuoteOptionCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .QuoteOptionCancelButton.ControlPermissions.ModalPermissionType = PermissionType.NotVisible
                End If

                ' Applies the grid's state and modal types together, after
                ' RefreshState_QuoteOptionGrid has set the state part.
                .QuoteOptionGrid.ApplyPermissionType()
            End With
        End Sub

        ''' <summary>
        ''' The names passed in must match these literals. Of the calls in this class, none pass
        ''' "Quotation", so QuotationTab always receives the type.
        ''' </summary>
        Friend Sub SetScreenTabModalPermissionType(ByVal excludeScreenTab As String, ByVal permissionType As PermissionType)
            ' Sets each tab's modal type unless its name equals excludeScreenTab. For example,
            ' "QuoteItem" sets Main, QuoteOption and Quotation.
            With _cfg.Fields
                If excludeScreenTab <> "Main" Then .MainTab.ControlPermissions.ModalPermissionType = permissionType
                If excludeScreenTab <> "QuoteItem" Then .QuoteItemTab.ControlPermissions.ModalPermissionType = permissionType
                If excludeScreenTab <> "QuoteOption" Then .QuoteOptionTab.ControlPermissions.ModalPermissionType = permissionType
                If excludeScreenTab <> "Quotation" Then .QuotationTab.ControlPermissions.ModalPermissionType = permissionType
            End With
        End Sub

        ''' <summary>
        ''' These are the required Main fields. VehicleQty fails only when it has no value, so a
        ''' quantity of 0 passes.
        ''' </summary>
        Public Function Main_IsValid() As Boolean
            ' Checks client, quote-by, date and quantity in that order and returns False at the
            ' first one missing. For example, a quote with a client but no date is invalid.
            With _cfg.Fields
                If .ClientIDComboBox.SelectedValue.HasValue = False Then Return False
                If .QuoteByUIDComboBox.SelectedValue.HasValue = False Then Return False
                If .QuoteDateDatePicker.Value.HasValue = False Then Return False
                ' VehicleQty is compared with Nothing rather than tested with HasValue, so any
                ' value that is not Nothing passes.
                If .VehicleQtyTextBox.Value Is Nothing Then Return False
                Return True
            End With
        End Function

        ''' <summary>
        ''' The grid is valid when no row in Data has ISVALID False. A hidden grid, or one with no
        ''' Data, counts as valid.
        ''' </summary>
        Public Function QuoteItemGrid_IsValid() As Boolean
            With _cfg.Fields
                ' For example, before the grid holds any data, Data is Nothing and the grid counts
                ' as valid.
                If .QuoteItemGrid.ControlPermissions.CurrentPermissionType = PermissionType.NotVisible OrElse .QuoteItemGrid.Data Is Nothing Then Return True

                ' Only rows whose ISVALID is False are counted. A row whose ISVALID is null is not
                ' treated as invalid, because a null condition in a VB query Where clause is
                ' treated as False.
                Dim results = From row In .QuoteItemGrid.Data
                              Where Not row.Field(Of Boolean?)(Fields.QuoteItemGrid_Columns.COLUMN_ISVALID.ColumnName)
                              Select row

                ' The new row being edited may have no ISVALID value in Data yet. When no stored
                ' row is invalid and the grid is dirty with a new current row, that row is checked
                ' directly instead.
                If Not results.Any AndAlso .QuoteItemGrid.IsDirty AndAlso .QuoteItemGrid.IsCurrentRowNew Then
                    ' Reached only when every stored row passes, so the result depends on the new
                    ' current row alone.
                    Return Me.QuoteItemGrid_RowIsValid(.QuoteItemGrid.CurrentRow(True))
                Else
                    Return Not results.Any
                End If
            End With
        End Function

        ''' <summary>
        ''' A row is valid when it is marked for deletion or has an ItemTypeID.
        ''' </summary>
        Public Function QuoteItemGrid_RowIsValid(ByVal row As GridRow) As Boolean
            With _cfg.Fields
                ' A row marked for deletion always counts as valid, so marking an invalid row for
                ' deletion stops it from keeping the Save button hidden.
                If CBool(row.ValidationValue(Fields.QuoteItemGrid_Columns.COLUMN_ISDELETED)) = True Then Return True

                ' ValidationValue is read for the item type, and Nothing makes the row invalid.
                If row.ValidationValue(Fields.QuoteItemGrid_Columns.ItemTypeID) Is Nothing Then Return False

                Return True
            End With
        End Function

        ''' <summary>
        ''' Uses the item grid's rule: no row with ISVALID False, with the new current row checked
        ''' directly when needed.
        ''' </summary>
        Public Function QuoteOptionGrid_IsValid() As Boolean
            With _cfg.Fields
                ' A hidden grid or missing data counts as valid.
                If .QuoteOptionGrid.ControlPermissions.CurrentPermissionType = PermissionType.NotVisible OrElse .QuoteOptionGrid.Data Is Nothing Then Return True

                Dim results = From row In .QuoteOptionGrid.Data
                              Where Not row.Field(Of Boolean?)(Fields.QuoteOptionGrid_Columns.COLUMN_ISVALID.ColumnName)
                              Select row

                ' The new current row is checked only when no stored row is invalid.
                If Not results.Any AndAlso .QuoteOptionGrid.IsDirty AndAlso .QuoteOptionGrid.IsCurrentRowNew Then
                    Return Me.QuoteOptionGrid_RowIsValid(.QuoteOptionGrid.CurrentRow(True))
                Else
                    Return Not results.Any
                End If
            End With
        End Function

        ''' <summary>
        ''' A row is valid when it is marked for deletion, or when its PriceExcVAT has a value that
        ''' is not below zero.
        ''' </summary>
        Public Function QuoteOptionGrid_RowIsValid(ByVal row As GridRow) As Boolean
            With _cfg.Fields
                ' Rows marked for deletion pass before any price check.
                If CBool(row.ValidationValue(Fields.QuoteOptionGrid_Columns.COLUMN_ISDELETED)) = True Then Return True

                ' PriceExcVAT is required and must not be negative. For example, 0 is valid and
                ' -0.01 is not.
                If row.ValidationValue(Fields.QuoteOptionGrid_Columns.PriceExcVAT) Is Nothing Then Return False

                ' The object value is compared with 0 through late binding.
                If row.ValidationValue(Fields.QuoteOptionGrid_Columns.PriceExcVAT) < 0 Then
                    Return False
                End If

                Return True
            End With
        End Function

        ''' <summary>
        ''' The State arguments are positional, so this order must match the State constructor's
        ''' parameters. The trailing comments label each slot. The first two values are always
        ''' opposites.
        ''' </summary>
        Protected Function GetState() As State
            ' Builds a State from the current Fields. Add mode comes from QuoteID, the file
            ' location and total flags from their boxes, and the sent, job and four status flags
            ' through GeneralHelpers.ExactMatch. For example, a saved quote whose QuoteStatusID is
            ' 4 yields Add False, Not Add True, and only the Rejected status flag True.
            With _cfg.Fields
                Return (New State(
                    (Not .QuoteID.HasValue),                                          ' Is Add In Progress
                    (.QuoteID.HasValue),                                          ' Is Not Add In Progress
                    (.FileLocationTextBox.Value Is Nothing),                                 ' Has No File Location
                    (.TotalExcVATTextBox.Value Is Nothing),                                 ' Has No Total ExcVAT
                    GeneralHelpers.ExactMatch(.IsSent, True),                                        ' Is Sent
                    GeneralHelpers.ExactMatch(.NotHasJob, True),                                        ' Not Has Job
                    GeneralHelpers.ExactMatch(.QuoteStatusID, 3),  ' Quote Status ID Accepted
                    GeneralHelpers.ExactMatch(.QuoteStatusID, 5),  ' Quote Status ID Cancelled
                    GeneralHelpers.ExactMatch(.QuoteStatusID, 1),  ' Quote Status ID New
                    GeneralHelpers.ExactMatch(.QuoteStatusID, 4)  ' Quote Status ID Rejected
                ))
            End With
        End Function


        ''' <summary>
        ''' Recomputes every status-based permission on the Main tab's fields, the action buttons
        ''' and the tab pages. It resets every state type, raises them from the current State, then
        ''' applies them. The grid and column states are handled by the two RefreshState grid
        ''' methods.
        ''' </summary>
        Public Sub RefreshState()
            Try
                With _cfg.Fields
                    Dim state As State = Me.GetState

                    ' The tab pages are reset before any rule, so a tab hidden while adding
                    ' reappears once the quote has been saved.
                    .MainTab.ControlPermissions.ResetState()
                    .QuoteItemTab.ControlPermissions.ResetState()
                    .QuoteOptionTab.ControlPermissions.ResetState()
                    .QuotationTab.ControlPermissions.ResetState()

                    ' The selected tab is reset a second time, together with its Save button. The
                    ' Save buttons are reset and applied only while their own tab is selected.
                    If .Tabs.SelectedTab = .QuoteItemTab.Name Then .QuoteItemTab.ControlPermissions.ResetState()
                    If .Tabs.SelectedTab = .QuoteItemTab.Name Then .QuoteItemSaveButton.ControlPermissions.ResetState()
                    If .Tabs.SelectedTab = .QuoteOptionTab.Name Then .QuoteOptionTab.ControlPermissions.ResetState()
                    If .Tabs.SelectedTab = .QuoteOptionTab.Name Then .QuoteOptionSaveButton.ControlPermissions.ResetState()
                    If .Tabs.SelectedTab = .QuotationTab.Name Then .QuotationTab.ControlPermissions.ResetState()

                    ' Every field and button with a rule below is reset first, because the rules
                    ' only ever raise restrictions.
                    .BuildTypeIDComboBox.ControlPermissions.ResetState()
                    .CabTypeIDComboBox.ControlPermissions.ResetState()
                    .ClientIDComboBox.ControlPermissions.ResetState()
                    .EndClientIDComboBox.ControlPermissions.ResetState()
                    .GVWTextBox.ControlPermissions.ResetState()
                    .HeightDimensionTypeIDComboBox.ControlPermissions.ResetState()
                    .IVAPriceTextBox.ControlPermissions.ResetState()
                    .LengthDimensionTypeIDComboBox.ControlPermissions.ResetState()
                    .ManufacturerIDComboBox.ControlPermissions.ResetState()
                    .NoOfAxlesTextBox.ControlPermissions.ResetState()
                    .ProductionYearTextBox.ControlPermissions.ResetState()
                    .QuoteByUIDComboBox.ControlPermissions.ResetState()
                    .QuoteDateDatePicker.ControlPermissions.ResetState()
                    .TotalExcVATTextBox.ControlPermissions.ResetState()
                    .VehicleHeightTextBox.ControlPermissions.ResetState()
                    .VehicleLengthTextBox.ControlPermissions.ResetState()
                    .VehicleQtyTextBox.ControlPermissions.ResetState()
                    .VehicleWidthTextBox.ControlPermissions.ResetState()
                    .WidthDimensionTypeIDComboBox.ControlPermissions.ResetState()
                    .ClientContactIDComboBox.ControlPermissions.ResetState()
                    .VehicleModelIDComboBox.ControlPermissions.ResetState()
                    .AdditionalNotesTextBox.ControlPermissions.ResetState()
                    .EditQuoteVersionButton.ControlPermissions.ResetState()
                    .EditQuoteCopyButton.ControlPermissions.ResetState()
                    .EmailQuoteButton.ControlPermissions.ResetState()
                    .EditQuoteToJobButton.ControlPermissions.ResetState()
                    .MarkAsRejectedButton.ControlPermissions.ResetState()
                    .CancelQuoteButton.ControlPermissions.ResetState()
                    .DeleteButton.ControlPermissions.ResetState()
                    .Main_ViewJobButton.ControlPermissions.ResetState()
                    .Main_FileLocationSelectorButton.ControlPermissions.ResetState()
                    .Main_ExtViewFileFolderButton.ControlPermissions.ResetState()
                    .Main_EditClientButton.ControlPermissions.ResetState()

                    ' The build type locks on Sent, Cancelled or Rejected. Accepted is not among
                    ' its rules, so an accepted quote that has not been sent keeps it editable.
                    If state.IsSent = True Then .BuildTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If state.QuoteStatusID_Cancelled = True Then .BuildTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If state.QuoteStatusID_Rejected = True Then .BuildTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If state.IsSent = True Then .CabTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If state.QuoteStatusID_Cancelled = True Then .CabTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If state.QuoteStatusID_Rejected = True Then .CabTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    ' The contact combo gets a state type here, in addition to the dependency type
                    ' set by the client change handler.
                    If state.IsSent = True Then .ClientContactIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If state.QuoteStatusID_Cancelled = True Then .ClientContactIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If state.QuoteStatusID_Rejected = True Then .ClientContactIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    ' Making the client read-only also means the user cannot pick another client
                    ' and set off the contact reload on a locked quote.
                    If state.IsSent = True Then .ClientIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If state.QuoteStatusID_Cancelled = True Then .ClientIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If state.QuoteStatusID_Rejected = True Then .ClientIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If state.IsSent = True Then .EndClientIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    ' Among the main fields, only EndClientIDComboBox locks on Accepted. The other
                    ' fields lock on Sent, Cancelled or Rejected.
                    If state.QuoteStatusID_Accepted = True Then .EndClientIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If state.QuoteStatusID_Cancelled = True Then .EndClientIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If state.QuoteStatusID_Rejected = True Then .EndClientIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If state.IsSent = True Then .GVWTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If state.QuoteStatusID_Cancelled = True Then .GVWTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If state.QuoteStatusID_Rejected = True Then .GVWTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If state.IsSent = True Then .HeightDimensionTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If state.QuoteStatusID_Cancelled = True Then .HeightDimensionTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If state.QuoteStatusID_Rejected = True Then .HeightDimensionTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If state.IsSent = True Then .IVAPriceTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If state.QuoteStatusID_Cancelled = True Then .IVAPriceTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If state.QuoteStatusID_Rejected = True Then .IVAPriceTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If state.IsSent = True Then .LengthDimensionTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If state.QuoteStatusID_Cancelled = True Then .LengthDimensionTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If state.QuoteStatusID_Rejected = True Then .LengthDimensionTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    ' Manufacturer and vehicle model lock under the same three conditions, so the
                    ' pair is always locked together.
                    If state.IsSent = True Then .ManufacturerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If state.QuoteStatusID_Cancelled = True Then .ManufacturerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If state.QuoteStatusID_Rejected = True Then .ManufacturerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If state.IsSent = True Then .NoOfAxlesTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If state.QuoteStatusID_Cancelled = True Then .NoOfAxlesTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If state.QuoteStatusID_Rejected = True Then .NoOfAxlesTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If state.IsSent = True Then .ProductionYearTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If state.QuoteStatusID_Cancelled = True Then .ProductionYearTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If state.QuoteStatusID_Rejected = True Then .ProductionYearTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If state.IsSent = True Then .QuoteByUIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If state.QuoteStatusID_Cancelled = True Then .QuoteByUIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If state.QuoteStatusID_Rejected = True Then .QuoteByUIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If state.IsSent = True Then .QuoteDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If state.QuoteStatusID_Cancelled = True Then .QuoteDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If state.QuoteStatusID_Rejected = True Then .QuoteDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If state.IsSent = True Then .TotalExcVATTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If state.QuoteStatusID_Cancelled = True Then .TotalExcVATTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If state.QuoteStatusID_Rejected = True Then .TotalExcVATTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If state.IsSent = True Then .VehicleHeightTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If state.QuoteStatusID_Cancelled = True Then .VehicleHeightTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If state.QuoteStatusID_Rejected = True Then .VehicleHeightTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If state.IsSent = True Then .VehicleLengthTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If state.QuoteStatusID_Cancelled = True Then .VehicleLengthTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If state.QuoteStatusID_Rejected = True Then .VehicleLengthTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If state.IsSent = True Then .VehicleModelIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If state.QuoteStatusID_Cancelled = True Then .VehicleModelIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If state.QuoteStatusID_Rejected = True Then .VehicleModelIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    ' The quantity locks under the same conditions as the other Main fields.
                    If state.IsSent = True Then .VehicleQtyTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If state.QuoteStatusID_Cancelled = True Then .VehicleQtyTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If state.QuoteStatusID_Rejected = True Then .VehicleQtyTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If state.IsSent = True Then .VehicleWidthTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If state.QuoteStatusID_Cancelled = True Then .VehicleWidthTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If state.QuoteStatusID_Rejected = True Then .VehicleWidthTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If state.IsSent = True Then .WidthDimensionTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If state.QuoteStatusID_Cancelled = True Then .WidthDimensionTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If state.QuoteStatusID_Rejected = True Then .WidthDimensionTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    ' AdditionalNotes follows the Main field rules, not the item grid's rules,
                    ' which also lock on Accepted.
                    If state.IsSent = True Then .AdditionalNotesTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If state.QuoteStatusID_Cancelled = True Then .AdditionalNotesTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If state.QuoteStatusID_Rejected = True Then .AdditionalNotesTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    ' Tabs other than Main are hidden while adding, because there is no QuoteID
                    ' yet for their rows to link to. SelectDefaultTab must run before the
                    ' Save-button check. That check then applies only if the hidden tab is still
                    ' selected afterwards.
                    If state.Add = True Then
                        .QuoteItemTab.ControlPermissions.StatePermissionType = PermissionType.NotVisible

                        If .Tabs.SelectedTab = .QuoteItemTab.Name Then .Tabs.SelectDefaultTab()
                        If .Tabs.SelectedTab = .QuoteItemTab.Name Then .QuoteItemSaveButton.ControlPermissions.StatePermissionType = PermissionType.NotVisible
                    End If

                    If state.Add = True Then
                        ' While adding, the option tab is hidden, and the default tab is selected
                        ' instead if the option tab was selected.
                        .QuoteOptionTab.ControlPermissions.StatePermissionType = PermissionType.NotVisible

                        If .Tabs.SelectedTab = .QuoteOptionTab.Name Then .Tabs.SelectDefaultTab()
                        If .Tabs.SelectedTab = .QuoteOptionTab.Name Then .QuoteOptionSaveButton.ControlPermissions.StatePermissionType = PermissionType.NotVisible
                    End If

                    If state.Add = True Then
                        ' The Quotation tab has no Save button, so only the move to the default
                        ' tab is needed.
                        .QuotationTab.ControlPermissions.StatePermissionType = PermissionType.NotVisible

                        If .Tabs.SelectedTab = .QuotationTab.Name Then .Tabs.SelectDefaultTab()
                    End If

                    ' The version and copy buttons are hidden only while adding. Status does not
                    ' affect them.
                    If state.Add = True Then .EditQuoteVersionButton.ControlPermissions.StatePermissionType = PermissionType.NotVisible

                    If state.Add = True Then .EditQuoteCopyButton.ControlPermissions.StatePermissionType = PermissionType.NotVisible

                    ' For example, a saved New quote with a total shows the Email button. Clearing
                    ' the total hides it on the next RefreshState.
                    If state.Add = True Then .EmailQuoteButton.ControlPermissions.StatePermissionType = PermissionType.NotVisible

                    ' The Email button stays hidden until a total excluding VAT exists.
                    ' TotalExcVATTextBox_TextChanged calls RefreshState so the button appears as
                    ' soon as a value is entered. Sending the quote does not hide the button.
                    If state.HasNoTotalExcVAT = True Then .EmailQuoteButton.ControlPermissions.StatePermissionType = PermissionType.NotVisible

                    ' The Email button is hidden for Accepted, Cancelled and Rejected quotes.
                    If state.QuoteStatusID_Accepted = True Then .EmailQuoteButton.ControlPermissions.StatePermissionType = PermissionType.NotVisible

                    If state.QuoteStatusID_Cancelled = True Then .EmailQuoteButton.ControlPermissions.StatePermissionType = PermissionType.NotVisible

                    If state.QuoteStatusID_Rejected = True Then .EmailQuoteButton.ControlPermissions.StatePermissionType = PermissionType.NotVisible

                    ' Going to a job is available only for a saved quote whose status is none of
                    ' Accepted, Cancelled, New or Rejected. MarkAsRejectedButton below follows the
                    ' same rule.
                    If state.Add = True Then .EditQuoteToJobButton.ControlPermissions.StatePermissionType = PermissionType.NotVisible

                    ' For example, a saved quote whose status is New keeps the to-job button
                    ' hidden.
                    If state.QuoteStatusID_Accepted = True Then .EditQuoteToJobButton.ControlPermissions.StatePermissionType = PermissionType.NotVisible

                    If state.QuoteStatusID_Cancelled = True Then .EditQuoteToJobButton.ControlPermissions.StatePermissionType = PermissionType.NotVisible

                    If state.QuoteStatusID_New = True Then .EditQuoteToJobButton.ControlPermissions.StatePermissionType = PermissionType.NotVisible

                    If state.QuoteStatusID_Rejected = True Then .EditQuoteToJobButton.ControlPermissions.StatePermissionType = PermissionType.NotVisible

                    If state.Add = True Then .MarkAsRejectedButton.ControlPermissions.StatePermissionType = PermissionType.NotVisible

                    If state.QuoteStatusID_Accepted = True Then .MarkAsRejectedButton.ControlPermissions.StatePermissionType = PermissionType.NotVisible

                    If state.QuoteStatusID_Cancelled = True Then .MarkAsRejectedButton.ControlPermissions.StatePermissionType = PermissionType.NotVisible

                    If state.QuoteStatusID_New = True Then .MarkAsRejectedButton.ControlPermissions.StatePermissionType = PermissionType.NotVisible

                    If state.QuoteStatusID_Rejected = True Then .MarkAsRejectedButton.ControlPermissions.StatePermissionType = PermissionType.NotVisible

                    ' Cancel and Delete are available only for a saved quote that is not sent and
                    ' is not Accepted, Cancelled or Rejected.
                    If state.Add = True Then .CancelQuoteButton.ControlPermissions.StatePermissionType = PermissionType.NotVisible

                    ' Unlike the version and copy buttons, Cancel Quote is hidden as soon as the
                    ' quote is sent.
                    If state.IsSent = True Then .CancelQuoteButton.ControlPermissions.StatePermissionType = PermissionType.NotVisible

                    If state.QuoteStatusID_Accepted = True Then .CancelQuoteButton.ControlPermissions.StatePermissionType = PermissionType.NotVisible

                    If state.QuoteStatusID_Cancelled = True Then .CancelQuoteButton.ControlPermissions.StatePermissionType = PermissionType.NotVisible

                    If state.QuoteStatusID_Rejected = True Then .CancelQuoteButton.ControlPermissions.StatePermissionType = PermissionType.NotVisible

                    If state.Add = True Then .DeleteButton.ControlPermissions.StatePermissionType = PermissionType.NotVisible

                    ' Delete follows exactly the same five rules as Cancel Quote.
                    If state.IsSent = True Then .DeleteButton.ControlPermissions.StatePermissionType = PermissionType.NotVisible

                    If state.QuoteStatusID_Accepted = True Then .DeleteButton.ControlPermissions.StatePermissionType = PermissionType.NotVisible

                    If state.QuoteStatusID_Cancelled = True Then .DeleteButton.ControlPermissions.StatePermissionType = PermissionType.NotVisible

                    If state.QuoteStatusID_Rejected = True Then .DeleteButton.ControlPermissions.StatePermissionType = PermissionType.NotVisible

                    If state.Add = True Then .Main_ViewJobButton.ControlPermissions.StatePermissionType = PermissionType.NotVisible

                    ' The job view button needs a saved quote that has a job.
                    If state.NotHasJob = True Then .Main_ViewJobButton.ControlPermissions.StatePermissionType = PermissionType.NotVisible

                    If state.Add = True Then .Main_FileLocationSelectorButton.ControlPermissions.StatePermissionType = PermissionType.NotVisible

                    ' The file location selector follows the same rules as Cancel Quote and
                    ' Delete.
                    If state.IsSent = True Then .Main_FileLocationSelectorButton.ControlPermissions.StatePermissionType = PermissionType.NotVisible

                    If state.QuoteStatusID_Accepted = True Then .Main_FileLocationSelectorButton.ControlPermissions.StatePermissionType = PermissionType.NotVisible

                    If state.QuoteStatusID_Cancelled = True Then .Main_FileLocationSelectorButton.ControlPermissions.StatePermissionType = PermissionType.NotVisible

                    If state.QuoteStatusID_Rejected = True Then .Main_FileLocationSelectorButton.ControlPermissions.StatePermissionType = PermissionType.NotVisible

                    If state.Add = True Then .Main_ExtViewFileFolderButton.ControlPermissions.StatePermissionType = PermissionType.NotVisible

                    ' The folder view button depends only on add mode and on whether a location is
                    ' filled in, not on status.
                    If state.HasNoFileLocation = True Then .Main_ExtViewFileFolderButton.ControlPermissions.StatePermissionType = PermissionType.NotVisible

                    ' Edit client is hidden only while adding.
                    If state.Add = True Then .Main_EditClientButton.ControlPermissions.StatePermissionType = PermissionType.NotVisible

                    ' Field and button permissions take effect here, after every rule has been
                    ' set.
                    .BuildTypeIDComboBox.ControlPermissions.ApplyPermissionType()
                    .CabTypeIDComboBox.ControlPermissions.ApplyPermissionType()
                    .ClientIDComboBox.ControlPermissions.ApplyPermissionType()
                    .EndClientIDComboBox.ControlPermissions.ApplyPermissionType()
                    .GVWTextBox.ControlPermissions.ApplyPermissionType()
                    .HeightDimensionTypeIDComboBox.ControlPermissions.ApplyPermissionType()
                    .IVAPriceTextBox.ControlPermissions.ApplyPermissionType()
                    .LengthDimensionTypeIDComboBox.ControlPermissions.ApplyPermissionType()
                    .ManufacturerIDComboBox.ControlPermissions.ApplyPermissionType()
                    .NoOfAxlesTextBox.ControlPermissions.ApplyPermissionType()
                    .ProductionYearTextBox.ControlPermissions.ApplyPermissionType()
                    .QuoteByUIDComboBox.ControlPermissions.ApplyPermissionType()
                    .QuoteDateDatePicker.ControlPermissions.ApplyPermissionType()
                    .TotalExcVATTextBox.ControlPermissions.ApplyPermissionType()
                    .VehicleHeightTextBox.ControlPermissions.ApplyPermissionType()
                    .VehicleLengthTextBox.ControlPermissions.ApplyPermissionType()
                    .VehicleQtyTextBox.ControlPermissions.ApplyPermissionType()
                    .VehicleWidthTextBox.ControlPermissions.ApplyPermissionType()
                    .WidthDimensionTypeIDComboBox.ControlPermissions.ApplyPermissionType()
                    .ClientContactIDComboBox.ControlPermissions.ApplyPermissionType()
                    .VehicleModelIDComboBox.ControlPermissions.ApplyPermissionType()
                    .AdditionalNotesTextBox.ControlPermissions.ApplyPermissionType()
                    .EditQuoteVersionButton.ControlPermissions.ApplyPermissionType()
                    .EditQuoteCopyButton.ControlPermissions.ApplyPermissionType()
                    .EmailQuoteButton.ControlPermissions.ApplyPermissionType()
                    .EditQuoteToJobButton.ControlPermissions.ApplyPermissionType()
                    .MarkAsRejectedButton.ControlPermissions.ApplyPermissionType()
                    .CancelQuoteButton.ControlPermissions.ApplyPermissionType()
                    .DeleteButton.ControlPermissions.ApplyPermissionType()
                    .Main_ViewJobButton.ControlPermissions.ApplyPermissionType()
                    .Main_FileLocationSelectorButton.ControlPermissions.ApplyPermissionType()
                    .Main_ExtViewFileFolderButton.ControlPermissions.ApplyPermissionType()
                    .Main_EditClientButton.ControlPermissions.ApplyPermissionType()

                    ' The tab pages are applied last, so tab visibility reflects the add-mode
                    ' rules above.
                    .MainTab.ControlPermissions.ApplyPermissionType()
                    .QuoteItemTab.ControlPermissions.ApplyPermissionType()
                    .QuoteOptionTab.ControlPermissions.ApplyPermissionType()
                    .QuotationTab.ControlPermissions.ApplyPermissionType()

                    ' The selected tab and its Save button are applied a second time, matching the
                    ' second reset made for them earlier.
                    If .Tabs.SelectedTab = .QuoteItemTab.Name Then .QuoteItemTab.ControlPermissions.ApplyPermissionType()
                    If .Tabs.SelectedTab = .QuoteItemTab.Name Then .QuoteItemSaveButton.ControlPermissions.ApplyPermissionType()
                    If .Tabs.SelectedTab = .QuoteOptionTab.Name Then .QuoteOptionTab.ControlPermissions.ApplyPermissionType()
                    If .Tabs.SelectedTab = .QuoteOptionTab.Name Then .QuoteOptionSaveButton.ControlPermissions.ApplyPermissionType()
                    If .Tabs.SelectedTab = .QuotationTab.Name Then .QuotationTab.ControlPermissions.ApplyPermissionType()

                End With
            Catch ex As ScreenDataException
                ' A ScreenDataException aborts the screen with its own details.
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
            Finally
                ' Reports any pending abort under this method's name.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, , "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Quote\Quote.Details\BusinessLogic.vb", "RefreshState")
            End Try
        End Sub

        ''' <summary>
        ''' The permission check stops Alt+S, or any direct call, from saving while the button is
        ''' hidden or disabled. PreSave can veto the save. Post-save and the refresh run only when
        ''' Main_Save succeeds; otherwise the screen stays dirty with the edits in place.
        ''' </summary>
        Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
            ' Starts True and is replaced by the Main_Save result.
            Dim allSavesSuccess As Boolean = True
            ' The Main tab has no grid, so gridSaved stays True and the refresh depends on
            ' Main_Save alone.
            Dim gridSaved As Boolean = True
            ' Becomes True only when Main_Save succeeds, and only then does Main_PostSave run. The
            ' Boolean Main_PostSave returns does not affect whether the refresh runs.
            Dim isPartialSuccess As Boolean = False

            With _cfg.Fields
                ' Ensure current control has permission to action
                If (.MainSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.Enabled) Then Exit Sub

                ' Pre Save
                If _cfg.DataBinder.Main_PreSave() = False Then Exit Sub

                ' Save
                allSavesSuccess = _cfg.DataBinder.Main_Save()

                ' Result
                If allSavesSuccess = True Then isPartialSuccess = True

                ' Post Save
                If isPartialSuccess Then _cfg.BusinessLogic.Main_PostSave()

                ' Final Refresh
                If allSavesSuccess And gridSaved Then _cfg.Refresh()

            End With
        End Sub

        ''' <summary>
        ''' The quote fields are saved first, then the item grid only if that succeeded. If both
        ''' succeed, the whole screen refreshes. If only the fields save, just the grid reloads and
        ''' the grid error message is shown.
        ''' </summary>
        Public Sub QuoteItemSaveButton_Click(sender As Object, e As EventArgs)
            ' Holds the QuoteItem_Save result. The grid save runs only when it is True.
            Dim allSavesSuccess As Boolean = True
            ' Becomes the QuoteItemGrid_Save result once the field save has succeeded.
            Dim gridSaved As Boolean = True
            Dim isPartialSuccess As Boolean = False

            With _cfg.Fields
                ' Ensure current control has permission to action
                If (.QuoteItemSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.Enabled) Then Exit Sub

                ' Pre Save
                If _cfg.DataBinder.QuoteItem_PreSave() = False Then Exit Sub

                ' Save
                allSavesSuccess = _cfg.DataBinder.QuoteItem_Save()

                ' Result
                If allSavesSuccess = True Then isPartialSuccess = True

                ' Save child grids
                If allSavesSuccess Then
                    ' Save QuoteItemGrid
                    If gridSaved Then gridSaved = _cfg.DataBinder.QuoteItemGrid_Save()
                    If .QuoteItemGrid.IsPartialSuccess = True Then isPartialSuccess = True
                    ' HasError is read after the grid save, so the message reflects that save's
                    ' ErrorCount.
                    If .QuoteItemGrid.HasError = True Then
                        ' For example, with ErrorCount 2 the message begins "2 record(s) could not
                        ' be saved." It is shown by the Else branch below after the grid reloads.
                        .QuoteItemGrid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .QuoteItemGrid.ErrorCount)
                    Else
                        ' Clearing the message means a later save without errors shows nothing
                        ' left over from before.
                        .QuoteItemGrid.SaveErrorMessage = Nothing
                    End If

                End If

                ' Final Refresh
                If allSavesSuccess And gridSaved Then
                    ' Both saves succeeded, so the whole screen refreshes.
                    _cfg.Refresh()
                Else
                    ' If the field save failed, nothing is reloaded and no grid message appears,
                    ' so the edits stay on screen.
                    If allSavesSuccess = True Then
                        ' Only the grid reloads here. The screen as a whole is not refreshed.
                        _cfg.DataBinder.Refresh_QuoteItemGrid()
                        If .QuoteItemGrid.HasError = True Then
                            ' The message appears after the reload, so the user reads it with the
                            ' reloaded rows in view. A failed grid save without HasError reloads
                            ' silently.
                            RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(.QuoteItemGrid.SaveErrorMessage)
                        End If
                    End If
                End If

            End With
        End Sub

        ''' <summary>
        ''' This saves only the option grid, with no PreSave or field save. allSavesSuccess stays
        ''' True, so a failed grid save always leads to a grid reload rather than a full refresh.
        ''' </summary>
        Public Sub QuoteOptionSaveButton_Click(sender As Object, e As EventArgs)
            ' Never changes, so the Else branch below always reloads the grid when the grid save
            ' fails.
            Dim allSavesSuccess As Boolean = True
            ' Becomes the QuoteOptionGrid_Save result.
            Dim gridSaved As Boolean = True
            Dim isPartialSuccess As Boolean = False

            With _cfg.Fields
                ' Ensure current control has permission to action
                If (.QuoteOptionSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.Enabled) Then Exit Sub

                ' Save
                If allSavesSuccess Then
                    ' Save QuoteOptionGrid
                    If gridSaved Then gridSaved = _cfg.DataBinder.QuoteOptionGrid_Save()
                    If .QuoteOptionGrid.IsPartialSuccess = True Then isPartialSuccess = True
                    ' HasError is read after the grid save.
                    If .QuoteOptionGrid.HasError = True Then
                        ' For example, an ErrorCount of 3 produces "3 record(s) could not be
                        ' saved." followed by the instructions.
                        .QuoteOptionGrid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .QuoteOptionGrid.ErrorCount)
                    Else
                        ' Clears any earlier message.
                        .QuoteOptionGrid.SaveErrorMessage = Nothing
                    End If

                End If

                ' Final Refresh
                If allSavesSuccess And gridSaved Then
                    ' The grid save succeeded, so the whole screen refreshes.
                    _cfg.Refresh()
                Else
                    If allSavesSuccess = True Then
                        ' Only the option grid reloads after a failed save.
                        _cfg.DataBinder.Refresh_QuoteOptionGrid()
                        If .QuoteOptionGrid.HasError = True Then
                            ' The error message is shown after the reload, when HasError is set.
                            RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(.QuoteOptionGrid.SaveErrorMessage)
                        End If
                    End If
                End If

            End With
        End Sub

        ''' <summary>
        ''' While adding, the dirty flag is cleared and the permissions are refreshed with All
        ''' before closing. This sets App.MainForm.IsModal, the menus and the other screens back
        ''' before the screen closes. A saved quote is refreshed instead of closed.
        ''' </summary>
        Public Sub CancelButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                ' A QuoteID with no value means the quote has never been saved.
                If Not .QuoteID.HasValue Then
                    ' Clearing the flag first is what lets the permission refresh below see a
                    ' clean state and unlock.
                    _cfg.DataBinder.IsDirty = False
                    ' This goes through Main_RefreshControlPermissions whichever tab is selected.
                    ' Alt+C calls this handler from all three tabs.
                    Me.Main_RefreshControlPermissions(UserInteractionType.All)
                    ' The screen closes only after the main form has been unlocked.
                    App.MainForm.CloseScreen(_cfg)
                Else
                    ' For a saved quote, clearing the dirty state is left to _cfg.Refresh, unlike
                    ' the add branch, which clears it explicitly.
                    _cfg.Refresh()
                End If
            End With
        End Sub

        ''' <summary>
        ''' Asks for confirmation and deletes through DataBinder.Delete. Only a Yes answer goes
        ''' ahead.
        ''' </summary>
        Public Sub DeleteButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                ' The screen closes only when the delete succeeds. Otherwise it stays open on the
                ' record.
                Dim result As DialogResult = RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?")

                If result = DialogResult.Yes Then
                    ' Starts False and is replaced by the Delete result.
                    Dim allDeletesSuccess As Boolean = False

                    allDeletesSuccess = _cfg.DataBinder.Delete()

                    If allDeletesSuccess Then
                        ' Closing happens only on success. A failed delete leaves the screen open
                        ' as it was.
                        App.MainForm.CloseScreen(_cfg)
                    End If
                End If
            End With
        End Sub

        ''' <summary>
        ''' On leaving the grid while it is invalid, a new current row is dropped. Validity covers
        ''' the whole grid, so an invalid row elsewhere also removes a new current row that is
        ''' itself complete.
        ''' </summary>
        Friend Sub QuoteItemGrid_Leave(sender As Object, e As EventArgs)
            ' Drops an incomplete new row when focus leaves the item grid.
            With _cfg.Fields
                If Not .QuoteItemGrid.CurrentRow(False) Is Nothing AndAlso
                    .QuoteItemGrid.CurrentRow(False).IsNewRow AndAlso
                    Not Me.QuoteItemGrid_RowIsValid(.QuoteItemGrid.CurrentRow(True)) Then

                    ' The new row is removed rather than kept with missing values.
                    .QuoteItemGrid.DeleteCurrentRow()
                End If
            End With
        End Sub

        ''' <summary>
        ''' Drops an incomplete new row when focus leaves the option grid.
        ''' </summary>
        Friend Sub QuoteOptionGrid_Leave(sender As Object, e As EventArgs)
            With _cfg.Fields
                If Not .QuoteOptionGrid.CurrentRow(False) Is Nothing AndAlso
                    .QuoteOptionGrid.CurrentRow(False).IsNewRow AndAlso
                    Not Me.QuoteOptionGrid_RowIsValid(.QuoteOptionGrid.CurrentRow(True)) Then

                    ' A new row with a missing or negative price is removed.
                    .QuoteOptionGrid.DeleteCurrentRow()
                End If
            End With
        End Sub

        ''' <summary>
        ''' Sets the status box colours from the cached quote's traffic light ID, starting from
        ''' default colours, then reapplies the box's permissions.
        ''' </summary>
        Friend Sub ApplyTrafficLight()
            With _cfg.Fields
                ' ForeColor is set to Nothing, which clears the previous record's text colour.
                .QuoteStatusNameTextBox.ForeColor = Nothing
                ' Defaults are applied first, so a new quote, or one without a traffic light ID,
                ' shows these colours instead of the previous record's.
                .QuoteStatusNameTextBox.ReadOnlyBackColor = TrafficLightHelper.TrafficLightBGColour(12)
                ' Only a saved quote has a cached traffic light ID to read.
                If .QuoteID.HasValue Then
                    ' Both checks are needed: the cached Data must not be empty, and
                    ' TRAFFICLIGHTID must have a value, before .Value is read below.
                    If GeneralHelpers.IsNotEmpty(SCREENDATA.CacheItem.Data) AndAlso SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(ZALRONOR.Common.DAL.Silos.Quote.Fields.TRAFFICLIGHTID).HasValue Then
                        ' The text colour comes from the record's traffic light ID.
                        .QuoteStatusNameTextBox.ForeColor = TrafficLightHelper.TrafficLightFGColour(SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(ZALRONOR.Common.DAL.Silos.Quote.Fields.TRAFFICLIGHTID).Value)
                        ' The background uses the same ID.
                        .QuoteStatusNameTextBox.ReadOnlyBackColor = TrafficLightHelper.TrafficLightBGColour(SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(ZALRONOR.Common.DAL.Silos.Quote.Fields.TRAFFICLIGHTID).Value)
                    End If
                End If
                ' Permissions are reapplied after the colour change.
                .QuoteStatusNameTextBox.ControlPermissions.ApplyPermissionType()
            End With
        End Sub

        ''' <summary>
        ''' Sets the QuoteItem and QuoteOption tab captions. A saved quote shows counts from the
        ''' cache, for example "Quote Items (3)", while a new quote shows the plain names.
        ''' </summary>
        Friend Sub ApplyTabCount()
            With _cfg.Fields
                If .QuoteID.HasValue Then
                    ' The counts come from the cached quote record. A null count concatenates as
                    ' empty text, so the caption shows "Quote Items ()".
                    .Tabs.SetCaption("QuoteItem", "Quote Items (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(ZALRONOR.Common.DAL.Silos.Quote.Fields.QUOTEITEMCOUNT) & ")")
                    ' The option count comes from the same cached record as the item count.
                    .Tabs.SetCaption("QuoteOption", "Quote Options (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(ZALRONOR.Common.DAL.Silos.Quote.Fields.QUOTEOPTIONCOUNT) & ")")

                Else
                    ' While adding there is no count to show.
                    .Tabs.SetCaption("QuoteItem", "Quote Items")
                    .Tabs.SetCaption("QuoteOption", "Quote Options")
                End If
            End With
        End Sub

        ''' <summary>
        ''' Cancels the quote: confirm, run Quote_Cancel, reset the status through Quote_SetStatus,
        ''' then refresh. Returns True only when both procedures succeed.
        ''' </summary>
        Friend Function CancelQuote() As Boolean
            With _cfg.Fields
                ' The confirmation is fixed, non-empty text, so the IsNullOrEmpty check always
                ' passes and the dialog is always shown.
                Dim confirmation As String = "Are you sure you want to cancel this Quote?"
                ' Only a No answer stops the cancel. Any other DialogResult carries on, whereas
                ' DeleteButton_Click continues only on Yes.
                If Not String.IsNullOrEmpty(confirmation) AndAlso (RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowYesNo(confirmation)) = DialogResult.No Then Return False

                ' Holds each procedure's result in turn.
                Dim result As ZALRONOR.Common.DAL.Framework.ProcResult
                ' Stays True unless a procedure fails.
                Dim allProcExecutesSuccess As Boolean = True

                ' Execute Cancel Quote
                result = RENNONOR.DataLayer.Quote_Cancel.Execute(.QuoteID)
                ' A failed cancel is logged only when it is not a validation failure. The user
                ' always sees the message, and the screen refreshes before returning.
                If Not result.Success Then
                    allProcExecutesSuccess = False
                    If result.IsNotValidation Then MainForm.LogScreenProcResultError(result, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Quote\Quote.Details\BusinessLogic.vb", "CancelQuote")
                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(result.UserErrorMessage)
                    _cfg.Refresh()
                    ' Returning here means Quote_SetStatus never runs after a failed cancel.
                    Return False
                End If

                ' Execute Set Status
                result = RENNONOR.DataLayer.Quote_SetStatus.Execute(.QuoteID, Nothing)
                ' A failed status reset shows its message, and the refresh below still runs.
                If Not result.Success Then
                    allProcExecutesSuccess = False
                    If result.IsNotValidation Then MainForm.LogScreenProcResultError(result, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Quote\Quote.Details\BusinessLogic.vb", "CancelQuote")
                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(result.UserErrorMessage)
                End If

                ' The refresh runs whether or not the status reset succeeded.
                _cfg.Refresh()
                ' False means the status reset failed after a successful cancel.
                Return allProcExecutesSuccess
            End With
        End Function

        ''' <summary>
        ''' Resets the quote's status after a successful Main save. Returns False when QuoteID is
        ''' missing or when the procedure fails.
        ''' </summary>
        Friend Function Main_PostSave() As Boolean
            With _cfg.Fields
                ' The save is expected to have filled QuoteID. Without it the status cannot be
                ' set, and False is returned after the message.
                If Not .QuoteID.HasValue Then
                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK("Post Save Field QuoteID is NULL")
                    Return False
                End If

                Dim result As ZALRONOR.Common.DAL.Framework.ProcResult
                Dim allProcExecutesSuccess As Boolean = True

                ' The status is reset after every successful Main save. Passing Nothing is the
                ' same call that CancelQuote makes.
                result = RENNONOR.DataLayer.Quote_SetStatus.Execute(.QuoteID, Nothing)
                If Not result.Success Then
                    allProcExecutesSuccess = False
                    ' The failure is logged only when it is not a validation failure.
                    If result.IsNotValidation Then MainForm.LogScreenProcResultError(result, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Quote\Quote.Details\BusinessLogic.vb", "Main_PostSave")
                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(result.UserErrorMessage)
                End If
                ' True only when the status procedure succeeded.
                Return allProcExecutesSuccess
            End With
        End Function

        ''' <summary>
        ''' Rejects the quote after confirmation and refreshes the screen. Returns False when the
        ''' user answers No or when the status procedure fails.
        ''' </summary>
        Friend Function MarkAsRejected() As Boolean
            With _cfg.Fields
                Dim confirmation As String = "Are you sure you want to reject this Quote?"
                ' Only a No answer stops the rejection.
                If Not String.IsNullOrEmpty(confirmation) AndAlso (RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowYesNo(confirmation)) = DialogResult.No Then Return False

                Dim result As ZALRONOR.Common.DAL.Framework.ProcResult
                Dim allProcExecutesSuccess As Boolean = True

                ' 4 is the value GetState reads as Rejected. The refresh below re-evaluates state,
                ' so the reject, e-mail and job buttons hide once it succeeds.
                result = RENNONOR.DataLayer.Quote_SetStatus.Execute(.QuoteID, 4)
                If Not result.Success Then
                    allProcExecutesSuccess = False
                    If result.IsNotValidation Then MainForm.LogScreenProcResultError(result, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Quote\Quote.Details\BusinessLogic.vb", "MarkAsRejected")
                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(result.UserErrorMessage)
                End If
                ' The screen refreshes whether or not the status change succeeded.
                _cfg.Refresh()
                ' True only when the status procedure succeeded.
                Return allProcExecutesSuccess
            End With
        End Function

    End Class

End Namespace
