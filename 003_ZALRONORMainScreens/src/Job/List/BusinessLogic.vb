' Handles user actions on the job list screen: a filter panel of combo boxes, text boxes, date
' pickers and a quote selector, above a grid of jobs whose rows open job or job product detail
' screens. Most handlers work through the Configuration passed to the constructor, using its
' Fields for controls, its DataBinder for filter validation and grid loading, and its flags
' IsInitialised, IsFilterButtonClicked and IsAbortAndClose. Each filter change handler
' re-evaluates whether the filter button may be used and drops the cached grid data. Once the
' screen is initialised, it also hides the content panel until the user filters again. The filter
' and clear buttons set IsFilterButtonClicked and call Refresh, and RefreshGrids_GridTab reloads
' the grid only when it is stale. Leave handlers range-check numeric and date filters, showing a
' message and clearing any value outside its limits.
Option Explicit On

Imports System.Windows.Forms
Imports ZALRONOR.Common
Imports ZALRONOR.Main.Screens.Quote
Imports ZALRONOR.Main.Screens.Job
Imports ZALRONOR.Main.Screens.JobProduct
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Css
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Structures
Imports ZALRONOR.Main.Screens.Quote.Selector
Imports ZALRONOR.Common.DAL
Imports ZALRONOR.Common.DAL.Silos
Imports ZALRONOR.Main.Screens.Operations

Namespace Job.List
''' <summary>
''' Keeps no state of its own besides the configuration; the screen state these handlers share lives
''' on _cfg and on Grid_DATA and FILTER_PANEL_DATA.
''' </summary>
Public Class BusinessLogic

    ''' <summary>
    ''' Set once in the constructor; each handler reads controls, flags and the data binder from it,
    ''' so it must be the Configuration whose Fields these handlers are wired to.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    Public Sub New(ByVal config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' Switching tabs calls Refresh without touching IsFilterButtonClicked or the grid cache,
    ''' unlike the filter and clear buttons, which set the flag first.
    ''' </summary>
    Friend Sub TabChanged(ByVal sender As Object, ByVal e As EventArgs)
        _cfg.Refresh()
    End Sub

    ''' <summary>
    ''' Opens the job details screen with default spawn parameters and no JobID, whereas the grid's
    ''' edit button passes the row's JobID to the same screen.
    ''' </summary>
    Public Sub ADDJOBBUTTON_Click(ByVal sender As Object, ByVal e As EventArgs)
        With _cfg.Fields
            App.MainForm.OpenScreen(
            GetType(Job.Details.Configuration),
            New Job.Details.SpawnParameters(),
            False
            )
        End With
    End Sub

    ''' <summary>
    ''' Keyboard shortcuts for the filter panel. Each recognised key returns after it is handled, so
    ''' at most one branch runs per key press; keys that match no branch fall through with no
    ''' effect.
    ''' </summary>
    Public Sub KeyDown(ByVal e As KeyEventArgs)
        With _cfg

            ' F11 returns before any other check, so it never reaches the branches below.
            If e.KeyCode = Keys.F11 Then Return

            ' In VB "=" binds tighter than "And", so this reads as e.Alt And (e.KeyCode = Keys.C),
            ' a non-short-circuit Boolean And; Alt+C is consumed with no action, just as F11 is.
            If e.Alt And e.KeyCode = Keys.C Then Return

            ' F4 does not toggle the panel itself; it only highlights whichever of the expand or
            ' collapse buttons fits the current state.
            If e.KeyCode = Keys.F4 Then

                ' A zero-width column for the expanded filter panel is read as the collapsed
                ' state, so the expand button is highlighted; any other width highlights the
                ' collapse button.
                If App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                    _cfg.Fields.FilterPanelExpandButton.Highlight()
                Else
                    _cfg.Fields.FilterPanelCollapseButton.Highlight()
                End If


                Return
            End If

            If e.Alt And e.KeyCode = Keys.F Then
                ' Alt+F runs the filter only when the filter button's current permission is Full,
                ' so the shortcut does not get round an unavailable button. Focus moves to the
                ' button first, then FilterButton_Click runs with null sender and args, neither of
                ' which it reads.
                If _cfg.Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Full Then
                    _cfg.Fields.FilterPanelFilterButton.Select()
                    _cfg.BusinessLogic.FilterButton_Click(Nothing, Nothing)
                End If

                Return
            End If

            ' Alt+L has no permission check and always clears, moving focus to the clear button
            ' before calling ClearFilterButton_Click with null arguments.
            If e.Alt And e.KeyCode = Keys.L Then
                _cfg.Fields.FilterPanelClearButton.Select()
                _cfg.BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                Return
            End If

        End With
    End Sub

    ''' <summary>
    ''' The grid must be initialised before any data load, so Initialise runs the first time this
    ''' tab is refreshed; the reload that follows is skipped when nothing has changed.
    ''' </summary>
    Public Sub RefreshGrids_GridTab(ByVal sender As Object, ByVal e As EventArgs)

        If Not _cfg.Fields.Grid.IsInitialised Then
            _cfg.Fields.Grid.Initialise()
        End If

        ' Reloads unless all three hold: the configuration is initialised, the grid is not dirty
        ' and Grid_DATA is valid. For example, initialised, clean and valid gives Not(True AndAlso
        ' True) OrElse Not True, which is False, so there is no reload. The same state with
        ' IsDirty True gives Not(True AndAlso False), which is True, and the grid is rebound.
        If Not (_cfg.IsInitialised AndAlso Not _cfg.Fields.Grid.IsDirty) OrElse Not Grid_DATA.IsValid() Then
            _cfg.DataBinder.Refresh_Grid()
        End If

    End Sub

    ''' <summary>
    ''' Dispatches grid button clicks by the button's name string. A name matching neither case does
    ''' nothing, so renaming a grid button column means changing the literal here as well.
    ''' </summary>
    Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
        With _cfg.Fields

            Select Case buttonName

                Case "GRID_VIEWJOBPRODUCTBUTTON"

                    ' Rows whose JobID cell is Nothing are ignored, so no product screen is opened
                    ' without a job.
                    If row(Fields.Grid_Columns.JobID) Is Nothing Then Exit Sub

                    ' Passes both the row's ClientID and JobID; each cell goes through CType to
                    ' Integer?, so a cell value that cannot convert to an integer throws here.
                    App.MainForm.OpenScreen( _
                    GetType(JobProduct.Details.Configuration), _
                    New JobProduct.Details.SpawnParameters With _
                    { _
                    .ClientID = CType(row(Fields.Grid_Columns.ClientID), Integer?), _
                    .JobID = CType(row(Fields.Grid_Columns.JobID), Integer?) _
                    }, _
                    False)

                ' Opens the same job details screen as the add button, differing only in carrying
                ' the row's JobID.
                Case "GRID_EDITJOBBUTTON"

                    ' As with the product button, a row with no JobID opens nothing.
                    If row(Fields.Grid_Columns.JobID) Is Nothing Then Exit Sub

                    App.MainForm.OpenScreen( _
                    GetType(Job.Details.Configuration), _
                    New Job.Details.SpawnParameters With _
                    { _
                    .JobID = CType(row(Fields.Grid_Columns.JobID), Integer?) _
                    }, _
                    False)

            End Select
        End With
    End Sub

    ''' <summary>
    ''' Double-click forwards to the edit button's case only when that button could be used: with
    ''' Full permission, or with ReadOnly permission when the button is neither a data action nor
    ''' modal. NoAccess, or ReadOnly on a data-action or modal button, makes the double-click do
    ''' nothing. Fields here is the Fields type, not the With target.
    ''' </summary>
    Friend Sub Grid_RowDoubleClick(ByVal sender As Object, ByVal row As GridRow)
        With _cfg.Fields

            If (Fields.Grid_Columns.EditJobButton.ControlPermissions.CurrentPermissionType = PermissionType.Full) OrElse _
            (Fields.Grid_Columns.EditJobButton.ControlPermissions.CurrentPermissionType = PermissionType.[ReadOnly] AndAlso Not Fields.Grid_Columns.EditJobButton.IsDataAction AndAlso Not Fields.Grid_Columns.EditJobButton.ControlPermissions.IsModal) Then
                Grid_ButtonClick(sender, "GRID_EDITJOBBUTTON", row)
            End If

        End With
    End Sub

    ''' <summary>
    ''' Drops the cached grid data and marks the filter as applied before Refresh, so Refresh sees
    ''' both the new flag and an empty cache.
    ''' </summary>
    Public Sub FilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        With _cfg.Fields

            Grid_DATA.CacheItem = Nothing

            _cfg.IsFilterButtonClicked = True
            _cfg.Refresh()

        End With
    End Sub

    ''' <summary>
    ''' Returns the screen to an unfiltered state: drops cached data, replaces the spawn parameters
    ''' with defaults, blanks every filter control, then clears IsFilterButtonClicked before
    ''' Refresh.
    ''' </summary>
    Public Sub ClearFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        With _cfg.Fields

            Grid_DATA.CacheItem = Nothing

            ' A new SpawnParameters instance discards whatever parameters the screen was opened
            ' with.
            _cfg.SpawnParameters = New SpawnParameters()

            .ClientIDFilterComboBox.SelectedValue = Nothing

            .ClientContactIDFilterComboBox.SelectedValue = Nothing

            .JobNoFilterTextBox.Value = Nothing


            .JobByUIDFilterComboBox.SelectedValue = Nothing

            ' Unlike the other combo boxes, job status is reset to -1 rather than Nothing.
            .JobStatusIDFilterComboBox.SelectedValue = -1


            ' The quote filter is held in two places, the QuoteID field and the selector's
            ' displayed text; both are cleared together here, as in the client handler, so the ID
            ' and the text stay in step.
            .QuoteID = Nothing

            .QuoteIDFilterSelector.Value = Nothing

            .ChassisNoFilterTextBox.Value = Nothing

            .PORefFilterTextBox.Value = Nothing
            .ProductionYearFilterTextBox.Value = Nothing

            .CabTypeIDFilterComboBox.SelectedValue = Nothing

            .BuildTypeIDFilterComboBox.SelectedValue = Nothing
            .EndClientIDFilterComboBox.SelectedValue = Nothing

            .StartDateFromFilterDatePicker.Value = Nothing
            .StartDateToFilterDatePicker.Value = Nothing

            .CompletionDateFromFilterDatePicker.Value = Nothing
            .CompletionDateToFilterDatePicker.Value = Nothing

            .QuoteNoFilterTextBox.Value = Nothing

            ' The flag is cleared only after every filter is blank, and before Refresh reads it.
            _cfg.IsFilterButtonClicked = False
            _cfg.Refresh()

        End With
    End Sub

    Public Sub CollapseFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' Collapses the panel, then moves focus into the content starting from the content panel's
        ' first control. This needs the content panel to be found as a TableLayoutPanel holding at
        ' least one control, or the cast or the Controls(0) lookup throws.
        App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
        _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing), TableLayoutPanel).Controls(0), True)
    End Sub

    Public Sub ExpandFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' Expanding is followed by SelectFirstFilter, the counterpart of the collapse path, which
        ' moves focus into the content.
        App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
        _cfg.SelectFirstFilter()
    End Sub

    ''' <summary>
    ''' Opens the quote selector as a dialog, seeding it with the current client filter as
    ''' Main_ClientID and no preselected quote.
    ''' </summary>
    Public Sub QuoteIDFilterSelector_Button_Click(ByVal sender As Object, ByVal e As EventArgs)
        With _cfg.Fields

            Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(Screens.Quote.Selector.Configuration), _
                                                                   New Screens.Quote.Selector.SpawnParameters() With {.Main_ClientID = _cfg.Fields.ClientIDFilterComboBox.SelectedValue, .QuoteID = Nothing})
            ' Any dialog result other than Cancel counts as a choice. The result's Fields are cast
            ' to the selector's Fields type, and the quote ID is stored while the quote number is
            ' shown as text.
            If Not result.Result = DialogResult.Cancel Then
                .QuoteID = CType(result.Fields, Screens.Quote.Selector.Fields).QuoteID
                .QuoteIDFilterSelector.Value = CType(result.Fields, Screens.Quote.Selector.Fields).QuoteNoText
            End If

        End With
    End Sub


    ''' <summary>
    ''' Besides the steps shared by every filter handler, a client change rebuilds the dependent
    ''' contact list and clears the quote filter, because both depend on the selected client.
    ''' </summary>
    Public Sub ClientIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            With _cfg.Fields
                ' Filters_IsValid decides whether the filter button is available, Full when valid
                ' and NoAccess otherwise. This sets the modal permission, separate from the
                ' dependency permissions set further down.
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.NoAccess
                End If

                ' The contact chosen earlier belongs to the previous client, so the selection is
                ' cleared before the list is reloaded or emptied.
                .ClientContactIDFilterComboBox.SelectedValue = Nothing

                If Not .ClientIDFilterComboBox.SelectedValue Is Nothing Then

                    ' Fetches the contact list for the newly selected client through the data
                    ' layer and keeps the result in FILTER_PANEL_DATA.ClientContactID_CACHEITEM;
                    ' its Success flag decides whether the list is loaded or an error is raised.
                    FILTER_PANEL_DATA.ClientContactID_CACHEITEM = Helpers.RENNONOR.DataLayer.Contact_SimpleList.Get(.ClientIDFilterComboBox.SelectedValue, Nothing, False, Nothing) 'get Data with calling method .Get  

                    If FILTER_PANEL_DATA.ClientContactID_CACHEITEM.Success Then
                        ' The combo box is filled with CONTACTID as its value and CONTACTSHORTNAME
                        ' as display text, between setting WFSV.IsSuppressEvents to True and back
                        ' to False.
                        WFSV.IsSuppressEvents = True
                        .ClientContactIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ClientContactID_CACHEITEM.Data, Silos.Contact_SimpleList.Fields.CONTACTID, Silos.Contact_SimpleList.Fields.CONTACTSHORTNAME)
                        WFSV.IsSuppressEvents = False

                        ' A selected client makes the contact filter fully usable; with no client
                        ' the list is cleared and the combo becomes read-only instead.
                        .ClientContactIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Full
                    Else
                        ' A failed fetch is thrown as a ScreenDataException built from the cache
                        ' item, caught by this handler's own catch, which aborts and closes the
                        ' screen.
                        Throw New ScreenDataException(FILTER_PANEL_DATA.ClientContactID_CACHEITEM, False)
                    End If

                Else
                    .ClientContactIDFilterComboBox.Clear()
                    .ClientContactIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.[ReadOnly]
                End If

                ' The chosen quote is cleared because the quote selector opens filtered by client,
                ' and the selector button is made fully usable whatever the client state.
                .QuoteID = Nothing
                .QuoteIDFilterSelector.Value = Nothing
                .QuoteIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Full

                ' Dropping the cached grid data keeps results for the old filters from being
                ' reused.
                Grid_DATA.CacheItem = Nothing

                ' Changes made before IsInitialised is set leave the content panel and the filter
                ' flag untouched.
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False 'set to false so the input form is shown.
                    _cfg.SetContentPanelVisibility(False) 'Hide the Content Panel
                End If

            End With

        Catch sde As ScreenDataException
            ' A ScreenDataException passes on its own error type, parameter text and user message;
            ' any other exception is recorded as ScreenUnhandledError with its message and stack
            ' trace.
            _cfg.SetAbortAndClose(CType(sde.ErrorType, Integer), sde.Message, sde.ParameterText, sde.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
        Finally
            ' Reports a critical error whenever IsAbortAndClose is set once the handler finishes,
            ' whether the catch above set it or it was already set before this call.
            If _cfg.IsAbortAndClose Then
                My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing)
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Same sequence as each filter change handler that follows: recompute filter button access
    ''' from Filters_IsValid and drop the cached grid data. Once initialised, it also clears
    ''' IsFilterButtonClicked and hides the content panel, so results for the old filters are not
    ''' left on display. Errors go through SetAbortAndClose and the same Finally check.
    ''' </summary>
    Public Sub ClientContactIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            With _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.NoAccess
                End If

                Grid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False 'set to false so the input form is shown.
                    _cfg.SetContentPanelVisibility(False) 'Hide the Content Panel
                End If

            End With

        Catch sde As ScreenDataException
            _cfg.SetAbortAndClose(CType(sde.ErrorType, Integer), sde.Message, sde.ParameterText, sde.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then
                My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' The job number range check happens separately in JobNoFilterTextBox_Leave, so this runs on
    ''' each text change even for out-of-range values, and Filters_IsValid is the only gate on the
    ''' filter button here.
    ''' </summary>
    Public Sub JobNoFilterTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            With _cfg.Fields
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.NoAccess
                End If

                Grid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False 'set to false so the input form is shown.
                    _cfg.SetContentPanelVisibility(False) 'Hide the Content Panel
                End If

            End With

        Catch sde As ScreenDataException
            _cfg.SetAbortAndClose(CType(sde.ErrorType, Integer), sde.Message, sde.ParameterText, sde.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then
                My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' No dependent controls are reset for this combo box, unlike the client filter, which also
    ''' reloads contacts and clears the quote.
    ''' </summary>
    Public Sub JobByUIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            With _cfg.Fields
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.NoAccess
                End If

                Grid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False 'set to false so the input form is shown.
                    _cfg.SetContentPanelVisibility(False) 'Hide the Content Panel
                End If

            End With

        Catch sde As ScreenDataException
            _cfg.SetAbortAndClose(CType(sde.ErrorType, Integer), sde.Message, sde.ParameterText, sde.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then
                My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' This handler treats every job status value alike, including the -1 used by the clear button,
    ''' and leaves any judgement of the value to Filters_IsValid.
    ''' </summary>
    Public Sub JobStatusIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            With _cfg.Fields
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.NoAccess
                End If

                Grid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False 'set to false so the input form is shown.
                    _cfg.SetContentPanelVisibility(False) 'Hide the Content Panel
                End If

            End With

        Catch sde As ScreenDataException
            _cfg.SetAbortAndClose(CType(sde.ErrorType, Integer), sde.Message, sde.ParameterText, sde.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then
                My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing)
            End If
        End Try
    End Sub


    ''' <summary>
    ''' QuoteID is not changed here; it is updated together with the selector text only by the
    ''' selector button and by the client and clear handlers.
    ''' </summary>
    Public Sub QuoteIDFilterSelector_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            With _cfg.Fields
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.NoAccess
                End If

                Grid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False 'set to false so the input form is shown.
                    _cfg.SetContentPanelVisibility(False) 'Hide the Content Panel
                End If

            End With

        Catch sde As ScreenDataException
            _cfg.SetAbortAndClose(CType(sde.ErrorType, Integer), sde.Message, sde.ParameterText, sde.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then
                My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Chassis number is free text with no range check in this class, so Filters_IsValid alone
    ''' decides whether it allows filtering.
    ''' </summary>
    Public Sub ChassisNoFilterTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            With _cfg.Fields
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.NoAccess
                End If

                Grid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False 'set to false so the input form is shown.
                    _cfg.SetContentPanelVisibility(False) 'Hide the Content Panel
                End If

            End With

        Catch sde As ScreenDataException
            _cfg.SetAbortAndClose(CType(sde.ErrorType, Integer), sde.Message, sde.ParameterText, sde.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then
                My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Like chassis number, the PO reference has no Leave range check in this class.
    ''' </summary>
    Public Sub PORefFilterTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            With _cfg.Fields
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.NoAccess
                End If

                Grid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False 'set to false so the input form is shown.
                    _cfg.SetContentPanelVisibility(False) 'Hide the Content Panel
                End If

            End With

        Catch sde As ScreenDataException
            _cfg.SetAbortAndClose(CType(sde.ErrorType, Integer), sde.Message, sde.ParameterText, sde.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then
                My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Production year is accepted here as typed; ProductionYearFilterTextBox_Leave later clears
    ''' values outside MinValue..MaxValue.
    ''' </summary>
    Public Sub ProductionYearFilterTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            With _cfg.Fields
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.NoAccess
                End If

                Grid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False 'set to false so the input form is shown.
                    _cfg.SetContentPanelVisibility(False) 'Hide the Content Panel
                End If

            End With

        Catch sde As ScreenDataException
            _cfg.SetAbortAndClose(CType(sde.ErrorType, Integer), sde.Message, sde.ParameterText, sde.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then
                My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing)
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Cab type has no dependent controls; only the shared availability, cache and visibility steps
    ''' apply.
    ''' </summary>
    Public Sub CabTypeIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            With _cfg.Fields
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.NoAccess
                End If

                Grid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False 'set to false so the input form is shown.
                    _cfg.SetContentPanelVisibility(False) 'Hide the Content Panel
                End If

            End With

        Catch sde As ScreenDataException
            _cfg.SetAbortAndClose(CType(sde.ErrorType, Integer), sde.Message, sde.ParameterText, sde.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then
                My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Build type is handled the same way as cab type, with nothing else reset.
    ''' </summary>
    Public Sub BuildTypeIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            With _cfg.Fields
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.NoAccess
                End If

                Grid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False 'set to false so the input form is shown.
                    _cfg.SetContentPanelVisibility(False) 'Hide the Content Panel
                End If

            End With

        Catch sde As ScreenDataException
            _cfg.SetAbortAndClose(CType(sde.ErrorType, Integer), sde.Message, sde.ParameterText, sde.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then
                My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' The end client filter is not tied to the client filter in this class: selecting a client
    ''' reloads only the contact list, and this change resets nothing else.
    ''' </summary>
    Public Sub EndClientIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            With _cfg.Fields
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.NoAccess
                End If

                Grid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False 'set to false so the input form is shown.
                    _cfg.SetContentPanelVisibility(False) 'Hide the Content Panel
                End If

            End With

        Catch sde As ScreenDataException
            _cfg.SetAbortAndClose(CType(sde.ErrorType, Integer), sde.Message, sde.ParameterText, sde.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then
                My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Each date picker is handled on its own; nothing in this class compares a From date with its
    ''' To date.
    ''' </summary>
    Public Sub StartDateFromFilterDatePicker_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            With _cfg.Fields
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.NoAccess
                End If

                Grid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False 'set to false so the input form is shown.
                    _cfg.SetContentPanelVisibility(False) 'Hide the Content Panel
                End If

            End With

        Catch sde As ScreenDataException
            _cfg.SetAbortAndClose(CType(sde.ErrorType, Integer), sde.Message, sde.ParameterText, sde.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then
                My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing)
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Start Date To goes through the same steps as Start Date From, whatever its relation to the
    ''' From value.
    ''' </summary>
    Public Sub StartDateToFilterDatePicker_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            With _cfg.Fields
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.NoAccess
                End If

                Grid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False 'set to false so the input form is shown.
                    _cfg.SetContentPanelVisibility(False) 'Hide the Content Panel
                End If

            End With

        Catch sde As ScreenDataException
            _cfg.SetAbortAndClose(CType(sde.ErrorType, Integer), sde.Message, sde.ParameterText, sde.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then
                My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing)
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Completion dates follow the same pattern as start dates.
    ''' </summary>
    Public Sub CompletionDateFromFilterDatePicker_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            With _cfg.Fields
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.NoAccess
                End If

                Grid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False 'set to false so the input form is shown.
                    _cfg.SetContentPanelVisibility(False) 'Hide the Content Panel
                End If

            End With

        Catch sde As ScreenDataException
            _cfg.SetAbortAndClose(CType(sde.ErrorType, Integer), sde.Message, sde.ParameterText, sde.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then
                My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Completion Date To goes through the same steps as Completion Date From, whatever its
    ''' relation to the From value.
    ''' </summary>
    Public Sub CompletionDateToFilterDatePicker_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            With _cfg.Fields
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.NoAccess
                End If

                Grid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False 'set to false so the input form is shown.
                    _cfg.SetContentPanelVisibility(False) 'Hide the Content Panel
                End If

            End With

        Catch sde As ScreenDataException
            _cfg.SetAbortAndClose(CType(sde.ErrorType, Integer), sde.Message, sde.ParameterText, sde.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then
                My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' The quote number text filter is separate from the quote selector's QuoteID; both may be set
    ''' at once, and this handler only re-gates the button and drops the cache.
    ''' </summary>
    Public Sub QuoteNoFilterTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            With _cfg.Fields
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.NoAccess
                End If

                Grid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False 'set to false so the input form is shown.
                    _cfg.SetContentPanelVisibility(False) 'Hide the Content Panel
                End If

            End With

        Catch sde As ScreenDataException
            _cfg.SetAbortAndClose(CType(sde.ErrorType, Integer), sde.Message, sde.ParameterText, sde.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then
                My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' The minimum check runs first. If it clears the value, the maximum check finds Nothing and is
    ''' skipped, so only one message appears. Example: with a MinValue of 1 and a MaxValue of
    ''' 999999, entering 0 shows the minimum message and blanks the box, while 1000000 passes the
    ''' first test and fails the second.
    ''' </summary>
    Public Sub JobNoFilterTextBox_Leave(ByVal sender As Object, ByVal e As EventArgs)

        With _cfg.Fields
            If Not .JobNoFilterTextBox.Value Is Nothing AndAlso _
               .JobNoFilterTextBox.Value < .JobNoFilterTextBox.MinValue Then

                MessageBoxHelper.ShowOK(String.Format("* Job No is less than the minimum value ({0}", .JobNoFilterTextBox.MinValue), False)
                ' The value is cleared rather than clamped, so an out-of-range number leaves the
                ' filter empty.
                .JobNoFilterTextBox.Value = Nothing

            End If

            If Not .JobNoFilterTextBox.Value Is Nothing AndAlso _
               .JobNoFilterTextBox.Value > .JobNoFilterTextBox.MaxValue Then

                MessageBoxHelper.ShowOK(String.Format("* Job No is greater than the maximum value ({0})", .JobNoFilterTextBox.MaxValue), False)
                .JobNoFilterTextBox.Value = Nothing

            End If
        End With

    End Sub

    ''' <summary>
    ''' Same minimum-then-maximum order as the job number check: with a MinValue of 1900, a year of
    ''' 1850 is reported and cleared, and the maximum test then finds Nothing.
    ''' </summary>
    Public Sub ProductionYearFilterTextBox_Leave(ByVal sender As Object, ByVal e As EventArgs)

        With _cfg.Fields

            If Not .ProductionYearFilterTextBox.Value Is Nothing AndAlso _
               .ProductionYearFilterTextBox.Value < .ProductionYearFilterTextBox.MinValue Then

                MessageBoxHelper.ShowOK(String.Format("* Production Year is less than the minimum value ({0}", .ProductionYearFilterTextBox.MinValue), False)
                .ProductionYearFilterTextBox.Value = Nothing

            End If

            If Not .ProductionYearFilterTextBox.Value Is Nothing AndAlso _
               .ProductionYearFilterTextBox.Value > .ProductionYearFilterTextBox.MaxValue Then

                MessageBoxHelper.ShowOK(String.Format("* Production Year is greater than the maximum value ({0})", .ProductionYearFilterTextBox.MaxValue), False)
                .ProductionYearFilterTextBox.Value = Nothing

            End If
        End With

    End Sub

    ''' <summary>
    ''' Checks Start Date From against its picker's own MinValue and MaxValue, which are shown as
    ''' dd/MM/yyyy in the message; a date failing the first test is cleared before the second runs.
    ''' </summary>
    Public Sub StartDateFromFilterDatePicker_Leave(ByVal sender As Object, ByVal e As EventArgs)

        With _cfg.Fields

            'Check the min start date
            If .StartDateFromFilterDatePicker.Value IsNot Nothing AndAlso _
               .StartDateFromFilterDatePicker.Value < .StartDateFromFilterDatePicker.MinValue Then

                MessageBoxHelper.ShowOK(String.Format("* Start Date From is before the minimum date ({0:dd/MM/yyyy})", .StartDateFromFilterDatePicker.MinValue), False)
                .StartDateFromFilterDatePicker.Value = Nothing

            End If

            'Check the max start date
            If .StartDateFromFilterDatePicker.Value IsNot Nothing AndAlso _
               .StartDateFromFilterDatePicker.Value > .StartDateFromFilterDatePicker.MaxValue Then

                MessageBoxHelper.ShowOK(String.Format("* Start Date From is after the maximum date ({0:dd/MM/yyyy})", .StartDateFromFilterDatePicker.MaxValue), False)
                .StartDateFromFilterDatePicker.Value = Nothing

            End If
        End With

    End Sub

    ''' <summary>
    ''' The To date is checked only against its own picker limits, not against the From date.
    ''' </summary>
    Public Sub StartDateToFilterDatePicker_Leave(ByVal sender As Object, ByVal e As EventArgs)

        With _cfg.Fields

            'Check the min start date
            If .StartDateToFilterDatePicker.Value IsNot Nothing AndAlso _
               .StartDateToFilterDatePicker.Value < .StartDateToFilterDatePicker.MinValue Then

                MessageBoxHelper.ShowOK(String.Format("* Start Date To is before the minimum date ({0:dd/MM/yyyy})", .StartDateToFilterDatePicker.MinValue), False)
                .StartDateToFilterDatePicker.Value = Nothing

            End If

            'Check the max start date
            If .StartDateToFilterDatePicker.Value IsNot Nothing AndAlso _
               .StartDateToFilterDatePicker.Value > .StartDateToFilterDatePicker.MaxValue Then

                MessageBoxHelper.ShowOK(String.Format("* Start Date To is after the maximum date ({0:dd/MM/yyyy})", .StartDateToFilterDatePicker.MaxValue), False)
                .StartDateToFilterDatePicker.Value = Nothing

            End If
        End With

    End Sub


    ''' <summary>
    ''' Same two-step check for Completion Date From, with the limits taken from its own picker.
    ''' </summary>
    Public Sub CompletionDateFromFilterDatePicker_Leave(ByVal sender As Object, ByVal e As EventArgs)

        With _cfg.Fields

            'Check the min completion date
            If .CompletionDateFromFilterDatePicker.Value IsNot Nothing AndAlso _
               .CompletionDateFromFilterDatePicker.Value < .CompletionDateFromFilterDatePicker.MinValue Then

                MessageBoxHelper.ShowOK(String.Format("* Completion Date From is before the minimum date ({0:dd/MM/yyyy})", .CompletionDateFromFilterDatePicker.MinValue), False)
                .CompletionDateFromFilterDatePicker.Value = Nothing

            End If

            'Check the max completion date
            If .CompletionDateFromFilterDatePicker.Value IsNot Nothing AndAlso _
               .CompletionDateFromFilterDatePicker.Value > .CompletionDateFromFilterDatePicker.MaxValue Then

                MessageBoxHelper.ShowOK(String.Format("* Completion Date From is after the maximum date ({0:dd/MM/yyyy})", .CompletionDateFromFilterDatePicker.MaxValue), False)
                .CompletionDateFromFilterDatePicker.Value = Nothing

            End If
        End With

    End Sub

    ''' <summary>
    ''' Completion Date To is checked only against its own picker limits, not against Completion
    ''' Date From.
    ''' </summary>
    Public Sub CompletionDateToFilterDatePicker_Leave(ByVal sender As Object, ByVal e As EventArgs)

        With _cfg.Fields

            'Check the min completion date
            If .CompletionDateToFilterDatePicker.Value IsNot Nothing AndAlso _
               .CompletionDateToFilterDatePicker.Value < .CompletionDateToFilterDatePicker.MinValue Then

                MessageBoxHelper.ShowOK(String.Format("* Completion Date To is before the minimum date ({0:dd/MM/yyyy})", .CompletionDateToFilterDatePicker.MinValue), False)
                .CompletionDateToFilterDatePicker.Value = Nothing

            End If

            'Check the max completion date
            If .CompletionDateToFilterDatePicker.Value IsNot Nothing AndAlso _
               .CompletionDateToFilterDatePicker.Value > .CompletionDateToFilterDatePicker.MaxValue Then

                MessageBoxHelper.ShowOK(String.Format("* Completion Date To is after the maximum date ({0:dd/MM/yyyy})", .CompletionDateToFilterDatePicker.MaxValue), False)
                .CompletionDateToFilterDatePicker.Value = Nothing

            End If
        End With

    End Sub

    ''' <summary>
    ''' Same minimum-then-maximum pattern as the job number box, applied to the quote number text
    ''' filter and independent of any quote chosen in the selector.
    ''' </summary>
    Public Sub QuoteNoFilterTextBox_Leave(ByVal sender As Object, ByVal e As EventArgs)

        With _cfg.Fields
            If Not .QuoteNoFilterTextBox.Value Is Nothing AndAlso _
               .QuoteNoFilterTextBox.Value < .QuoteNoFilterTextBox.MinValue Then

                MessageBoxHelper.ShowOK(String.Format("* Quote No is less than the minimum value ({0}", .QuoteNoFilterTextBox.MinValue), False)
                .QuoteNoFilterTextBox.Value = Nothing

            End If

            If Not .QuoteNoFilterTextBox.Value Is Nothing AndAlso _
               .QuoteNoFilterTextBox.Value > .QuoteNoFilterTextBox.MaxValue Then

                MessageBoxHelper.ShowOK(String.Format("* Quote No is greater than the maximum value ({0})", .QuoteNoFilterTextBox.MaxValue), False)
                .QuoteNoFilterTextBox.Value = Nothing

            End If
        End With

    End Sub

End Class
End Namespace
