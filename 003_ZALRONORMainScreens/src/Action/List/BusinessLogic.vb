' Drives a list screen of contact log entries: it reacts to filter edits, hotkeys, grid buttons
' and row double-clicks, and opens client or supplier contact log editors and client or supplier
' detail screens. All state lives in the Configuration passed to the constructor, which holds the
' fields, the data binder, the IsInitialised and IsFilterButtonClicked flags and the Refresh call.
' Any filter edit enables or masks the search button, drops Grid_DATA.CacheItem and, once the
' screen is initialised, hides the content panel until the filter button sets the flag and
' refreshes again. RefreshState masks each add button whose matching client or supplier filter is
' empty. The filter handlers and RefreshState turn errors into SetAbortAndClose and report them in
' Finally.
Imports ZALRONOR.Common
Imports ZALRONOR.Common.Structures
Imports ZALRONOR.Data
Imports RalnoRo.WinForms.Base

Namespace Action.List

    ''' <summary>
    ''' Contains the logic for this screen.
    ''' </summary>
    Public Class BusinessLogic

#Region " Private "

        ''' <summary>
        ''' Screen configuration shared with every handler here; it is set once in the constructor
        ''' and gives access to the controls, the data binder, the screen flags and Refresh.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#End Region

#Region " Shared "

#End Region

#Region " Public "

#End Region

#Region " Constructor "

        ''' <summary>
        ''' The configuration must already hold its Fields and DataBinder, since every handler
        ''' dereferences them without checking for Nothing.
        ''' </summary>
        Public Sub New(ByVal config As Configuration)

            _cfg = config

        End Sub

#End Region

#Region " Methods "

        ''' <summary>
        ''' Opens the contact log client form in the correct mode.
        ''' </summary>
        Public Sub ADDCONTACTLOG_CLIENTBUTTON_Click(ByVal sender As Object, ByVal e As EventArgs)

            ' The editor gets the client currently chosen in the filter; RefreshState masks this
            ' button while that filter is empty, so a normal click always passes a client.
            With _cfg.Fields

                Dim result = RalnoRo.WinForms.Base.App.MainForm.OpenDialog(
                    GetType(ContactLog_Client.Editor.Configuration),
                    New ContactLog_Client.Editor.SpawnParameters With {
                        .ClientID = _cfg.Fields.ClientIDFilterComboBox.SelectedValue
                    }
                )

                ' Reloads after any result other than Cancel, and also after Cancel when the
                ' dialog reports a row version check. A cancelled dialog with that check both
                ' reloads and moves focus back to the first filter.
                If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then _cfg.Refresh()
                If result.Result = DialogResult.Cancel Then _cfg.SelectFirstFilter()

            End With

        End Sub

        ''' <summary>
        ''' Opens the contact log supplier form in the correct mode.
        ''' </summary>
        Public Sub ADDCONTACTLOG_SUPPLIERBUTTON_Click(ByVal sender As Object, ByVal e As EventArgs)

            ' Mirrors the client handler, passing the supplier chosen in the filter. The button is
            ' masked while that filter is empty.
            With _cfg.Fields

                Dim result = RalnoRo.WinForms.Base.App.MainForm.OpenDialog(
                    GetType(ContactLog_Supplier.Editor.Configuration),
                    New ContactLog_Supplier.Editor.SpawnParameters With {
                        .SupplierID = _cfg.Fields.SupplierIDFilterComboBox.SelectedValue
                    }
                )

                If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then _cfg.Refresh()
                If result.Result = DialogResult.Cancel Then _cfg.SelectFirstFilter()

            End With

        End Sub

        ''' <summary>
        ''' Processes the key down event to act on any extr hotkeys.
        ''' </summary>
        Public Sub KeyDown(ByVal e As KeyEventArgs)

            ' Returning early on F11 and Alt+C leaves those keys to other handlers. With "And",
            ' the "=" comparison is evaluated first, so Alt+C means Alt held and the key code
            ' equal to C.
            With _cfg

                ' Prevent other hotkeys overriding this one.
                If e.KeyCode = Keys.F11 Then Return
                If e.Alt And e.KeyCode = Keys.C Then Return

                ' F4 only highlights a button and does not click it: a filter panel column width
                ' of 0 means the panel is collapsed, so Expand is highlighted, otherwise Collapse.
                If e.KeyCode = Keys.F4 Then

                    If RalnoRo.WinForms.Base.App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                        _cfg.Fields.FilterPanelExpandButton.Highlight()
                    Else
                        _cfg.Fields.FilterPanelCollapseButton.Highlight()
                    End If

                ElseIf e.Alt And e.KeyCode = Keys.F Then

                    ' Alt+F runs the filter only when the button's current permission is Enable,
                    ' so a masked search button cannot be triggered from the keyboard.
                    If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enable Then
                        .Fields.FilterPanelFilterButton.Select()
                        .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                    End If

                ElseIf e.Alt And e.KeyCode = Keys.L Then

                    ' Alt+L clears the filters without a permission check. Focus moves to the
                    ' clear button before the handler runs.
                    .Fields.FilterPanelClearButton.Select()
                    .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)

                End If

            End With

        End Sub

        ''' <summary>
        ''' Initialises the grid on first use, then rebinds it only when the screen is not yet
        ''' initialised, the grid is dirty or Grid_DATA is no longer valid; otherwise the existing
        ''' rows stay.
        ''' </summary>
        Public Sub RefreshGrids_GridTab(ByVal sender As Object, ByVal e As EventArgs)

            If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()
            If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid Then
                _cfg.DataBinder.Refresh_Grid()
            End If

        End Sub

        ''' <summary>
        ''' Dispatches on the button name, and any name not listed is ignored. Each case exits when
        ''' the row lacks the key it needs. Contact log edits open as dialogs and reload the list
        ''' afterwards; client and supplier edits open as separate screens with False and no reload.
        ''' </summary>
        Public Sub Grid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)

            With _cfg.Fields

                Select Case buttonName

                    Case "GRID_EDITCONTACTLOG_CLIENTBUTTON"
                        If row.Value(Fields.Grid_Columns.ContactLogID) Is Nothing Then Exit Sub

                        Dim result = RalnoRo.WinForms.Base.App.MainForm.OpenDialog(
                        GetType(ContactLog_Client.Editor.Configuration),
                        New ContactLog_Client.Editor.SpawnParameters With {
                        .ContactLogID = row.Value(Fields.Grid_Columns.ContactLogID)
                            }
                    )

                        If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then _cfg.Refresh()

                    Case "GRID_EDITCONTACTLOG_SUPPLIERBUTTON"
                        If row.Value(Fields.Grid_Columns.ContactLogID) Is Nothing Then Exit Sub

                        Dim result = RalnoRo.WinForms.Base.App.MainForm.OpenDialog(
                        GetType(ContactLog_Supplier.Editor.Configuration),
                        New ContactLog_Supplier.Editor.SpawnParameters With {
                        .ContactLogID = row.Value(Fields.Grid_Columns.ContactLogID)
                            }
                    )

                        If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then _cfg.Refresh()

                    Case "GRID_EDITCLIENTBUTTON"
                        If row.Value(Fields.Grid_Columns.ClientID) Is Nothing Then Exit Sub

                        RalnoRo.WinForms.Base.App.MainForm.OpenScreen(
                            GetType(Client.Details.Configuration),
                            New Client.Details.SpawnParameters With {.ClientID = row.Value(Fields.Grid_Columns.ClientID)},
                            False
                        )

                    Case "GRID_EDITSUPPLIERBUTTON"
                        If row.Value(Fields.Grid_Columns.SupplierID) Is Nothing Then Exit Sub

                        RalnoRo.WinForms.Base.App.MainForm.OpenScreen(
                            GetType(Supplier.Details.Configuration),
                            New Supplier.Details.SpawnParameters With {.SupplierID = row.Value(Fields.Grid_Columns.SupplierID)},
                            False
                        )

                End Select

            End With

        End Sub

        ''' <summary>
        ''' The two checks are independent, so a row flagged both IsClient and IsSupplier opens the
        ''' client dialog first and then the supplier dialog.
        ''' </summary>
        Friend Sub Grid_RowDoubleClick(ByVal sender As Object, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)

            With _cfg.Fields

                ' AndAlso binds tighter than OrElse, so menu item 0 qualifies when it is Enable,
                ' or when it is ReadOnly, not a data action and not modal; the row must also be a
                ' client. Item 0 is treated as the client edit entry.
                If (Fields.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enable OrElse Fields.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly AndAlso Fields.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).IsDataAction = False AndAlso Fields.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.IsModal = False) AndAlso CBool(row.Value(Fields.Grid_Columns.IsClient)) Then

                    Grid_ButtonClick(sender, "GRID_EDITCONTACTLOG_CLIENTBUTTON", row)

                End If
                ' Same rule for menu item 1, which is treated as the supplier edit entry, and the
                ' row must be a supplier.
                If (Fields.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(1).ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enable OrElse Fields.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(1).ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly AndAlso Fields.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(1).IsDataAction = False AndAlso Fields.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(1).ControlPermissions.IsModal = False) AndAlso CBool(row.Value(Fields.Grid_Columns.IsSupplier)) Then
                    Grid_ButtonClick(sender, "GRID_EDITCONTACTLOG_SUPPLIERBUTTON", row)
                End If

            End With

        End Sub

        ''' <summary>
        '''     Clicks the filter button.
        '''     
        '''     Primarily prevents the search button being invoked by keyboard shortcut when buttons are disabled
        ''' </summary>
        Public Sub FilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            ' Dropping the cached item and setting IsFilterButtonClicked before Refresh means the
            ' refresh runs with the flag set and no cached grid item.
            With _cfg.Fields
                Grid_DATA.CacheItem = Nothing
                _cfg.IsFilterButtonClicked = True
                _cfg.Refresh()
            End With
        End Sub


        ''' <summary>
        '''     Clears the filter button
        ''' </summary>
        Public Sub ClearFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            ' New SpawnParameters replace the values the screen was opened with, so a refresh does
            ' not reapply them.
            With _cfg.Fields
                Grid_DATA.CacheItem = Nothing
                _cfg.SpawnParameters = New SpawnParameters

                ' The action filter goes back to the value 2 rather than being emptied like the
                ' other filters.
                .ActionFilterIDFilterComboBox.SelectedValue = 2
                .ActionByUIDFilterComboBox.SelectedValue = Nothing
                .ClientIDFilterComboBox.SelectedValue = Nothing
                .SupplierIDFilterComboBox.SelectedValue = Nothing
                .SubjectFilterTextBox.Value = Nothing
                ' The flag is reset before Refresh, unlike FilterButton_Click, so this refresh
                ' runs as a non-filtered one.
                _cfg.IsFilterButtonClicked = False
                _cfg.Refresh()
            End With
        End Sub


        ''' <summary>
        ''' After collapsing, the first child of the content panel gets focus; the cast expects a
        ''' TableLayoutPanel with at least one control.
        ''' </summary>
        Public Sub CollapseFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)

            ' hide the filter panel.
            RalnoRo.WinForms.Base.App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
            'Make sure the tab focus starts with the very first component of the screen.
            _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing), TableLayoutPanel).Controls(0), True)

        End Sub


        ''' <summary>
        ''' After expanding, focus goes to the first filter control.
        ''' </summary>
        Public Sub ExpandFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)

            ' show the filter panel.
            RalnoRo.WinForms.Base.App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
            'Make sure the tab focus starts with the very first component of the filter controls.
            _cfg.SelectFirstFilter()

        End Sub


        ''' <summary>
        ''' Valid filters set the search button's modal permission to Enable, invalid ones to Mask.
        ''' The content panel is hidden only once the screen is initialised, so default values set
        ''' while loading do not hide it.
        ''' </summary>
        Public Sub ActionFilterIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

            ' Return inside a Catch still runs Finally, so an abort is reported before the handler
            ' exits.
            Try

                With _cfg.Fields

                    ' Set Search button state.
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enable
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Mask
                    End If

                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
                Return
            Catch ex As Exception
                ' Exceptions other than ScreenDataException are logged as ScreenUnhandledError,
                ' with the stack trace as the parameter text and no user message.
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
                Return
            Finally
                ' The flag is checked on every path, so an abort already set on the configuration
                ' is also reported after a clean run.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try

        End Sub


        ''' <summary>
        ''' Same steps as the action filter handler, for the action-by user filter.
        ''' </summary>
        Public Sub ActionByUIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

            Try

                With _cfg.Fields

                    ' Set Search button state.
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enable
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Mask
                    End If

                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
                Return
            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
                Return
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try

        End Sub


        ''' <summary>
        ''' Also refreshes add button state, since this filter decides whether adding a client
        ''' contact log is allowed.
        ''' </summary>
        Public Sub ClientIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

            Try

                With _cfg.Fields

                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enable
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Mask
                    End If


                    ' Client and supplier filters exclude each other. Choosing a client clears the
                    ' supplier; that leaves only the client add button unmasked.
                    If .ClientIDFilterComboBox.SelectedValue.HasValue Then
                        .SupplierIDFilterComboBox.SelectedValue = Nothing
                    End If

                    Grid_DATA.CacheItem = Nothing


                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()

                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
                Return
            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
                Return
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try

        End Sub


        ''' <summary>
        ''' Mirror of the client handler: a chosen supplier clears the client filter and
        ''' RefreshState updates both add buttons.
        ''' </summary>
        Public Sub SupplierIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

            Try

                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enable
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Mask
                    End If

                    If .SupplierIDFilterComboBox.SelectedValue.HasValue Then
                        .ClientIDFilterComboBox.SelectedValue = Nothing
                    End If

                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    RefreshState()

                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
                Return
            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
                Return
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try

        End Sub

        ''' <summary>
        ''' Runs on every text change, so each keystroke revalidates the filters and hides the
        ''' content panel.
        ''' </summary>
        Public Sub SubjectFilterTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)

            Try

                With _cfg.Fields

                    ' Set Search button state.
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enable
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Mask
                    End If

                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
                Return
            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
                Return
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try

        End Sub


#End Region

#Region " State "


        ''' <summary>
        ''' The first argument is True when no client is selected and the second is True when no
        ''' supplier is selected.
        ''' </summary>
        Protected Function GetState() As State

            With _cfg.Fields

                Dim state As New State(Not .ClientIDFilterComboBox.SelectedValue.HasValue, Not .SupplierIDFilterComboBox.SelectedValue.HasValue)
                Return state

            End With

        End Function

        ''' <summary>
        ''' Each of the three controls has its state reset first so a mask from an earlier call does
        ''' not persist. Masks are then added and applied together. Example: client filter set and
        ''' supplier empty leaves the client add button unmasked and the supplier add button masked.
        ''' </summary>
        Public Sub RefreshState()

            Try

                With _cfg.Fields

                    Dim state = GetState()

                    ' The grid tab is reset and reapplied with no state mask, returning it to its
                    ' base permissions.
                    .GridTab.ControlPermissions.ResetState()
                    .AddContactLog_ClientButton.ControlPermissions.ResetState()
                    .AddContactLog_SupplierButton.ControlPermissions.ResetState()

                    If state.HasNoClientIDFilter Then
                        .AddContactLog_ClientButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Mask
                    End If
                    If state.HasNoSupplierIDFilter Then
                        .AddContactLog_SupplierButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Mask
                    End If


                    .AddContactLog_ClientButton.ControlPermissions.ApplyPermissionType()
                    .AddContactLog_SupplierButton.ControlPermissions.ApplyPermissionType()
                    .GridTab.ControlPermissions.ApplyPermissionType()

                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
                Return
            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
                Return
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try

        End Sub

#End Region

    End Class

End Namespace
