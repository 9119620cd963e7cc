' Drives the product details screen: it handles control events and keyboard shortcuts, validates
' input, saves, cancels and deletes, and sets the permission states that show, hide, enable or
' disable controls. Each handler works through the Configuration held in _cfg. It reaches controls
' through its Fields, dirty tracking, loading and saving through its DataBinder, and a full reload
' through Refresh. An edit marks the DataBinder dirty and then calls a RefreshControlPermissions
' method, which locks the rest of the application while changes are pending and shows Save only
' when the data is valid. RefreshState lays state-based permissions (add or edit, consumable, has
' options) over these by resetting, setting and then applying them. Most handlers send failures to
' SetAbortAndClose and then report a critical screen error to the main form.
Imports ZALRONOR.Common
Imports ZALRONOR.Main.SCREENDATA
Imports ZALRONOR.Main.SCREENDATA.CacheItem
Imports ZALRONOR.Common.Structures
Imports ZALRONOR.Common.DAL.Silos
Imports ZALRONOR.Main
Imports ZALRONOR.Common.Helpers.GeneralHelpers
Imports ZALRONOR.Main.Screens.Product.Details.Fields
Imports System.Windows.Forms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.Grids

Namespace Product.Details
''' <summary>
''' Keeps one Configuration for its whole lifetime, and every method reads the screen's controls and
''' data operations through it, so an instance acts only on the screen that Configuration describes.
''' </summary>
Public Class BusinessLogic

     'Private variables
    ''' <summary>
    ''' The private Configuration variable
    ''' </summary>
    Private ReadOnly _cfg As Configuration

#Region " Constructor "

    ''' <summary>
    ''' Stores the configuration that owns the fields and data binder; every method uses _cfg
    ''' without a Nothing check, so a live configuration must be passed.
    ''' </summary>
    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

#End Region

#Region " Main Tab" 'Beginning of MainTab Region

#Region " Control Events "

    ''' <summary>
    ''' Reloads the whole configuration whenever the selected tab changes, so the newly shown tab
    ''' never displays values left over from the previous one.
    ''' </summary>
    Friend Sub TabChanged(sender As Object, e As EventArgs)
        _cfg.Refresh()

    End Sub

    Public Sub ADDPRODUCTBUTTON_Click(sender As Object, e As EventArgs)

        With _cfg.Fields

            ' Opens another screen of this same Configuration type, passing new default spawn
            ' parameters.
            App.MainForm.OpenScreen(GetType(Configuration), New SpawnParameters(), False)

        End With

    End Sub

    Public Sub VIEWSUPPLIERPRODUCTBUTTON_Click(sender As Object, e As EventArgs)

        With _cfg.Fields

            ' Opens the supplier product list for this product's ID and the type currently
            ' selected in the combo box; the selected value is read at click time, so an unsaved
            ' type change is what gets passed.
            App.MainForm.OpenScreen(GetType(ZALRONOR.Main.Screens.SupplierProduct.List.Configuration), New ZALRONOR.Main.Screens.SupplierProduct.List.SpawnParameters() With {.ProductID = _cfg.Fields.ProductID, .ProductTypeID = _cfg.Fields.ProductTypeIDComboBox.SelectedValue}, False)
        End With

    End Sub


#End Region 'control events


#Region " Main Public Functions "

    ''' <summary>
    ''' Maps function keys and Alt shortcuts to focus and button actions. F7 and F8 move focus, F12
    ''' and F11 only focus the current tab's save or cancel button, and Alt+S or Alt+C also run the
    ''' save or cancel. The ElseIf chain means only one branch runs per key press, and tabs are
    ''' matched by the literal names "Main" and "ProductOption".
    ''' </summary>
    Public Sub KeyDown(e As KeyEventArgs)

        With _cfg


            If e.KeyCode = Keys.F7 Then

                ' F7 and F8 call the same helper from the screen's active control, differing only
                ' in the Boolean direction flag.
                _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)

            ElseIf e.KeyCode = Keys.F8 Then

                _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)

            ElseIf e.KeyCode = Keys.F12 Then

                ' F12 moves focus to the visible tab's save button but does not save; only Alt+S
                ' saves.
                If .Fields.Tabs.SelectedTab = "Main" Then
                    DirectCast(_cfg.Fields.MainSaveButton, Control).Select()

                End If

                If .Fields.Tabs.SelectedTab = "ProductOption" Then
                    DirectCast(_cfg.Fields.ProductOptionSaveButton, Control).Select()

                End If

                'Alt+S
            ElseIf e.Alt And e.KeyCode = Keys.S Then

                'check saving is enabled

                'psedo saving
                If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "Main" Then
                    ' Focus moves to the save button before its handler runs, so the previously
                    ' focused control loses focus first; the handler then checks the button's
                    ' permission again itself.
                    DirectCast(.Fields.MainSaveButton, Control).Select()
                    ' Called with Nothing arguments; the save handler reads neither sender nor e,
                    ' so this behaves like a click.
                    .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                End If

                'ProductOption saving
                If .Fields.ProductOptionSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "ProductOption" Then
                    DirectCast(.Fields.ProductOptionSaveButton, Control).Select()
                    .BusinessLogic.ProductOptionSaveButton_Click(Nothing, Nothing)
                End If

            ElseIf e.KeyCode = Keys.F11 Then


                ' F11 mirrors F12 for the cancel buttons, moving focus without cancelling.
                If .Fields.Tabs.SelectedTab = "Main" Then
                    DirectCast(_cfg.Fields.MainCancelButton, Control).Select()
                End If

                If .Fields.Tabs.SelectedTab = "ProductOption" Then
                    DirectCast(_cfg.Fields.ProductOptionCancelButton, Control).Select()
                End If

                'Alt+C
            ElseIf e.Alt And e.KeyCode = Keys.C Then

                'check cancelling is enabled

                If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "Main" Then
                    DirectCast(.Fields.MainCancelButton, Control).Select()
                    ' Both tabs share CancelButton_Click, so Alt+C on either tab either closes a
                    ' new unsaved product screen or reloads an existing one.
                    .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                End If

                'ProductOption cancelling
                If .Fields.ProductOptionCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "ProductOption" Then
                    DirectCast(.Fields.ProductOptionCancelButton, Control).Select()
                    .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                End If

            End If
        End With

    End Sub

#End Region

#End Region

#Region "ProductOption Tab"


#Region " Control Events "


    ''' <summary>
    ''' Initialises the option grid once, then reloads its data only when the configuration is not
    ''' yet initialised, the grid is dirty, or ProductOptionGrid_DATA reports itself invalid;
    ''' otherwise the grid's current contents stay as they are.
    ''' </summary>
    Public Sub RefreshGrids_ProductOptionTab(sender As Object, e As EventArgs)

        If Not _cfg.Fields.ProductOptionGrid.IsInitialised Then _cfg.Fields.ProductOptionGrid.Initialise()

        If (Not _cfg.IsInitialised OrElse _cfg.Fields.ProductOptionGrid.IsDirty) OrElse Not ProductOptionGrid_DATA.IsValid() Then _cfg.DataBinder.Refresh_ProductOptionGrid()

    End Sub


#End Region

    ''' <summary>
    ''' Recomputes the changed row's validity flag and then the ProductOption tab permissions, so
    ''' the save button follows every edit; a Nothing row skips the flag but still refreshes
    ''' permissions.
    ''' </summary>
    Public Sub ProductOptionGrid_GridChanged(sender As Object, row As GridRow)

        If row IsNot Nothing Then

            ' This stored COLUMN_ISVALID value is what ProductOptionGrid_IsValid later queries
            ' across all rows.
            row(Fields.ProductOptionGrid_Columns.COLUMN_ISVALID) = ProductOptionGrid_RowIsValid(row)

        End If

        ProductOption_RefreshControlPermissions(UserInteractionType.DataRowUserInteraction, DirectCast(_cfg.Fields.ProductOptionGrid, Control).Name)

    End Sub

    ''' <summary>
    ''' When an editor opens on a row with neither an option ID nor a product ID, the row is stamped
    ''' with this screen's ProductID so the new option is linked to the product; rows already
    ''' carrying either ID are left untouched.
    ''' </summary>
    Public Sub ProductOptionGrid_CellEditorInitialised(sender As Object, column As GridColumn, row As GridRow)

        With _cfg.Fields

            If row(Fields.ProductOptionGrid_Columns.ProductOptionID) Is Nothing AndAlso row(Fields.ProductOptionGrid_Columns.ProductID) Is Nothing Then
                row(Fields.ProductOptionGrid_Columns.ProductID) = .ProductID
            End If

        End With


    End Sub

    ''' <summary>
    ''' Only the delete button name is acted on; any other button name falls through the Select Case
    ''' and does nothing.
    ''' </summary>
    Public Sub ProductOptionGrid_ButtonClick(sender As System.Object, buttonName As String, row As GridRow)

        With _cfg.Fields

            Select Case buttonName

                Case "PRODUCTOPTIONGRID_DELETEBUTTON"

                    ' A row that is neither newly added nor carries an option ID has nothing to
                    ' delete in the database, so the user is told and the handler stops before
                    ' touching the row.
                    If Not .ProductOptionGrid.CurrentRow(False).IsAdded AndAlso .ProductOptionGrid.CurrentRow(False)(Fields.ProductOptionGrid_Columns.ProductOptionID) Is Nothing Then

                        MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database", False)
                        Exit Sub

                    End If

                    ' Rows without a stored ID (Nothing or DBNull) exist only in the grid and are
                    ' removed outright. Stored rows are instead toggled on COLUMN_ISDELETED, so a
                    ' second press of the delete button restores them before any save.
                    If .ProductOptionGrid.CurrentRow(False)(Fields.ProductOptionGrid_Columns.ProductOptionID) Is Nothing OrElse .ProductOptionGrid.CurrentRow(False)(Fields.ProductOptionGrid_Columns.ProductOptionID) Is DBNull.Value Then

                        .ProductOptionGrid.DeleteCurrentRow()

                    Else

                        ' ProductOptionGrid_RowIsValid treats any row flagged here as valid, so a
                        ' pending delete never blocks saving.
                        .ProductOptionGrid.CurrentRow(False)(Fields.ProductOptionGrid_Columns.COLUMN_ISDELETED) = Not .ProductOptionGrid.CurrentRow(False)(Fields.ProductOptionGrid_Columns.COLUMN_ISDELETED)
                    End If

                    ' Repaints so the change shows at once, and marks the grid dirty so the
                    ' ProductOption permission refresh sees pending changes.
                    .ProductOptionGrid.RepaintCurrentRow()
                    .ProductOptionGrid.IsDirty = True

                    ' Reuses the change handler so the row validity flag and tab permissions
                    ' update exactly as they would after a cell edit.
                    ProductOptionGrid_GridChanged(.ProductOptionGrid, .ProductOptionGrid.CurrentRow(False))

            End Select

        End With

    End Sub
    ''' <summary>
    ''' Shows the row's saved error text when the error button column is clicked on a row whose
    ''' error flag is set; clicks on other columns, or on rows without the flag, do nothing.
    ''' </summary>
    Friend Sub ProductOptionGrid_RowClick(sender As Object, column As GridColumn, row As GridRow)

        With _cfg.Fields

            If column.Equals(Fields.ProductOptionGrid_Columns.COLUMN_ERRORBUTTON) AndAlso CBool(row(Fields.ProductOptionGrid_Columns.COLUMN_ERRORFLAG)) Then
                ' An empty error text falls back to a generic message instead of an empty box.
                If row(Fields.ProductOptionGrid_Columns.COLUMN_ERRORTEXT) <> "" Then
                    MessageBoxHelper.ShowOK(CStr(row(Fields.ProductOptionGrid_Columns.COLUMN_ERRORTEXT)), False)
                Else
                    MessageBoxHelper.ShowOK("The error message could not be retrieved", False)
                End If
            End If

        End With

    End Sub
#End Region


#Region " Control Events "

    ''' <summary>
    ''' Each Main-tab field handler follows the same pattern: mark the data binder dirty, then
    ''' recompute Main permissions so Save and Cancel appear and the rest of the application is
    ''' locked while edits are pending.
    ''' </summary>
    Public Sub DefaultStockLocationIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

        Try

            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.ScreenLoad)
            End With

        Catch ex As ScreenDataException

            ' Screen data errors keep their own error type, parameter text and user message when
            ' the screen is flagged to abort.
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception

            ' Any other exception is recorded as an unhandled screen error, with its stack trace
            ' passed as the parameter text.
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)

        Finally

            ' Runs in Finally so the main form is told about a critical error whichever Catch set
            ' the abort flag.
            If _cfg.IsAbortAndClose Then
                My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing)
            End If

        End Try

    End Sub
    ''' <summary>
    ''' Same dirty-and-permissions pattern as the stock location handler, for the active flag.
    ''' </summary>
    Public Sub IsActiveCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)

        Try

            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.ScreenLoad)
            End With

        Catch ex As ScreenDataException

            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception

            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)

        Finally

            If _cfg.IsAbortAndClose Then
                My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing)
            End If

        End Try

    End Sub
    ''' <summary>
    ''' Unticking consumable clears the target quantity before the screen is marked dirty. This is
    ''' the only field handler that also calls RefreshState, because GetState reads the consumable
    ''' flag to decide whether the target quantity box and the ProductOption tab are available.
    ''' </summary>
    Public Sub IsConsumableCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)

        Try

            With _cfg.Fields

                If Not .IsConsumableCheckBox.IsChecked Then

                    ' Clearing the value may raise TargetQtyTextBox_TextChanged, which only
                    ' repeats the dirty flag and the permission refresh.
                    .TargetQtyTextBox.Value = Nothing

                End If

                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.ScreenLoad)
                RefreshState()
            End With

        Catch ex As ScreenDataException

            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception

            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)

        Finally

            If _cfg.IsAbortAndClose Then
                My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing)
            End If

        End Try

    End Sub
    ''' <summary>
    ''' Same dirty-and-permissions pattern, raised on every text change in the notes.
    ''' </summary>
    Public Sub NotesTextBox_TextChanged(sender As Object, e As EventArgs)

        Try

            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.ScreenLoad)
            End With

        Catch ex As ScreenDataException

            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception

            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)

        Finally

            If _cfg.IsAbortAndClose Then
                My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing)
            End If

        End Try

    End Sub
    ''' <summary>
    ''' The product name is one of the two fields Main_IsValid checks, so each change here can show
    ''' or hide Save.
    ''' </summary>
    Public Sub ProductNameTextBox_TextChanged(sender As Object, e As EventArgs)

        Try

            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.ScreenLoad)
            End With

        Catch ex As ScreenDataException

            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception

            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)

        Finally

            If _cfg.IsAbortAndClose Then
                My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing)
            End If

        End Try

    End Sub
    ''' <summary>
    ''' The product type is the other field Main_IsValid needs, and the supplier product button
    ''' reads this combo box directly.
    ''' </summary>
    Public Sub ProductTypeIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

        Try

            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.ScreenLoad)
            End With

        Catch ex As ScreenDataException

            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception

            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)

        Finally

            If _cfg.IsAbortAndClose Then
                My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing)
            End If

        End Try

    End Sub
    ''' <summary>
    ''' Main_IsValid does not check the target quantity, so a change here only marks the screen
    ''' dirty and refreshes permissions.
    ''' </summary>
    Public Sub TargetQtyTextBox_TextChanged(sender As Object, e As EventArgs)

        Try

            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.ScreenLoad)
            End With

        Catch ex As ScreenDataException

            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception

            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)

        Finally

            If _cfg.IsAbortAndClose Then
                My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing)
            End If

        End Try

    End Sub

#End Region

#Region " Main Public Functions "

    ''' <summary>
    ''' Sets modal permissions for the Main tab from the binder's dirty flag and Main_IsValid. The
    ''' global locking block runs only when the dirty flag differs from the value held in the Static
    ''' local, which keeps its value between calls on the same instance and starts False, so a first
    ''' call on a clean screen changes nothing globally. Save is shown only when dirty and valid;
    ''' Cancel is hidden only for a clean existing product.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)

        ' Always True here, so saveCriteria comes down to Main_IsValid().
        Dim addPermission As Boolean = True

            With _cfg.Fields

                Dim isDirty = _cfg.DataBinder.IsDirty
                ' Non-short-circuit And, so Main_IsValid runs on every call whatever addPermission
                ' holds.
                Dim saveCriteria As Boolean = (addPermission) And (Main_IsValid())
                ' Each method has its own Static local, so this value and the one in
                ' ProductOption_RefreshControlPermissions track dirtiness separately even though
                ' both switch App.MainForm.IsModal.
                Static currentDataEntryControlPermissionType As Boolean

#Region " IsDirty PermissionTypes "

                If isDirty <> currentDataEntryControlPermissionType Then

                    currentDataEntryControlPermissionType = isDirty
                    ' While dirty, the main form is modal and other windows are disabled or
                    ' hidden, so the user must save or cancel before moving elsewhere.
                    App.MainForm.IsModal = isDirty

                    Dim notDirtyPermissionType As RalnoRo.WinForms.Security.PermissionType
                    Dim dirtyNonDataEntryPermissionType As RalnoRo.WinForms.Security.PermissionType

                    ' Example: on the first edit isDirty becomes True, so the menus and the other
                    ' tab become Disabled while the add, delete and supplier buttons become
                    ' Hidden; once save or cancel clears the flag, all return to Enabled.
                    If isDirty Then
                        notDirtyPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                        dirtyNonDataEntryPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden 'isDirty
                    Else
                        notDirtyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                        dirtyNonDataEntryPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                    End If

                    App.MainForm.SetNonActiveWindows(notDirtyPermissionType, dirtyNonDataEntryPermissionType)

                    'All forms and Controls must have the modal permission type applied, as this
                    'Is what should happen before any other states are applied
                    App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = notDirtyPermissionType
                    App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = notDirtyPermissionType
                    ' Leaves out the Main tab itself so the tab being edited stays usable while
                    ' the other tab takes the modal type.
                    SetScreenTabModalPermissionType("Main", notDirtyPermissionType)

                    .AddProductButton.ControlPermissions.ModalPermissionType = dirtyNonDataEntryPermissionType
                    .DeleteButton.ControlPermissions.ModalPermissionType = dirtyNonDataEntryPermissionType
                    .ViewSupplierProductButton.ControlPermissions.ModalPermissionType = dirtyNonDataEntryPermissionType

                End If

#End Region

                ' Example: a dirty screen with no product name keeps Save hidden; entering a name
                ' and picking a type makes Main_IsValid True and shows it.
                If isDirty AndAlso (saveCriteria) Then
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                End If

                ' A new product (ProductID Nothing) always keeps Cancel visible, since cancelling
                ' is how that screen is closed; an existing product shows Cancel only while there
                ' are unsaved changes.
                If Not isDirty AndAlso .ProductID IsNot Nothing Then
                    .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                Else
                    .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                End If


            End With

    End Sub

    ''' <summary>
    ''' Mirrors the Main version for the ProductOption tab. It counts the screen dirty if either the
    ''' data binder or the option grid is dirty, validates with ProductOptionGrid_IsValid, and ends
    ''' by reapplying the grid's own permissions.
    ''' </summary>
    Public Sub ProductOption_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)

        Dim addPermission As Boolean = True

            With _cfg.Fields

                ' Or on two Booleans acts as a logical or here, so a grid edit alone is enough to
                ' lock the application.
                Dim isDirty = _cfg.DataBinder.IsDirty Or _cfg.Fields.ProductOptionGrid.IsDirty
                Dim saveCriteria As Boolean = (addPermission) And (ProductOptionGrid_IsValid())
                Static currentDataEntryControlPermissionType As Boolean

#Region " IsDirty PermissionTypes "

                If isDirty <> currentDataEntryControlPermissionType Then

                    currentDataEntryControlPermissionType = isDirty
                    App.MainForm.IsModal = isDirty

                    Dim notDirtyDataEntryPermissionType As RalnoRo.WinForms.Security.PermissionType
                    Dim dirtyNonDataEntryPermissionType As RalnoRo.WinForms.Security.PermissionType

                    If isDirty Then
                        notDirtyDataEntryPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                        dirtyNonDataEntryPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden 'isDirty
                    Else
                        notDirtyDataEntryPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                        dirtyNonDataEntryPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                    End If

                    App.MainForm.SetNonActiveWindows(notDirtyDataEntryPermissionType, dirtyNonDataEntryPermissionType)

                    'All forms and Controls must have the modal permission type applied, as this
                    'Is what should happen before any other states are applied
                    App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = notDirtyDataEntryPermissionType
                    App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = notDirtyDataEntryPermissionType
                    ' Leaves out the ProductOption tab so it stays selectable while the Main tab
                    ' takes the modal type.
                    SetScreenTabModalPermissionType("ProductOption", notDirtyDataEntryPermissionType)

                    .AddProductButton.ControlPermissions.ModalPermissionType = dirtyNonDataEntryPermissionType
                    .DeleteButton.ControlPermissions.ModalPermissionType = dirtyNonDataEntryPermissionType
                    .ViewSupplierProductButton.ControlPermissions.ModalPermissionType = dirtyNonDataEntryPermissionType

                End If

#End Region

                If isDirty AndAlso (saveCriteria) Then
                    .ProductOptionSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .ProductOptionSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                End If

                If Not isDirty AndAlso .ProductID IsNot Nothing Then
                    .ProductOptionCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                Else
                    .ProductOptionCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                End If


                ' Reapplies the grid's permissions after the modal values above have changed.
                .ProductOptionGrid.ApplyPermissionType()


            End With

    End Sub

    ''' <summary>
    ''' Applies the modal type to every tab except the one named. Names are compared as literal
    ''' strings, so a name matching neither tab applies the type to both.
    ''' </summary>
    Friend Sub SetScreenTabModalPermissionType(excludeScreenTab As String, permissionType As PermissionType)

        With _cfg.Fields

            If excludeScreenTab <> "Main" Then
                .MainTab.ControlPermissions.ModalPermissionType = permissionType
            End If
            If excludeScreenTab <> "ProductOption" Then
                .ProductOptionTab.ControlPermissions.ModalPermissionType = permissionType
            End If
        End With

    End Sub

    ''' <summary>
    ''' The main record counts as valid when it has a product name value and a selected product
    ''' type; no other field is checked.
    ''' </summary>
    Public Function Main_IsValid() As Boolean

        With _cfg.Fields

            If .ProductNameTextBox.Value Is Nothing Then Return False

            ' SelectedValue is nullable, so a combo box with nothing selected has no value and
            ' fails validation.
            If Not .ProductTypeIDComboBox.SelectedValue.HasValue Then

                Return False

            Else

                Return True

            End If

        End With

    End Function
    ''' <summary>
    ''' Returns True when the grid is hidden or has no data, so a hidden ProductOption tab never
    ''' blocks saving. Otherwise the grid is valid when no row's stored validity flag is False.
    ''' </summary>
    Public Function ProductOptionGrid_IsValid() As Boolean

        With _cfg.Fields
            If .ProductOptionGrid.ControlPermissions.CurrentPermissionType = PermissionType.Hidden OrElse .ProductOptionGrid.Data Is Nothing Then

                'Skip validation if the grid is empty or blocked by permissions
                Return True

            Else

                ' Rows whose flag is still Nothing are not counted as invalid: Not on a Nothing
                ' Boolean? gives Nothing, which the Where clause treats as not matching.
                Dim q = From row In .ProductOptionGrid.Data Where Not row.Field(Of Boolean?)(Fields.ProductOptionGrid_Columns.COLUMN_ISVALID.ColumnName)

                'If there are no invalid rows on the grid then we are valid
                If Not q.Any AndAlso .ProductOptionGrid.IsDirty AndAlso .ProductOptionGrid.IsCurrentRowNew Then

                    ' When every stored flag passes but a dirty grid sits on a new row, that row's
                    ' flag may not be set yet, so the row is validated directly through
                    ' CurrentRow(True).
                    Return ProductOptionGrid_RowIsValid(.ProductOptionGrid.CurrentRow(True))

                Else

                    Return Not q.Any

                End If

            End If

        End With

    End Function
    ''' <summary>
    ''' A row flagged for deletion is always valid whatever it contains; any other row needs a
    ''' non-Nothing option name. A deleted flag of Nothing converts to False through CBool, so such
    ''' a row gets the name check.
    ''' </summary>
    Public Function ProductOptionGrid_RowIsValid(row As GridRow) As Boolean
        With _cfg.Fields
            If CBool(row.ValidationValue(.ProductOptionGrid_Columns.COLUMN_ISDELETED)) Then
                Return True
            End If
            If row.ValidationValue(.ProductOptionGrid_Columns.ProductOptionName) Is Nothing Then
                Return False
            End If
            Return True
        End With
    End Function

    ''' <summary>
    ''' Builds the screen State from five values in this order: ProductID missing, ProductID
    ''' present, HasProductOption matching False, consumable ticked and consumable unticked, with
    ''' the last three compared through ExactMatch.
    ''' </summary>
    Protected Function GetState() As State

        With _cfg.Fields

            Return New State(.ProductID Is Nothing, .ProductID IsNot Nothing, ExactMatch(.HasProductOption, False), ExactMatch(.IsConsumableCheckBox.IsChecked, True), ExactMatch(.IsConsumableCheckBox.IsChecked, False))


        End With

    End Function

    ''' <summary>
    ''' Resets the state-based permissions on the affected tabs and controls, sets new ones from
    ''' GetState, then applies them. The reset has to come first: without it a state set on an
    ''' earlier call, such as a disabled target quantity, would stay after the product became
    ''' consumable.
    ''' </summary>
    Public Sub RefreshState()

        Try

            With _cfg.Fields

                Dim state As State = GetState()

                .MainTab.ControlPermissions.ResetState()
                .ProductOptionTab.ControlPermissions.ResetState()
                If .Tabs.SelectedTab = .ProductOptionTab.Name Then .ProductOptionTab.ControlPermissions.ResetState()
                ' The option save button is reset, and later applied, only while its tab is the
                ' selected one.
                If .Tabs.SelectedTab = .ProductOptionTab.Name Then .ProductOptionSaveButton.ControlPermissions.ResetState()
                .ProductTypeIDComboBox.ControlPermissions.ResetState()
                .TargetQtyTextBox.ControlPermissions.ResetState()
                .AddProductButton.ControlPermissions.ResetState()
                .DeleteButton.ControlPermissions.ResetState()
                .ViewSupplierProductButton.ControlPermissions.ResetState()

#Region "States"

                ' An existing product's type is disabled, so only a new product can pick one.
                If state.Edit = True Then

                    .ProductTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled

                End If

                ' Example: unticking consumable disables target quantity here, after the toggle
                ' handler has already cleared its value.
                If state.IsNotConsumable = True Then

                    .TargetQtyTextBox.ControlPermissions.StatePermissionType = PermissionType.Disabled

                End If

                ' The ProductOption tab is hidden for new products, for products without options
                ' and for consumable products. If that tab is selected the default tab is chosen
                ' instead, and the option save button is hidden only if the selection stayed on
                ' it.
                If state.Add = True Then

                    .ProductOptionTab.ControlPermissions.StatePermissionType = PermissionType.Hidden
                    If .Tabs.SelectedTab = .ProductOptionTab.Name Then .Tabs.SelectDefaultTab(False)
                    If .Tabs.SelectedTab = .ProductOptionTab.Name Then .ProductOptionSaveButton.ControlPermissions.StatePermissionType = PermissionType.Hidden

                End If

                ' Example: an existing product that is not consumable but has HasProductOption
                ' False still has the tab hidden.
                If state.HasNoProductOption = True Then

                    .ProductOptionTab.ControlPermissions.StatePermissionType = PermissionType.Hidden
                    If .Tabs.SelectedTab = .ProductOptionTab.Name Then .Tabs.SelectDefaultTab(False)
                    If .Tabs.SelectedTab = .ProductOptionTab.Name Then .ProductOptionSaveButton.ControlPermissions.StatePermissionType = PermissionType.Hidden

                End If

                If state.IsConsumable = True Then
                    .ProductOptionTab.ControlPermissions.StatePermissionType = PermissionType.Hidden
                    If .Tabs.SelectedTab = .ProductOptionTab.Name Then .Tabs.SelectDefaultTab(False)
                    If .Tabs.SelectedTab = .ProductOptionTab.Name Then .ProductOptionSaveButton.ControlPermissions.StatePermissionType = PermissionType.Hidden

                End If


                ' A new product hides the add, delete and supplier product buttons, each set in
                ' its own block under the same condition.
                If state.Add = True Then
                    .AddProductButton.ControlPermissions.StatePermissionType = PermissionType.Hidden

                End If

                If state.Add = True Then
                    .DeleteButton.ControlPermissions.StatePermissionType = PermissionType.Hidden

                End If

                If state.Add = True Then
                    .ViewSupplierProductButton.ControlPermissions.StatePermissionType = PermissionType.Hidden

                End If

#End Region


                ' Applying only after every state is set means the last StatePermissionType
                ' written to each control is the one used.
                .ProductTypeIDComboBox.ControlPermissions.ApplyPermissionType()
                .TargetQtyTextBox.ControlPermissions.ApplyPermissionType()
                .AddProductButton.ControlPermissions.ApplyPermissionType()
                .DeleteButton.ControlPermissions.ApplyPermissionType()
                .ViewSupplierProductButton.ControlPermissions.ApplyPermissionType()
                .MainTab.ControlPermissions.ApplyPermissionType()
                .ProductOptionTab.ControlPermissions.ApplyPermissionType()
                If .Tabs.SelectedTab = .ProductOptionTab.Name Then .ProductOptionTab.ControlPermissions.ApplyPermissionType()
                If .Tabs.SelectedTab = .ProductOptionTab.Name Then .ProductOptionSaveButton.ControlPermissions.ApplyPermissionType()

            End With

        Catch ex As ScreenDataException

            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception

            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)

        Finally

            If _cfg.IsAbortAndClose Then
                My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing)
            End If

        End Try

    End Sub


#End Region

#Region " Control Events "

    ''' <summary>
    ''' Does nothing unless the save button is currently enabled, which covers keyboard calls as
    ''' well as clicks. PreSave can veto the save, and a successful Main_Save reloads the whole
    ''' configuration.
    ''' </summary>
    Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
        'Description: Performs validation on the main tab and saves the data when successful

        Dim successFlag = True
        Dim gridSaved = True
        Dim isDirtyHasBeenReset = False

        With _cfg.Fields

            If .MainSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.Enabled Then Return

            ' A False from PreSave stops before anything is written; a failed Main_Save leaves the
            ' screen without a refresh.
            If _cfg.DataBinder.Main_PreSave() = False Then Return

            successFlag = _cfg.DataBinder.Main_Save()

            If successFlag Then
                isDirtyHasBeenReset = True
            End If

            If successFlag And gridSaved Then
                _cfg.Refresh()

            End If


        End With

    End Sub

    ''' <summary>
    ''' Saves only the option grid. On success the whole screen reloads; otherwise the grid is
    ''' reloaded and, if rows failed, a message gives the count from ErrorCount, so 2 failed rows
    ''' produce "2 record(s) could not be saved...".
    ''' </summary>
    Public Sub ProductOptionSaveButton_Click(sender As Object, e As EventArgs)
        'Description: Saves the product option grid and reloads the screen when successful

        Dim successFlag = True
        Dim gridSaved = True
        Dim isDirtyHasBeenReset = False

        With _cfg.Fields

            If .ProductOptionSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.Enabled Then Return

            If successFlag Then

                If gridSaved Then

                    ' gridSaved starts True, so the save always runs, and its result chooses
                    ' between a full refresh and a grid-only reload.
                    gridSaved = _cfg.DataBinder.ProductOptionGrid_Save()

                End If

                If .ProductOptionGrid.IsPartialSuccess Then

                    isDirtyHasBeenReset = True

                End If

                If .ProductOptionGrid.HasError Then
                    ' The message is stored on the grid so it can be shown after the grid reload
                    ' below.
                    .ProductOptionGrid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .ProductOptionGrid.ErrorCount)
                Else
                    .ProductOptionGrid.SaveErrorMessage = Nothing
                End If

            End If


            If successFlag And gridSaved Then
                _cfg.Refresh()
            Else
                If successFlag Then
                    ' Reloads the grid data before the error count message is shown.
                    _cfg.DataBinder.Refresh_ProductOptionGrid()
                    If .ProductOptionGrid.HasError Then MessageBoxHelper.ShowOK(.ProductOptionGrid.SaveErrorMessage, False)
                End If

            End If

        End With

    End Sub


    ''' <summary>
    ''' Shared by both tabs. A new product has nothing to reload, so the dirty flag is cleared and
    ''' permissions recomputed before the screen closes; an existing product is reloaded through the
    ''' configuration.
    ''' </summary>
    Public Sub CancelButton_Click(sender As Object, e As EventArgs)

        With _cfg.Fields

            If .ProductID Is Nothing Then

                _cfg.DataBinder.IsDirty = False
                ' Must run before CloseScreen: with dirty now False, the permission refresh turns
                ' IsModal off and re-enables the menus and other windows if they had been locked.
                Main_RefreshControlPermissions(UserInteractionType.Cancel)
                App.MainForm.CloseScreen(_cfg)

            Else

                _cfg.Refresh()

            End If

        End With

    End Sub

    ''' <summary>
    ''' Asks for confirmation and closes the screen only when Delete succeeds; answering No, or a
    ''' delete that fails, leaves the screen open.
    ''' </summary>
    Public Sub DeleteButton_Click(sender As Object, e As EventArgs)

        Dim successFlag As Boolean = False

        With _cfg.Fields

            Select Case MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?", False)

                Case DialogResult.Yes

                    successFlag = False

                    successFlag = _cfg.DataBinder.Delete()

                    If successFlag Then

                        App.MainForm.CloseScreen(_cfg)

                    End If

                Case DialogResult.No

            End Select

        End With

    End Sub

#End Region

#Region "Save / Delete Functions"

    ''' <summary>
    ''' CurrentRow(False) is checked for Nothing first, so leaving a grid with no current row does
    ''' nothing; validity is tested on CurrentRow(True), as ProductOptionGrid_IsValid does for a new
    ''' row.
    ''' </summary>
    Friend Sub ProductOptionGrid_Leave(sender As Object, e As EventArgs)

        With _cfg.Fields

            ' Leaving the grid on an invalid new row discards that row, so a
            ' half-entered option does not keep the grid invalid.
            If .ProductOptionGrid.CurrentRow(False) IsNot Nothing AndAlso .ProductOptionGrid.CurrentRow(False).IsNewRow AndAlso Not ProductOptionGrid_RowIsValid(.ProductOptionGrid.CurrentRow(True)) Then
                .ProductOptionGrid.DeleteCurrentRow()

            End If
        End With

    End Sub

#End Region

#Region "Helper Functions"

    ''' <summary>
    ''' Sets the ProductOption tab caption, adding the cached option count for an existing product:
    ''' a count of 3 gives "Product Options (3)", a Nothing count gives empty parentheses, and a new
    ''' product shows only "Product Options".
    ''' </summary>
    Friend Sub ApplyTabCount()

        With _cfg.Fields

            If .ProductID IsNot Nothing Then
                .Tabs.SetCaption("ProductOption", "Product Options (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(ZALRONOR.Common.DAL.Silos.Product.Fields.PRODUCTOPTIONCOUNT, True) & ")")
            Else
                .Tabs.SetCaption("ProductOption", "Product Options")
            End If
        End With

    End Sub
#End Region

End Class
End Namespace
