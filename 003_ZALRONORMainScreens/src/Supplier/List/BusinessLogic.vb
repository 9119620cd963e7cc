' Handles the supplier list screen's user actions: opening the supplier details screen, keyboard
' shortcuts for the filter panel, grid refresh, and the filter buttons and filter fields. Each
' handler reads and updates the shared Configuration passed in. That configuration's Refresh uses
' IsFilterButtonClicked and filter validity to decide whether the content panel and grid are
' shown. Any filter edit clears the grid cache and hides the content until the filter is applied
' again, by the filter button, Alt+F or Enter in a filter field. Errors in the filter-change
' handlers become an abort-and-close on the configuration and are reported to the main form.
Option Explicit On
Option Strict On

Imports ZALRONOR.Main.Screens.Supplier.Details
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Constants

Namespace Supplier.List


Public Class BusinessLogic

    ''' <summary>
    ''' The Configuration that created this object, through which every handler reaches the fields,
    ''' the data binder and Refresh.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Sub New(config As Configuration)
        Me._cfg = config
    End Sub


    Public Sub ADDSUPPLIERBUTTON_Click(sender As Object, e As System.EventArgs)
        With _cfg.Fields
            ' Opens the details screen with new spawn parameters and no SupplierID set, unlike the
            ' edit path in Grid_ButtonClick, which passes the row's SupplierID.
            App.MainForm.OpenScreen(GetType(Supplier.Details.Configuration), New Supplier.Details.SpawnParameters, False)
        End With
    End Sub


    ''' <summary>
    ''' F11 and Alt+C take no action here. F4 points at a filter-panel button. Alt+F and Alt+L run
    ''' the same handlers as the filter and clear buttons, with null sender and arguments.
    ''' </summary>
    Public Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)
        With _cfg
            'Filter panel functions
            If e.KeyCode = Windows.Forms.Keys.F11 Then
                'Do nothing but allow function from the MainForm
            ElseIf (e.Alt And (e.KeyCode = Windows.Forms.Keys.C)) Then
                'Do nothing but ALT C is used for login screen
            ElseIf e.KeyCode = Windows.Forms.Keys.F4 Then
                ' A zero-width expanded filter panel column means the panel is collapsed, so the
                ' expand button is highlighted; otherwise the collapse button is.
                If (App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0) Then
                    _cfg.Fields.FilterPanelExpandButton.Highlight()
                Else
                    _cfg.Fields.FilterPanelCollapseButton.Highlight()
                End If
            ElseIf e.Alt And e.KeyCode = Windows.Forms.Keys.F Then
                ' Alt+F filters only while the filter button's current permission is VIEW; Alt+L
                ' has no permission check.
                If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.VIEW Then
                    .Fields.FilterPanelFilterButton.Select()
                    .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                End If
            ElseIf e.Alt And e.KeyCode = Windows.Forms.Keys.L Then
                .Fields.FilterPanelClearButton.Select()
                .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Initialises the grid on first use. It then reloads the grid through the data binder when the
    ''' screen is not yet initialised, the grid is dirty, or Grid_DATA is not valid. Example: during
    ''' ShowScreen, IsInitialised is still False, so the first call always reloads; later, a clean
    ''' grid with valid data keeps its rows.
    ''' </summary>
    Public Sub RefreshGrids_GridTab(sender As System.Object, e As System.EventArgs)

        With _cfg
            If Not (.Fields.Grid.IsInitialised) Then
                .Fields.Grid.Initialise()
            End If
            If Not (.IsInitialised AndAlso Not (.Fields.Grid.IsDirty)) OrElse Not (Grid_DATA.IsValid()) Then
                .DataBinder.Refresh_Grid()
            End If
        End With

    End Sub

    ''' <summary>
    ''' Only the edit button is handled. A row whose SupplierID is Nothing does nothing; otherwise
    ''' the details screen opens with that SupplierID cast to a nullable Integer.
    ''' </summary>
    Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As RalnoRo.WinForms.Controls.Grids.GridRow)
        With _cfg.Fields
            Select Case buttonName
                Case .Grid_Columns.EditSupplierButton.Name
                    If row.Value(.Grid_Columns.SupplierID) Is Nothing Then
                        Exit Sub
                    Else
                        App.MainForm.OpenScreen(GetType(Supplier.Details.Configuration), New Supplier.Details.SpawnParameters With {.SupplierID = CType(row.Value(Fields.Grid_Columns.SupplierID), Integer?)}, False)
                    End If
            End Select
        End With
    End Sub

    ''' <summary>
    ''' A double-click acts as the edit button, but only when that button's permission is VIEW, or
    ''' EDIT when it is neither a data action nor modal. Any other permission ignores the
    ''' double-click.
    ''' </summary>
    Friend Sub Grid_RowDoubleClick(sender As System.Object, row As RalnoRo.WinForms.Controls.Grids.GridRow)

        With _cfg.Fields
            If (.Grid_Columns.EditSupplierButton.ControlPermissions.CurrentPermissionType = PermissionType.VIEW) OrElse (.Grid_Columns.EditSupplierButton.ControlPermissions.CurrentPermissionType = PermissionType.EDIT AndAlso Not (.Grid_Columns.EditSupplierButton.IsDataAction) AndAlso Not (.Grid_Columns.EditSupplierButton.ControlPermissions.IsModal)) Then
                Grid_ButtonClick(sender, .Grid_Columns.EditSupplierButton.Name, row)
            End If
        End With

    End Sub

    ''' <summary>
    ''' Drops the grid cache and sets the flag that Refresh copies into IsContentShowing when the
    ''' filters are valid, so the content panel and grid appear.
    ''' </summary>
    Public Sub FilterButton_Click(sender As System.Object, e As System.EventArgs)
        With _cfg.Fields
            Grid_DATA.CacheItem = Nothing
            _cfg.IsFilterButtonClicked = True
            _cfg.Refresh()


        End With
    End Sub

    ''' <summary>
    ''' Resets the spawn parameters and filter controls, leaving the active checkbox checked. It
    ''' refreshes with IsFilterButtonClicked False, so the content stays hidden until the filter is
    ''' applied again.
    ''' </summary>
    Public Sub ClearFilterButton_Click(sender As System.Object, e As System.EventArgs)
        With _cfg.Fields
            Grid_DATA.CacheItem = Nothing
            _cfg.SpawnParameters = New SpawnParameters

            .SupplierTypeIDFilterComboBox.SelectedValue = Nothing
            .DBSearchTextFilterTextBox.Value = Nothing
            .IsActiveFilterCheckBox.IsChecked = True

            _cfg.IsFilterButtonClicked = False
            _cfg.Refresh()


        End With
    End Sub

    ''' <summary>
    ''' Collapses the filter panel, then moves focus to the next tab stop after the content panel's
    ''' first control, searching nested controls and wrapping.
    ''' </summary>
    Public Sub CollapseFilterButton_Click(sender As System.Object, e As System.EventArgs)
        App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
        _cfg.SelectNextControl((CType(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing), TableLayoutPanel).Controls(0), Control)), True)

    End Sub

    ''' <summary>
    ''' Expands the filter panel and moves focus to its first filter.
    ''' </summary>
    Public Sub ExpandFilterButton_Click(sender As Object, e As System.EventArgs)
        App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
        _cfg.SelectFirstFilter()
    End Sub

    ''' <summary>
    ''' Shows the filter button only while the filters are valid and drops the grid cache. Once the
    ''' screen is initialised, it also hides the content until the filter is applied again; before
    ''' that, only the button and cache change.
    ''' </summary>
    Public Sub SupplierTypeIDFilterComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)
        Try
            With _cfg.Fields
                If (_cfg.DataBinder.Filters_IsValid()) Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.VIEW
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.HIDE
                End If

                Grid_DATA.CacheItem = Nothing
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If
            End With
        Catch ex As Common.Structures.ScreenDataException
            ' A ScreenDataException supplies its own error type and user message; any other
            ' exception is recorded as an unhandled screen error with its stack trace.
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
        Finally
            ' Checks the configuration's abort flag rather than whether this handler failed, so an
            ' abort already set elsewhere is also reported here.
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Same steps as the supplier type handler, triggered by the search text.
    ''' </summary>
    Public Sub DBSearchTextFilterTextBox_TextChanged(sender As System.Object, e As System.EventArgs)
        Try
            With _cfg.Fields
                If (_cfg.DataBinder.Filters_IsValid()) Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.VIEW
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.HIDE
                End If

                Grid_DATA.CacheItem = Nothing
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If
            End With
        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Same steps again, triggered by the active checkbox.
    ''' </summary>
    Public Sub IsActiveFilterCheckBox_ToggleStateChanged(sender As System.Object, e As System.EventArgs)
        Try
            With _cfg.Fields
                If (_cfg.DataBinder.Filters_IsValid()) Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.VIEW
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.HIDE
                End If

                Grid_DATA.CacheItem = Nothing
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If
            End With
        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing)
        End Try
    End Sub


End Class
End Namespace
