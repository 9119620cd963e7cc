' Handles the user actions of a stock location list screen: keyboard shortcuts, grid row edits and
' deletes, filter panel buttons, and save and cancel. Every handler works through the shared
' Configuration. It reaches the grid and buttons through its Fields and loads or saves data
' through its DataBinder. Grid edits flow into Grid_GridChanged, which stores each row's validity
' in the COLUMN_ISVALID column and then recalculates permissions, so Grid_IsValid can later read
' validity from the data rows. Whether the grid or binder is dirty decides the modal state, which
' locks the rest of the main form until the user saves or cancels, and both of those end in a
' refresh through Configuration.
Option Explicit On

Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Messages
Imports RalnoRo.WinForms.Reporting
Imports RalnoRo.WinForms.Settings
Imports ZALRONOR.Common.Services.Screens
Imports RalnoRo.WinForms.Exceptions
Imports RalnoRo.WinForms.Classes
Imports System.Windows.Forms
Imports Telerik.WinControls.UI
Imports RalnoRo.WinForms.Controls.Grids
Imports ZALRONOR.Common.Services.Base
Imports ZALRONOR.Common.Services.EntitiesFromDatabase
Imports RalnoRo.WinForms.Controls.Base


Namespace StockLocation.List
Public Class BusinessLogic

    ''' <summary>
    ''' Shared screen configuration that creates this instance and passes itself in; Controller
    ''' wires the grid and button events to the handlers below through it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Sub New(config As Configuration)

        _cfg = config

    End Sub

#Region "Public"

    ''' <summary>
    ''' F12 and F11 only move focus to the save or cancel button, while Alt+S and Alt+C also run
    ''' that action, and only while the button is Editable and the Grid tab is selected; the save
    ''' handler checks the button permission again itself.
    ''' </summary>
    Public Sub KeyDown(e As KeyEventArgs)

        With _cfg

            If e.KeyCode = Keys.F12 Then

                If .Fields.Tabs.SelectedTab = "Grid" Then

                    _cfg.Fields.GridSaveButton.Select()

                End If

            ElseIf e.Alt And e.KeyCode = Keys.S Then

                If .Fields.GridSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Editable AndAlso
                    .Fields.Tabs.SelectedTab = "Grid" Then

                    .Fields.GridSaveButton.Select()
                    ' Calls through the configuration's BusinessLogic property, which returns the
                    ' instance Configuration created for this screen.
                    .BusinessLogic.GridSaveButton_Click(Nothing, Nothing)

                End If

            ElseIf e.KeyCode = Keys.F11 Then

                If .Fields.Tabs.SelectedTab = "Grid" Then

                    _cfg.Fields.GridCancelButton.Select()

                End If

            ElseIf e.Alt And e.KeyCode = Keys.C Then

                If .Fields.GridCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Editable AndAlso
                    .Fields.Tabs.SelectedTab = "Grid" Then

                    .Fields.GridCancelButton.Select()
                    .BusinessLogic.CancelButton_Click(Nothing, Nothing)

                End If

            End If

        End With

    End Sub

#End Region

#Region "Grids & Tabs"

    ''' <summary>
    ''' Creates the grid on first use, then reloads it through DataBinder.Refresh_Grid unless the
    ''' screen is already initialised, the grid has no pending edits and Grid_DATA.IsValid holds.
    ''' During ShowScreen IsInitialised is still False, so the first refresh always loads, and a
    ''' dirty grid always reloads, which is how Cancel replaces pending edits.
    ''' </summary>
    Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)

        If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()

        If (_cfg.IsInitialised AndAlso Not _cfg.Fields.Grid.IsDirty) AndAlso Grid_DATA.IsValid Then Exit Sub

        _cfg.DataBinder.Refresh_Grid()


    End Sub

    ''' <summary>
    ''' The row's validity is written into its COLUMN_ISVALID cell so Grid_IsValid can query the
    ''' data rows, then the modal state and save and cancel permissions are recalculated; a Nothing
    ''' row only skips the validity step.
    ''' </summary>
    Public Sub Grid_GridChanged(sender As Object, row As GridRow)

        If row IsNot Nothing Then

            row.Value(Fields.Grid_Columns.COLUMN_ISVALID) = Grid_RowIsValid(row)

        End If

        Grid_RefreshControlPermissions(UserInteractionType.Global, DirectCast(_cfg.Fields.Grid, Control).Name)

    End Sub

    ''' <summary>
    ''' A row with neither a StockLocationID nor a LocationID gets the current LocationIDFilter, so
    ''' rows added under a filter belong to that location; rows already holding either value are
    ''' left alone.
    ''' </summary>
    Public Sub Grid_CellEditorInitialised(sender As Object, column As GridColumn, row As GridRow)

        With _cfg.Fields

            If row.Value(Fields.Grid_Columns.StockLocationID) Is Nothing AndAlso row.Value(Fields.Grid_Columns.LocationID) Is Nothing _
                Then row.Value(Fields.Grid_Columns.LocationID) = .LocationIDFilter

        End With

    End Sub

    ''' <summary>
    ''' Functionality for a specific Grid actions (e.g providing deleting rows in a non native way)
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="buttonName"></param>
    Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)

        With _cfg.Fields

            Select Case buttonName

                Case "GRID_DELETEBUTTON"

                    ' A row that is neither newly added nor holding a StockLocationID has nothing
                    ' in the database to delete, so the user is told and nothing changes.
                    If Not .Grid.CurrentRow(False).IsAdded AndAlso .Grid.CurrentRow(False).Value(Fields.Grid_Columns.StockLocationID) Is Nothing Then
                        MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database", False)
                        Exit Sub
                    End If

                    ' Rows with no ID, Nothing or DBNull, are removed from the grid outright; rows
                    ' with an ID instead toggle COLUMN_ISDELETED, so a second click restores them,
                    ' e.g. False becomes True and then False again.
                    If .Grid.CurrentRow(False).Value(Fields.Grid_Columns.StockLocationID) Is Nothing OrElse .Grid.CurrentRow(False).Value(Fields.Grid_Columns.StockLocationID) Is DBNull.Value Then
                        'removed the added row
                        .Grid.DeleteCurrentRow()
                    Else
                        ' set the delete flag for updating and inserting
                        .Grid.CurrentRow(False).Value(Fields.Grid_Columns.COLUMN_ISDELETED) = Not .Grid.CurrentRow(False).Value(Fields.Grid_Columns.COLUMN_ISDELETED)
                    End If

                    ' Repaints to show the new state, marks the grid dirty so the screen turns
                    ' modal, and reruns validation and permissions for the current row.
                    .Grid.RepaintCurrentRow()
                    .Grid.IsDirty = True

                    Grid_GridChanged(.Grid, .Grid.CurrentRow(False))
            End Select

        End With

    End Sub

    Friend Sub Grid_RowClick(sender As Object, column As GridColumn, row As GridRow)

        With _cfg.Fields

            ' Only a click on the error button column of a row flagged in COLUMN_ERRORFLAG shows
            ' anything: the row's COLUMN_ERRORTEXT, or a fallback message when that text is empty.
            If column.Equals(Fields.Grid_Columns.COLUMN_ERRORBUTTON) AndAlso CBool(row.Value(Fields.Grid_Columns.COLUMN_ERRORFLAG)) _
                Then

                If row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT) <> "" Then

                    MessageBoxHelper.ShowOK(CStr(row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT)), False)

                Else

                    MessageBoxHelper.ShowOK("The error message could not be retrieved", False)

                End If

            End If

        End With

    End Sub

#End Region

#Region "Filter Panel"

    Public Sub FilterButton_Click(sender As Object, e As EventArgs)

        With _cfg.Fields

            ' Grid_DATA.CacheItem is dropped before refreshing, and setting IsFilterButtonClicked
            ' lets Refresh show the content panel once the filters are valid.
            Grid_DATA.CacheItem = Nothing

            _cfg.IsFilterButtonClicked = True

            _cfg.Refresh()

        End With

    End Sub

    Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)

        With _cfg.Fields

            Grid_DATA.CacheItem = Nothing

            ' Resets the spawn parameters and sets the location filter back to the depot value;
            ' with IsFilterButtonClicked False, Refresh hides the content panel until Filter is
            ' clicked again.
            _cfg.SpawnParameters = New SpawnParameters

            .LocationIDFilter = ZALRONOR.Common.DAL.Constants.Enums.Location.ZALRONORDepot

            _cfg.IsFilterButtonClicked = False

            _cfg.Refresh()

        End With

    End Sub

    Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)

        ' After collapsing, focus moves forward from the content panel's first control to its next
        ' tab stop.
        App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)

        _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(CONTENT_PANEL, Nothing), TableLayoutPanel).Controls(0), True)

    End Sub

    Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)

        ' Expands the filter panel, then focuses the first control after the collapse button.
        App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)

        _cfg.SelectFirstFilter()

    End Sub

#End Region

#Region "Grid Permissions & Validation"

    ''' <summary>
    ''' Modal means the DataBinder or grid has unsaved changes. The static isModal keeps the last
    ''' state across calls and starts False, so the main form, menus and filter buttons are
    ''' reconfigured only when that state flips; while modal, other windows and menus are
    ''' non-interactive and the filter buttons read-only. Save is Editable only when modal and every
    ''' row is valid, Cancel whenever modal.
    ''' </summary>
    Public Sub Grid_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)

        Static isModal As Boolean
        Dim newModalValue As Boolean = True
        Dim modalPermissionType As PermissionType
        Dim leftRightMenuPermissionType As PermissionType

        With _cfg.Fields

            Dim m_IsModal As Boolean = _cfg.DataBinder.IsDirty Or _cfg.Fields.Grid.IsDirty
            Dim controlsAreEditable = newModalValue And Grid_IsValid()

            If m_IsModal <> isModal Then

                isModal = m_IsModal

                App.MainForm.IsModal = m_IsModal

                If m_IsModal Then

                    modalPermissionType = PermissionType.NonInteractive
                    leftRightMenuPermissionType = PermissionType.ReadOnly

                Else

                    modalPermissionType = PermissionType.Editable
                    leftRightMenuPermissionType = PermissionType.Editable

                End If

                App.MainForm.SetNonActiveWindows(modalPermissionType, leftRightMenuPermissionType)

                App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = modalPermissionType
                App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = modalPermissionType

                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = leftRightMenuPermissionType
                .FilterPanelClearButton.ControlPermissions.ModalPermissionType = leftRightMenuPermissionType

            End If

            If m_IsModal AndAlso controlsAreEditable Then

                .GridSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Editable

            Else

                .GridSaveButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly

            End If

            If m_IsModal Then

                .GridCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Editable

            Else

                .GridCancelButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly

            End If

            .Grid.ApplyPermissionType()

        End With

    End Sub

    ''' <summary>
    ''' A read-only grid or one with no data counts as valid. Otherwise a row whose COLUMN_ISVALID
    ''' is False makes the grid invalid, while a null value is not counted, since Not on a null
    ''' Boolean? gives null, which the Where clause treats as no match.
    ''' </summary>
    Public Function Grid_IsValid() As Boolean

        With _cfg.Fields

            If .Grid.ControlPermissions.CurrentPermissionType = PermissionType.ReadOnly OrElse .Grid.Data Is Nothing Then Return True

            Dim invalidGridRows = From row As DataRow In .Grid.Data Where Not row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName) Select row

            ' When no stored row is invalid but a new row is being entered in a dirty grid, that
            ' row is checked directly from its current values.
            If Not invalidGridRows.Any() AndAlso .Grid.IsDirty AndAlso .Grid.IsCurrentRowNew _
                    Then Return Grid_RowIsValid(.Grid.CurrentRow(True))

            Return Not invalidGridRows.Any()

        End With

    End Function

    ''' <summary>
    ''' A row marked deleted always passes, so a row with a missing name can still be deleted;
    ''' otherwise only a StockLocationName of Nothing fails.
    ''' </summary>
    Public Function Grid_RowIsValid(row As GridRow) As Boolean

        With _cfg.Fields

            Dim isDeleted As Boolean = CBool(row.ValidationValue(Fields.Grid_Columns.COLUMN_ISDELETED))

            If isDeleted Then Return True

            If row.ValidationValue(Fields.Grid_Columns.StockLocationName) Is Nothing Then Return False

            Return True

        End With

    End Function

#End Region

#Region "Save & Cancel"

    ''' <summary>
    ''' Does nothing unless the save button is Editable, which Grid_RefreshControlPermissions allows
    ''' only while the screen is modal and all rows are valid. After DataBinder.Grid_Save, a grid
    ''' with errors gets a message built from its error count, e.g. ErrorCount 3 gives "3 record(s)
    ''' could not be saved..."; otherwise the message is cleared.
    ''' </summary>
    Public Sub GridSaveButton_Click(sender As Object, e As EventArgs)

        ' Just in case validation has been bypassed
        Dim isValid As Boolean = True
        Dim isSaved As Boolean = True
        Dim isPartialSuccess As Boolean = False

        With _cfg.Fields

            If .GridSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.Editable Then Exit Sub

            If isValid Then

                If isSaved Then isSaved = _cfg.DataBinder.Grid_Save()

                If .Grid.IsPartialSuccess Then isPartialSuccess = True

                If .Grid.HasError Then
                    .Grid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then " &
                                                           "amend and save, or cancel your changes.", .Grid.ErrorCount)
                Else
                    .Grid.SaveErrorMessage = Nothing
                End If

            End If

            ' A successful save refreshes the whole screen; a failed one only reloads the grid and
            ' shows the stored message when the grid reports errors.
            If isValid And isSaved Then
                _cfg.Refresh()
            ElseIf isValid Then
                _cfg.DataBinder.Refresh_Grid()
                If .Grid.HasError Then MessageBoxHelper.ShowOK(.Grid.SaveErrorMessage, False)
            End If

        End With

    End Sub

    ''' <summary>
    ''' Cancelling is a plain screen refresh: on the Grid tab the grid is still dirty, so
    ''' RefreshGrids_GridTab reloads it and the pending edits are replaced.
    ''' </summary>
    Public Sub CancelButton_Click(sender As Object, e As EventArgs)

        With _cfg.Fields

            _cfg.Refresh()

        End With

    End Sub

    Friend Sub Grid_Leave(sender As Object, e As System.EventArgs)

        With _cfg.Fields

            ' Leaving the grid on an invalid new row discards that row, so an
            ' unfinished row does not keep the grid invalid.
            If .Grid.CurrentRow(False) IsNot Nothing AndAlso .Grid.CurrentRow(False).IsNewRow AndAlso Not Grid_RowIsValid(.Grid.CurrentRow(True)) _
                Then .Grid.DeleteCurrentRow()

        End With

    End Sub

#End Region

End Class
End Namespace
