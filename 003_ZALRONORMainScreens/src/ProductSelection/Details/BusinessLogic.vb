' Drives a product kit details screen with a Main tab for the product's own fields and a
' ProductSelectionItem tab holding a grid of kit items. Control events mark the shared DataBinder
' or the grid dirty and then recompute permissions. The permission methods turn that dirty state
' into a modal state that locks the menus, other windows and other tabs until the user saves or
' cancels. Grid handlers keep the chained product type, product and option combos consistent, keep
' each row's validity flag current and mark rows for deletion. Save, cancel and delete go through
' the DataBinder and finish with _cfg.Refresh or by closing the screen. All shared state lives in
' the Configuration given to the constructor, including Fields, DataBinder, the tab filter tally
' and the abort flag.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Helpers
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Structures
Imports RalnoRo.WinForms.Constants
Imports Security = RalnoRo.WinForms.Security
Namespace ProductSelection.Details
    ''' <summary>
    ''' Holds no data of its own: every handler reads and writes through _cfg, so it must be built
    ''' with the Configuration whose Fields and DataBinder it is meant to drive.
    ''' </summary>
    Public Class BusinessLogic


        ''' <summary>
        ''' The owning screen configuration; its Fields, DataBinder, grids and abort state are all
        ''' reached through this one reference.
        ''' </summary>
        Dim _cfg As Configuration

        ''' <summary>
        ''' Stores the configuration without touching it, so the Fields and DataBinder do not need
        ''' to exist yet when this object is created.
        ''' </summary>
        Public Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Any tab switch rebuilds the whole screen through the configuration rather than only the
        ''' newly shown tab.
        ''' </summary>
        Friend Sub TabChanged(sender As Object, e As System.EventArgs)
            _cfg.Refresh()
        End Sub

        ''' <summary>
        ''' Opens a second copy of this same screen type with empty SpawnParameters, so no ProductID
        ''' is passed and the new screen starts as an unsaved record.
        ''' </summary>
        Public Sub ADDPRODUCTSELECTIONBUTTON_Click(sender As Object, e As System.EventArgs)
            With _cfg.Fields

                'PRODUCTSELECTION ADD button clicked 4.5
                'Do action CopyItem 4.7 
                'Gen1.Main.PERMISSIONONLY Do parent screen MainForm 4.1
                App.MainForm.OpenScreen(GetType(Configuration), New SpawnParameters(), False)


            End With
        End Sub

        ''' <summary>
        ''' Lets the user copy the current product in the Editor dialog, then opens the resulting
        ''' product in a fresh details screen.
        ''' </summary>
        Public Sub EDITPRODUCTSELECTIONCOPYBUTTON_Click(sender As Object, e As System.EventArgs)
            With _cfg.Fields

                ' The dialog's result and its fields come back together in this one ScreenResult.
                Dim dr As RalnoRo.WinForms.Layout.Screens.ScreenResult
                'PRODUCTSELECTION COPY button clicked 4.5
                'Do action EditCopy 4.7 
                'Gen1.ProductSelection.Editor Do child screen Editor 4.1
                dr = App.MainForm.OpenDialog(GetType(Editor.Configuration), New Editor.SpawnParameters() With {.ProductID = _cfg.Fields.ProductID})
                ' The returned fields are cast to the Editor's Fields type, so the dialog opened
                ' here must be the Editor configuration named in the call.
                With DirectCast(dr.Fields, Editor.Fields)
                    ' A new screen is opened only when the dialog was not cancelled and it
                    ' returned a ProductID; with no ID there is no saved record to show.
                    If dr.Result <> DialogResult.Cancel AndAlso .ProductID.HasValue Then
                        'Gen1.Main.PERMISSIONONLY Do parent screen MainForm 4.1
                        My.Forms.MainForm.OpenScreen(GetType(Configuration), New SpawnParameters() With {.ProductID = DirectCast(dr.Fields, Editor.Fields).ProductID}, False)
                    End If
                End With

            End With
        End Sub

        ''' <summary>
        ''' Keyboard shortcuts for the screen. F7 and F8 move focus, F12 and F11 only focus the Save
        ''' or Cancel button of the visible tab, and Alt+S and Alt+C also run the matching click
        ''' handler. The ElseIf chain means one key press triggers at most one branch.
        ''' </summary>
        Public Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)
            With _cfg
                If e.KeyCode = Keys.F7 Then
                    ' F7 and F8 step focus away from the active control in opposite directions,
                    ' set by the Boolean passed as the second argument.
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)

                ElseIf e.KeyCode = Keys.F8 Then
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)

                ElseIf e.KeyCode = Keys.F12 Then
                    ' Only one tab is selected at a time, so at most one of these two lines
                    ' selects a button.
                    If _cfg.Fields.Tabs.SelectedTab = "Main" Then _cfg.Fields.MainSaveButton.Select()
                    If _cfg.Fields.Tabs.SelectedTab = "ProductSelectionItem" Then _cfg.Fields.ProductSelectionItemSaveButton.Select()

                ElseIf e.Alt And e.KeyCode = Keys.S Then
                    With _cfg.Fields
                        ' Alt+S runs the save only when the Main Save button is currently Enabled
                        ' and the Main tab is showing. Selecting the button first moves focus onto
                        ' it, as a mouse click would.
                        If .MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled Then
                            If _cfg.Fields.Tabs.SelectedTab = "Main" Then
                                .MainSaveButton.Select()
                                _cfg.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                            End If
                        End If
                    End With

                    ' The item tab gets its own independent check; because SelectedTab has one
                    ' value, only one of the two blocks can reach its save.
                    With _cfg.Fields
                        If .ProductSelectionItemSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled Then
                            If _cfg.Fields.Tabs.SelectedTab = "ProductSelectionItem" Then
                                .ProductSelectionItemSaveButton.Select()
                                _cfg.BusinessLogic.ProductSelectionItemSaveButton_Click(Nothing, Nothing)
                            End If
                        End If
                    End With

                ElseIf e.KeyCode = Keys.F11 Then
                    If _cfg.Fields.Tabs.SelectedTab = "Main" Then _cfg.Fields.MainCancelButton.Select()
                    If _cfg.Fields.Tabs.SelectedTab = "ProductSelectionItem" Then _cfg.Fields.ProductSelectionItemCancelButton.Select()

                ElseIf e.Alt And e.KeyCode = Keys.C Then
                    With _cfg.Fields
                        ' Alt+C follows the same rule as Alt+S: the Cancel button must be Enabled
                        ' and its tab must be the selected one.
                        If .MainCancelButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled Then
                            If _cfg.Fields.Tabs.SelectedTab = "Main" Then
                                .MainCancelButton.Select()
                                _cfg.BusinessLogic.CancelButton_Click(Nothing, Nothing)
                            End If
                        End If
                    End With

                    With _cfg.Fields
                        ' Both tabs call the same CancelButton_Click, so cancelling from the item
                        ' tab also discards Main edits or closes an unsaved record.
                        If .ProductSelectionItemCancelButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled Then
                            If _cfg.Fields.Tabs.SelectedTab = "ProductSelectionItem" Then
                                .ProductSelectionItemCancelButton.Select()
                                _cfg.BusinessLogic.CancelButton_Click(Nothing, Nothing)
                            End If
                        End If
                    End With

                End If

            End With
        End Sub

        ''' <summary>
        ''' Reloads the item grid when its filters change. It does nothing while a screen-wide
        ''' filter refresh is running or while a filter handler holds the event tally, so nested
        ''' events cannot start extra reloads.
        ''' </summary>
        Public Sub RefreshGrids_ProductSelectionItemTab(sender As Object, e As EventArgs)
            If _cfg.IsScreenTabFilterRefreshInProgress Then Return
            If _cfg.TabFilterEventTally.HasEvents Then Return

            ' With valid filters the grid is initialised on first use. It is reloaded when the
            ' screen is not yet initialised, when the grid is dirty or when the cached grid data
            ' is not valid. Example: an initialised screen with a clean grid and valid cached data
            ' skips the reload.
            If _cfg.DataBinder.ProductSelectionItemTabFilters_IsValid() Then
                If Not _cfg.Fields.ProductSelectionItemGrid.IsInitialised Then _cfg.Fields.ProductSelectionItemGrid.Initialise()
                If Not (_cfg.IsInitialised AndAlso Not _cfg.Fields.ProductSelectionItemGrid.IsDirty) OrElse Not ProductSelectionItemGrid_DATA.IsValid Then _cfg.DataBinder.Refresh_ProductSelectionItemGrid()
            Else
                ' Invalid filters empty the grid instead of showing rows that do not match them.
                _cfg.Fields.ProductSelectionItemGrid.Clear()
            End If
        End Sub

        ''' <summary>
        ''' Recomputes the stored COLUMN_ISVALID flag for the changed row, then refreshes the item
        ''' tab permissions so Save follows the new validity. A Nothing row skips the flag and only
        ''' refreshes permissions.
        ''' </summary>
        Public Sub ProductSelectionItemGrid_GridChanged(sender As Object, row As RalnoRo.WinForms.Controls.Grids.GridRow)
            If Not row Is Nothing Then
                row.Value(Fields.ProductSelectionItemGrid_Columns.COLUMN_ISVALID) = ProductSelectionItemGrid_RowIsValid(row)
            End If
            ProductSelectionItem_RefreshControlPermissions(UserInteractionType.CellValue, _cfg.Fields.ProductSelectionItemGrid.Name)
        End Sub

        ''' <summary>
        ''' Revalidates the row and then clears the values that depend on the edited column.
        ''' Example: changing ProductTypeID sets ProductID to Nothing and recurses with the
        ''' ProductID column, which in turn clears ProductOptionID. The recursion stops there
        ''' because ProductOptionID has no case.
        ''' </summary>
        Public Sub ProductSelectionItemGrid_CellValueChanged(sender As Object, column As RalnoRo.WinForms.Controls.Grids.GridColumn, row As RalnoRo.WinForms.Controls.Grids.GridRow)
            With _cfg.Fields
                ProductSelectionItemGrid_GridChanged(sender, row)
                Select Case column.ColumnName
                    Case Fields.ProductSelectionItemGrid_Columns.ProductID.ColumnName
                        With row
                            ' A chosen option belongs to a product, so a product change
                            ' invalidates it.
                            .Value(Fields.ProductSelectionItemGrid_Columns.ProductOptionID) = Nothing
                            ProductSelectionItemGrid_CellValueChanged(sender, Fields.ProductSelectionItemGrid_Columns.ProductOptionID, row)
                            ProductSelectionItemGrid_GridChanged(sender, row)
                        End With
                    Case Fields.ProductSelectionItemGrid_Columns.ProductTypeID.ColumnName
                        With row
                            ' A product belongs to a product type, so a type change invalidates
                            ' the product and, through the recursive call, its option.
                            .Value(Fields.ProductSelectionItemGrid_Columns.ProductID) = Nothing
                            ProductSelectionItemGrid_CellValueChanged(sender, Fields.ProductSelectionItemGrid_Columns.ProductID, row)
                            ProductSelectionItemGrid_GridChanged(sender, row)
                        End With
                End Select
            End With
        End Sub

        ''' <summary>
        ''' Runs when a cell editor opens. New rows, which have no ProductSelectionItemID, first get
        ''' ParentProductID defaulted to the screen's product. The combo for the edited column is
        ''' then bound to a list filtered by the value in the column before it in the chain.
        ''' </summary>
        Public Sub ProductSelectionItemGrid_CellEditorInitialised(sender As Object, column As RalnoRo.WinForms.Controls.Grids.GridColumn, row As RalnoRo.WinForms.Controls.Grids.GridRow)
            With _cfg.Fields
                ' Only rows with no ProductSelectionItemID are treated as new; an existing parent
                ' value is never overwritten.
                If row.Value(Fields.ProductSelectionItemGrid_Columns.ProductSelectionItemID) Is Nothing Then
                    If row.Value(Fields.ProductSelectionItemGrid_Columns.ParentProductID) Is Nothing Then
                        row.Value(Fields.ProductSelectionItemGrid_Columns.ParentProductID) = .ProductID
                    End If
                End If
                Select Case column.ColumnName

                    Case Fields.ProductSelectionItemGrid_Columns.ProductTypeID.ColumnName
                        ' The product type list is rebound only for new rows; saved rows keep
                        ' whatever list their editor already had.
                        If row.Value(Fields.ProductSelectionItemGrid_Columns.ProductSelectionItemID) Is Nothing Then
                            Dim ci = DataLayer.ProductType.Get(True, True)
                            ' A failed lookup throws a ScreenDataException carrying the result,
                            ' instead of leaving a stale or empty list in the combo.
                            If Not ci.Success Then Throw New ScreenDataException(ci, False)
                            .ProductSelectionItemGrid.RebindCombo(ci.Data)
                        End If

                    Case Fields.ProductSelectionItemGrid_Columns.ProductID.ColumnName
                        ' Products are listed only for the row's chosen type. With no type the
                        ' combo is bound to Nothing, so no product can be picked before a type is
                        ' set.
                        If Not row.Value(Fields.ProductSelectionItemGrid_Columns.ProductTypeID) Is Nothing Then
                            Dim ci = DataLayer.Product_SimpleList.Get(True, row.Value(Fields.ProductSelectionItemGrid_Columns.ProductTypeID))
                            If Not ci.Success Then Throw New ScreenDataException(ci, False)
                            .ProductSelectionItemGrid.RebindCombo(ci.Data)
                        Else
                            .ProductSelectionItemGrid.RebindCombo(Nothing)
                        End If

                    Case Fields.ProductSelectionItemGrid_Columns.ProductOptionID.ColumnName
                        ' Options are looked up by the row's product, and the other two filter
                        ' arguments are left as Nothing. With no product the combo is emptied.
                        If Not row.Value(Fields.ProductSelectionItemGrid_Columns.ProductID) Is Nothing Then
                            Dim ci = DataLayer.ProductOption.Get(True, row.Value(Fields.ProductSelectionItemGrid_Columns.ProductID), Nothing, Nothing)
                            If Not ci.Success Then Throw New ScreenDataException(ci, False)
                            .ProductSelectionItemGrid.RebindCombo(ci.Data)
                        Else
                            .ProductSelectionItemGrid.RebindCombo(Nothing)
                        End If

                End Select
            End With
        End Sub

        ''' <summary>
        ''' Handles buttons drawn inside grid rows. The only one handled is the delete button, which
        ''' acts on the grid's current row rather than on the row argument.
        ''' </summary>
        Public Sub ProductSelectionItemGrid_ButtonClick(sender As Object, buttonName As String, row As RalnoRo.WinForms.Controls.Grids.GridRow)
            With _cfg.Fields
                Select Case buttonName

                    Case "PRODUCTSELECTIONITEMGRID_DELETEBUTTON"
                        ' A row that was not added in this session but has no ID is in an
                        ' inconsistent state, so the user is told and nothing changes.
                        If Not .ProductSelectionItemGrid.CurrentRow(False).IsAdded Then
                            If .ProductSelectionItemGrid.CurrentRow(False).Value(Fields.ProductSelectionItemGrid_Columns.ProductSelectionItemID) Is Nothing Then
                                MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database", False)
                                Return
                            End If
                        End If
                        ' Rows with no ID (Nothing or DBNull) have never been saved and are
                        ' removed outright. Saved rows only have COLUMN_ISDELETED toggled, so a
                        ' second click restores the row, and the deletion itself happens on save.
                        If .ProductSelectionItemGrid.CurrentRow(False).Value(Fields.ProductSelectionItemGrid_Columns.ProductSelectionItemID) Is Nothing OrElse .ProductSelectionItemGrid.CurrentRow(False).Value(Fields.ProductSelectionItemGrid_Columns.ProductSelectionItemID) Is DBNull.Value Then
                            .ProductSelectionItemGrid.DeleteCurrentRow()
                        Else
                            .ProductSelectionItemGrid.CurrentRow(False).Value(Fields.ProductSelectionItemGrid_Columns.COLUMN_ISDELETED) = Not .ProductSelectionItemGrid.CurrentRow(False).Value(Fields.ProductSelectionItemGrid_Columns.COLUMN_ISDELETED)
                        End If
                        ' Repaints to show the delete mark, flags the grid dirty so the tab enters
                        ' modal mode, and revalidates the row; RowIsValid treats deleted rows as
                        ' valid.
                        .ProductSelectionItemGrid.RepaintCurrentRow()
                        .ProductSelectionItemGrid.IsDirty = True
                        ProductSelectionItemGrid_GridChanged(.ProductSelectionItemGrid, .ProductSelectionItemGrid.CurrentRow(False))

                End Select
            End With
        End Sub

        ''' <summary>
        ''' Clicking the error button cell of a row whose error flag is set shows the stored save
        ''' error for that row.
        ''' </summary>
        Friend Sub ProductSelectionItemGrid_RowClick(sender As Object, column As RalnoRo.WinForms.Controls.Grids.GridColumn, row As RalnoRo.WinForms.Controls.Grids.GridRow)
            With _cfg.Fields
                If CBool(column.Equals(Fields.ProductSelectionItemGrid_Columns.COLUMN_ERRORBUTTON) AndAlso row.Value(Fields.ProductSelectionItemGrid_Columns.COLUMN_ERRORFLAG)) Then
                    ' An empty error text falls back to a generic message so the click always
                    ' gives feedback.
                    If row.Value(Fields.ProductSelectionItemGrid_Columns.COLUMN_ERRORTEXT) <> "" Then
                        MessageBoxHelper.ShowOK(row.Value(Fields.ProductSelectionItemGrid_Columns.COLUMN_ERRORTEXT), False)
                    Else
                        MessageBoxHelper.ShowOK("The error message could not be retrieved", False)
                    End If

                End If
            End With
        End Sub

        ''' <summary>
        ''' Filter combo change. The tally is held raised while the cached grid data is discarded,
        ''' so any refresh that assignment sets off is ignored by the tally check in RefreshGrids.
        ''' Once the tally is lowered, the grid is refreshed once, explicitly.
        ''' </summary>
        Public Sub ProductSelectionItem_ProductTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                Try
                    With _cfg.Fields
                        _cfg.TabFilterEventTally.Increment()
                        ProductSelectionItemGrid_DATA.CacheItem = Nothing
                        _cfg.TabFilterEventTally.Decrement()
                        _cfg.BusinessLogic.RefreshGrids_ProductSelectionItemTab(sender, e)
                    End With
                Catch ex As ScreenDataException
                    ' A ScreenDataException supplies its own error type, parameter text and user
                    ' message. Any other exception is recorded as an unhandled screen error with
                    ' its stack trace, and either way the screen is flagged to abort and close.
                    _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, ex.ParameterText, ex.UserErrorMessage)
                Catch ex As System.Exception
                    _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
                End Try
            Finally
                ' Runs even when no exception occurred, so an abort flag that is already set still
                ' reports the critical error and closes the screen.
                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\ProductSelection\ProductSelection.Details\BusinessLogic.vb", "ProductSelectionItem_ProductTypeIDFilterComboBox_SelectedValueChanged")
            End Try
        End Sub

        ''' <summary>
        ''' A Main field edit marks the DataBinder dirty and recomputes Main permissions; the first
        ''' such edit switches the main window into modal mode.
        ''' </summary>
        Public Sub ClientIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                Try
                    With _cfg.Fields
                        _cfg.DataBinder.IsDirty = True
                        Main_RefreshControlPermissions(UserInteractionType.Other)
                    End With
                Catch ex As ScreenDataException
                    _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, ex.ParameterText, ex.UserErrorMessage)
                Catch ex As System.Exception
                    _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
                End Try
            Finally
                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\ProductSelection\ProductSelection.Details\BusinessLogic.vb", "ClientIDComboBox_SelectedValueChanged")
            End Try
        End Sub

        ''' <summary>
        ''' Same pattern as ClientIDComboBox_SelectedValueChanged, driven by the end client combo.
        ''' </summary>
        Public Sub EndClientIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                Try
                    With _cfg.Fields
                        _cfg.DataBinder.IsDirty = True
                        Main_RefreshControlPermissions(UserInteractionType.Other)
                    End With
                Catch ex As ScreenDataException
                    _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, ex.ParameterText, ex.UserErrorMessage)
                Catch ex As System.Exception
                    _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
                End Try
            Finally
                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\ProductSelection\ProductSelection.Details\BusinessLogic.vb", "EndClientIDComboBox_SelectedValueChanged")
            End Try
        End Sub

        ''' <summary>
        ''' Same dirty-and-refresh pattern, driven by the active checkbox.
        ''' </summary>
        Public Sub IsActiveCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
            Try
                Try
                    With _cfg.Fields
                        _cfg.DataBinder.IsDirty = True
                        Main_RefreshControlPermissions(UserInteractionType.Other)
                    End With
                Catch ex As ScreenDataException
                    _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, ex.ParameterText, ex.UserErrorMessage)
                Catch ex As System.Exception
                    _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
                End Try
            Finally
                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\ProductSelection\ProductSelection.Details\BusinessLogic.vb", "IsActiveCheckBox_ToggleStateChanged")
            End Try
        End Sub

        ''' <summary>
        ''' Same dirty-and-refresh pattern; every keystroke in the notes box runs it, but the modal
        ''' switch below only fires on the first change.
        ''' </summary>
        Public Sub NotesTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                Try
                    With _cfg.Fields
                        _cfg.DataBinder.IsDirty = True
                        Main_RefreshControlPermissions(UserInteractionType.Other)
                    End With
                Catch ex As ScreenDataException
                    _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, ex.ParameterText, ex.UserErrorMessage)
                Catch ex As System.Exception
                    _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
                End Try
            Finally
                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\ProductSelection\ProductSelection.Details\BusinessLogic.vb", "NotesTextBox_TextChanged")
            End Try
        End Sub

        ''' <summary>
        ''' Same dirty-and-refresh pattern for the product name, which also feeds Main_IsValid and
        ''' therefore whether Save is enabled.
        ''' </summary>
        Public Sub ProductNameTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                Try
                    With _cfg.Fields
                        _cfg.DataBinder.IsDirty = True
                        Main_RefreshControlPermissions(UserInteractionType.Other)
                    End With
                Catch ex As ScreenDataException
                    _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, ex.ParameterText, ex.UserErrorMessage)
                Catch ex As System.Exception
                    _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
                End Try
            Finally
                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\ProductSelection\ProductSelection.Details\BusinessLogic.vb", "ProductNameTextBox_TextChanged")
            End Try
        End Sub

        ''' <summary>
        ''' Converts the Main tab's dirty state into permissions. The window-wide locking runs only
        ''' when the state changes, while Save and Cancel are recomputed on every call.
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)
            ' A Static local in an instance method is kept per instance and starts False, so a
            ' first call with a clean DataBinder changes nothing window-wide.
            Static prevModalState As Boolean
            Dim overallAccess As Boolean = True
            With _cfg.Fields
                Dim modalState As Boolean = _cfg.DataBinder.IsDirty
                Dim formIsValid As Boolean = overallAccess And Main_IsValid()
                ' Example: the first edit turns modalState True, so other windows, both menus and
                ' the other tabs are set Disabled. The add, copy and delete buttons get Nothing,
                ' and all of them return to Enabled once the data is clean again.
                If modalState <> prevModalState Then
                    prevModalState = modalState
                    App.MainForm.IsModal = modalState
                    Dim enabledPermission As Security.PermissionType
                    Dim nothingPermission As Security.PermissionType
                    If modalState Then
                        enabledPermission = Security.PermissionType.Disabled
                        nothingPermission = Security.PermissionType.Nothing
                    Else
                        enabledPermission = Security.PermissionType.Enabled
                        nothingPermission = Security.PermissionType.Enabled
                    End If
                    App.MainForm.SetNonActiveWindows(enabledPermission, nothingPermission)
                    App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = enabledPermission
                    App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = enabledPermission
                    SetScreenTabModalPermissionType("Main", enabledPermission)

                    .AddProductSelectionButton.ControlPermissions.ModalPermissionType = nothingPermission 'This is controlled by the framework
                    .EditProductSelectionCopyButton.ControlPermissions.ModalPermissionType = nothingPermission 'This is controlled by the framework
                    .DeleteButton.ControlPermissions.ModalPermissionType = nothingPermission 'This is controlled by the framework
                End If

                ' Save is offered only when there is something to save and the form passes
                ' validation; otherwise its modal type is Nothing.
                If modalState AndAlso formIsValid Then
                    .MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
                Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Nothing
                End If

                ' Cancel is offered while editing, and also for an unsaved record with no
                ' ProductID so a new screen can always be closed.
                If modalState OrElse Not .ProductID.HasValue Then
                    .MainCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
                Else
                    .MainCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Nothing
                End If

            End With
        End Sub

        ''' <summary>
        ''' Item tab version of Main_RefreshControlPermissions. The state counts as modal when
        ''' either the DataBinder or the grid is dirty, and validity comes from the grid rather than
        ''' the Main fields.
        ''' </summary>
        Public Sub ProductSelectionItem_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)
            ' Kept separately from the Static in Main_RefreshControlPermissions, so each tab
            ' tracks its own last state.
            Static prevModalState As Boolean
            Dim overallAccess As Boolean = True
            With _cfg.Fields
                Dim modalState As Boolean = _cfg.DataBinder.IsDirty Or _cfg.Fields.ProductSelectionItemGrid.IsDirty
                Dim formIsValid As Boolean = overallAccess And ProductSelectionItemGrid_IsValid()
                If modalState <> prevModalState Then
                    prevModalState = modalState
                    App.MainForm.IsModal = modalState
                    Dim enabledPermission As Security.PermissionType
                    Dim nothingPermission As Security.PermissionType
                    If modalState Then
                        enabledPermission = Security.PermissionType.Disabled
                        nothingPermission = Security.PermissionType.Nothing
                    Else
                        enabledPermission = Security.PermissionType.Enabled
                        nothingPermission = Security.PermissionType.Enabled
                    End If
                    App.MainForm.SetNonActiveWindows(enabledPermission, nothingPermission)
                    App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = enabledPermission
                    App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = enabledPermission
                    SetScreenTabModalPermissionType("ProductSelectionItem", enabledPermission)

                    ' The filter combo is also locked while edits are pending, so a reload cannot
                    ' replace unsaved grid rows.
                    .ProductSelectionItem_ProductTypeIDFilterComboBox.ControlPermissions.ModalPermissionType = enabledPermission 'This is controlled by the framework
                    .AddProductSelectionButton.ControlPermissions.ModalPermissionType = nothingPermission 'This is controlled by the framework
                    .EditProductSelectionCopyButton.ControlPermissions.ModalPermissionType = nothingPermission 'This is controlled by the framework
                    .DeleteButton.ControlPermissions.ModalPermissionType = nothingPermission 'This is controlled by the framework
                End If

                If modalState AndAlso formIsValid Then
                    .ProductSelectionItemSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
                Else
                    .ProductSelectionItemSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Nothing
                End If

                If modalState OrElse Not .ProductID.HasValue Then
                    .ProductSelectionItemCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
                Else
                    .ProductSelectionItemCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Nothing
                End If

                ' The grid applies its permissions on every call, since cell edits happen without
                ' any modal state change.
                .ProductSelectionItemGrid.ApplyPermissionType()

            End With
        End Sub

        ''' <summary>
        ''' Sets the modal permission on every tab except the named one, which keeps the user on the
        ''' tab being edited. Example: "Main" updates only ProductSelectionItemTab.
        ''' </summary>
        Friend Sub SetScreenTabModalPermissionType(excludeScreenTab As String, permissionType As Security.PermissionType)
            With _cfg.Fields
                If excludeScreenTab <> "Main" Then
                    .MainTab.ControlPermissions.ModalPermissionType = permissionType
                End If

                If excludeScreenTab <> "ProductSelectionItem" Then
                    .ProductSelectionItemTab.ControlPermissions.ModalPermissionType = permissionType
                End If

            End With
        End Sub

        ''' <summary>
        ''' The Main tab is valid when a product type is chosen and the product name control holds a
        ''' value.
        ''' </summary>
        Public Function Main_IsValid() As Boolean
            With _cfg.Fields
                If Not .ProductTypeID.HasValue Then
                    Return False
                ElseIf .ProductNameTextBox.Value Is Nothing Then
                    Return False
                End If
                Return True
            End With
        End Function

        ''' <summary>
        ''' A grid that is hidden (permission Nothing) or has no data never blocks saving.
        ''' </summary>
        Public Function ProductSelectionItemGrid_IsValid() As Boolean
            With _cfg.Fields
                If .ProductSelectionItemGrid.ControlPermissions.CurrentPermissionType = Security.PermissionType.Nothing OrElse .ProductSelectionItemGrid.Data Is Nothing Then
                    Return True
                End If

                ' Counts rows whose stored COLUMN_ISVALID is not True. A row whose flag is still
                ' empty is not counted, because a Nothing condition in a Where clause is treated
                ' as False.
                Dim invalids = From row In .ProductSelectionItemGrid.Data Where Not row.Field(Of Boolean?)(Fields.ProductSelectionItemGrid_Columns.COLUMN_ISVALID.ColumnName) Select row
                ' When every stored row passes but a new row is being entered on a dirty grid,
                ' that in-progress row alone decides the result.
                If Not invalids.Any AndAlso _cfg.Fields.ProductSelectionItemGrid.IsDirty AndAlso _cfg.Fields.ProductSelectionItemGrid.IsCurrentRowNew Then
                    Return ProductSelectionItemGrid_RowIsValid(_cfg.Fields.ProductSelectionItemGrid.CurrentRow(True))
                End If

                Return Not invalids.Any
            End With

        End Function

        ''' <summary>
        ''' Rows marked deleted always pass, so marking a bad row for deletion does not block
        ''' saving. Other rows need a product and a quantity of zero or more. Example: ItemQty 0
        ''' passes and -1 fails.
        ''' </summary>
        Public Function ProductSelectionItemGrid_RowIsValid(row As RalnoRo.WinForms.Controls.Grids.GridRow) As Boolean
            With _cfg.Fields
                If CBool(row.ValidationValue(Fields.ProductSelectionItemGrid_Columns.COLUMN_ISDELETED)) Then
                    Return True
                Else
                    If row.ValidationValue(Fields.ProductSelectionItemGrid_Columns.ProductID) Is Nothing Then Return False
                    If row.ValidationValue(Fields.ProductSelectionItemGrid_Columns.ItemQty) Is Nothing Then Return False
                    If row.ValidationValue(Fields.ProductSelectionItemGrid_Columns.ItemQty) < 0 Then Return False
                    Return True
                End If
            End With
        End Function

        ''' <summary>
        ''' The first State argument is True when there is no ProductID yet; RefreshState reads it
        ''' as Add mode.
        ''' </summary>
        Protected Function GetState() As State
            With _cfg.Fields
                Return New State(Not .ProductID.HasValue, .ProductID.HasValue)
            End With
        End Function

        ''' <summary>
        ''' Resets the state-driven permissions of tabs and buttons, applies Add mode restrictions,
        ''' and then applies the result. It is skipped while a screen-wide filter refresh is
        ''' running.
        ''' </summary>
        Public Sub RefreshState()
            Try
                Try
                    If _cfg.IsScreenTabFilterRefreshInProgress Then Return
                    With _cfg.Fields
                        Dim s = GetState()

                        .MainTab.ControlPermissions.ResetState()
                        .ProductSelectionItemTab.ControlPermissions.ResetState()

                        If .Tabs.SelectedTab = .ProductSelectionItemTab.Name Then .ProductSelectionItemTab.ControlPermissions.ResetState()
                        If .Tabs.SelectedTab = .ProductSelectionItemTab.Name Then .ProductSelectionItemSaveButton.ControlPermissions.ResetState()

                        .AddProductSelectionButton.ControlPermissions.ResetState()
                        .EditProductSelectionCopyButton.ControlPermissions.ResetState()
                        .DeleteButton.ControlPermissions.ResetState()

                        ' In Add mode there is no saved product to own kit items, so the item tab
                        ' is hidden and, if it was showing, the default tab is selected instead.
                        If s.Add Then
                            .ProductSelectionItemTab.ControlPermissions.StatePermissionType = Security.PermissionType.Nothing
                            If .Tabs.SelectedTab = .ProductSelectionItemTab.Name Then .Tabs.SelectDefaultTab(False)
                            If .Tabs.SelectedTab = .ProductSelectionItemTab.Name Then .ProductSelectionItemSaveButton.ControlPermissions.StatePermissionType = Security.PermissionType.Nothing
                        End If

                        ' Add, copy and delete all need an existing product, so Add mode hides
                        ' them.
                        If s.Add Then .AddProductSelectionButton.ControlPermissions.StatePermissionType = Security.PermissionType.Nothing
                        If s.Add Then .EditProductSelectionCopyButton.ControlPermissions.StatePermissionType = Security.PermissionType.Nothing
                        If s.Add Then .DeleteButton.ControlPermissions.StatePermissionType = Security.PermissionType.Nothing

                        ' The new state values take effect only when ApplyPermissionType is
                        ' called, so these calls must come after all the assignments above.
                        .AddProductSelectionButton.ControlPermissions.ApplyPermissionType()
                        .EditProductSelectionCopyButton.ControlPermissions.ApplyPermissionType()
                        .DeleteButton.ControlPermissions.ApplyPermissionType()

                        .MainTab.ControlPermissions.ApplyPermissionType()
                        .ProductSelectionItemTab.ControlPermissions.ApplyPermissionType()

                        If .Tabs.SelectedTab = .ProductSelectionItemTab.Name Then .ProductSelectionItemTab.ControlPermissions.ApplyPermissionType()
                        If .Tabs.SelectedTab = .ProductSelectionItemTab.Name Then .ProductSelectionItemSaveButton.ControlPermissions.ApplyPermissionType()

                    End With
                Catch ex As ScreenDataException
                    _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, ex.ParameterText, ex.UserErrorMessage)
                Catch ex As System.Exception
                    _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
                End Try
            Finally
                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\ProductSelection\ProductSelection.Details\BusinessLogic.vb", "RefreshState")
            End Try
        End Sub


        'USERSAVE Button  Click- MAIN Tab
        Public Sub MainSaveButton_Click(sender As Object, e As System.EventArgs)
            Const Main_Give_Focus As Boolean = True
            Const Main_Refresh As Boolean = True
            Const Main_Refresh_ProductSelectionItemGrid As Boolean = False

            Dim Main_Save_OK As Boolean = True
            Dim ProductSelectionItemGrid_Save_OK As Boolean = True
            Dim populateProduct As Boolean = False

            With _cfg.Fields

                ' Alt+S calls this handler directly, so the Enabled check here stops a save the
                ' button itself would not allow.
                If .MainSaveButton.ControlPermissions.CurrentPermissionType <> Security.PermissionType.Enabled Then Return

                ' The DataBinder can veto the save before anything is written.
                If Not _cfg.DataBinder.Main_PreSave() Then Return

                'Save the data
                Main_Save_OK = _cfg.DataBinder.Main_Save()

                'Determine whether a grid and/or the whole form needs to be updated with the data just saved.
                If Main_Save_OK Then
                    populateProduct = True
                End If

                ' Only a full success refreshes the screen; after a failure the user's edits stay
                ' in place.
                If Main_Save_OK And ProductSelectionItemGrid_Save_OK Then
                    'Everything saved fine so refresh dialog
                    _cfg.Refresh()
                End If
            End With
        End Sub

        'USERSAVE Button  Click- ProductSelectionItem Tab
        Public Sub ProductSelectionItemSaveButton_Click(sender As Object, e As System.EventArgs)
            Const Main_Give_Focus As Boolean = True
            Const Main_Refresh As Boolean = True
            Const Main_Refresh_ProductSelectionItemGrid As Boolean = False

            Dim Main_Save_OK As Boolean = True
            Dim ProductSelectionItemGrid_Save_OK As Boolean = True
            Dim populateProduct As Boolean = False

            With _cfg.Fields

                ' Same Enabled guard as the Main save, for the Alt+S path on the item tab.
                If .ProductSelectionItemSaveButton.ControlPermissions.CurrentPermissionType <> Security.PermissionType.Enabled Then Return

                If Main_Save_OK Then
                    ' The grid rows are saved through the DataBinder, which reports overall
                    ' success and leaves per-row errors on the grid.
                    If ProductSelectionItemGrid_Save_OK Then ProductSelectionItemGrid_Save_OK = _cfg.DataBinder.ProductSelectionItemGrid_Save()
                    If .ProductSelectionItemGrid.IsPartialSuccess Then populateProduct = True
                    If .ProductSelectionItemGrid.HasError Then
                        ' Example: two rows failing gives "2 record(s) could not be saved...",
                        ' which is shown after the grid is reloaded below.
                        .ProductSelectionItemGrid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .ProductSelectionItemGrid.ErrorCount)
                    Else
                        .ProductSelectionItemGrid.SaveErrorMessage = Nothing
                    End If
                End If

                ' A full success refreshes the screen. Otherwise only the grid is reloaded, and
                ' the error message is shown if the grid still reports errors.
                If Main_Save_OK And ProductSelectionItemGrid_Save_OK Then
                    'Everything saved fine so refresh dialog
                    _cfg.Refresh()
                Else
                    If Main_Save_OK Then
                        _cfg.DataBinder.Refresh_ProductSelectionItemGrid()
                        If .ProductSelectionItemGrid.HasError Then
                            MessageBoxHelper.ShowOK(.ProductSelectionItemGrid.SaveErrorMessage, False)
                        End If
                    End If
                End If
            End With
        End Sub

        'USER CancelButton Click
        Public Sub CancelButton_Click(sender As Object, e As System.EventArgs)
            ' For an unsaved record the dirty flag is cleared and permissions are recomputed
            ' before the screen closes. That order releases modal mode first; otherwise the other
            ' windows and menus would stay disabled. A saved record is rebuilt through
            ' _cfg.Refresh instead.
            With _cfg.Fields
                If Not .ProductID.HasValue Then
                    _cfg.DataBinder.IsDirty = False
                    Main_RefreshControlPermissions(UserInteractionType.Cancel)
                    App.MainForm.CloseScreen(_cfg)
                Else
                    _cfg.Refresh()
                End If
            End With
        End Sub

        Public Sub DeleteButton_Click(sender As Object, e As System.EventArgs)
            With _cfg.Fields
                ' Nothing is deleted without a Yes answer, and the screen closes only if the
                ' DataBinder reports success.
                If MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?", False) = DialogResult.Yes Then
                    Dim deleteOK As Boolean = False
                    deleteOK = _cfg.DataBinder.Delete()
                    If deleteOK Then App.MainForm.CloseScreen(_cfg)
                End If
            End With
        End Sub

        Friend Sub ProductSelectionItemGrid_Leave(sender As Object, e As EventArgs)
            With _cfg.Fields
                ' Leaving the grid throws away a half-entered new row when that row is invalid, so
                ' that row cannot keep Save disabled.
                If Not .ProductSelectionItemGrid.CurrentRow(False) Is Nothing Then
                    ' Only new rows are removed here, so saved rows are never lost by leaving the
                    ' grid.
                    If .ProductSelectionItemGrid.CurrentRow(False).IsNewRow AndAlso Not ProductSelectionItemGrid_RowIsValid(.ProductSelectionItemGrid.CurrentRow(True)) Then
                        .ProductSelectionItemGrid.DeleteCurrentRow()
                    End If
                End If
            End With
        End Sub

        ''' <summary>
        ''' Shows the kit item count in the item tab caption for a saved product. Example: a cached
        ''' count of 3 gives "Product Kit Items (3)", and an empty count gives "Product Kit Items
        ''' ()" because &amp; treats Nothing as empty text.
        ''' </summary>
        Friend Sub ApplyTabCount()
            With _cfg.Fields
                If .ProductID IsNot Nothing Then
                    Dim ProductSelectionItemcount As Integer? = ScreenData.CacheItem.GetSingleValue(Of Integer?)(ZALRONOR.Common.DAL.Silos.Product.Fields.PRODUCTSELECTIONITEMCOUNT, True)
                    .Tabs.SetCaption("ProductSelectionItem", "Product Kit Items (" & ProductSelectionItemcount & ")")
                Else
                    ' An unsaved product has no count to show, so the caption is left without one.
                    .Tabs.SetCaption("ProductSelectionItem", "Product Kit Items")
                End If
            End With
        End Sub


    End Class

End Namespace
