' Drives the purchase order line editor: it responds to control events, loads the dependent pick
' lists, decides which buttons and fields are usable, and runs the save and delete flows. Changing
' the product type or supplier reloads the supplier product list, and changing the supplier
' product reloads the product option list; each list is cached on SCREENDATA before it is bound.
' Edits mark the shared DataBinder dirty and call Main_RefreshControlPermissions, which sets the
' Save, Cancel and Delete buttons from the dirty flag and Main_IsValid, while RefreshState locks
' fields according to the parent order's status flags. All screen state is reached through the one
' Configuration object, and most handlers route failures into SetAbortAndClose with
' MainForm.ScreenCriticalError in their Finally block. After a successful save or delete, PostSave
' or PostDelete runs the total-recalculation procedures for the parent purchase order.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.Interfaces

Imports ZALRONOR.Common.DAL
Imports ZALRONOR.Common.DAL.ADONET
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Silos
Imports ZALRONOR.Common.DAL.Flows
Imports ZALRONOR.Common.DAL.Procs
Imports ZALRONOR.Common.Types
Imports ZALRONOR.Common.Structures
Imports ZALRONOR.Common.Constants
Imports ZALRONOR.Common.Helpers

Namespace PurchaseOrderLine.Editor
''' <summary>
''' Apart from the Configuration reference, the only state kept between calls is the Static
''' prevStateIsDirty local in Main_RefreshControlPermissions, and a Static local in an instance
''' method is held per instance.
''' </summary>
Public Class BusinessLogic
    ''' <summary>
    ''' Every handler reads and writes screen state through this reference (Fields, DataBinder,
    ''' DialogForm, flags). ReadOnly only stops the reference from being replaced; the object it
    ''' points to is changed freely.
    ''' </summary>
    Private ReadOnly _cfg As Configuration 'Reference to Config Object.

    ''' <summary>
    ''' The Configuration must be fully built before any handler runs, because every method
    ''' dereferences _cfg.Fields or _cfg.DataBinder without a null check.
    ''' </summary>
    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' BusinessLogic KeyDown
    ''' </summary>
    Public Sub KeyDown(e As KeyEventArgs)
        With _cfg
            ' F7 and F8 differ only in the Boolean passed to SelectNextControl, so they step focus
            ' in opposite directions from the active control.
            If e.KeyCode = Keys.F7 Then '''' TAB, Shift+TAB
                _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
            ElseIf e.KeyCode = Keys.F8 Then
                _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
            ElseIf e.KeyCode = Keys.F12 Then
                ' F12 only highlights the Save button and saves nothing; an actual keyboard save
                ' goes through the Alt+S branch below.
                _cfg.Fields.MainSaveButton.Highlight()
            ElseIf e.Alt And e.KeyCode = Keys.S Then
                ' The shortcut acts only when the button's combined permission is Enabled, so
                ' Alt+S cannot save while the Save button itself is disabled or read-only.
                If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                    _cfg.Fields.MainSaveButton.Select()
                    ' Nothing is passed for sender and e because MainSaveButton_Click reads
                    ' neither; the call goes through _cfg.BusinessLogic, the same route PostSave
                    ' uses.
                    _cfg.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                End If
            ElseIf e.KeyCode = Keys.F11 Then
                _cfg.Fields.MainCancelButton.Highlight()
            ElseIf e.Alt And e.KeyCode = Keys.C Then
                ' Alt+C follows the same rule as Alt+S: nothing happens unless the Cancel button
                ' is Enabled. The "&Cancel" caption set in Main_RefreshControlPermissions makes C
                ' the button's mnemonic.
                If _cfg.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                    _cfg.Fields.MainCancelButton.Select()
                    ' CancelButton_Click sets the dialog result to Cancel without asking, even
                    ' when the screen is dirty.
                    _cfg.BusinessLogic.CancelButton_Click(Nothing, Nothing)
                End If
            End If
        End With
    End Sub


    ''' <summary>
    ''' Business logic for control ' PurchaseOrderID ' TextChanged event
    ''' </summary>
    ''' <param name="sender">A reference to the instance of the control generating this event</param>
    ''' <param name="e">Event Arguments for the event</param>
    Public Sub PurchaseOrderID_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields

                ' Each status flag is fetched with its own Get call on the parent order, so one
                ' text change with an ID present makes three data-layer reads. With no ID, all
                ' three flags fall back to False.
                If .PurchaseOrderID.HasValue Then
                    ' These flags are read later by GetState through ExactMatch against True. This
                    ' handler neither calls RefreshState nor marks the binder dirty, so the locks
                    ' only change when RefreshState next runs; in this class that happens only
                    ' from SupplierProductIDComboBox_SelectedValueChanged.
                    .IsCancelled = RENNONOR _
                                    .DataLayer _
                                    .PurchaseOrder _
                                    .Get(.PurchaseOrderID) _
                                    .GetSingleValue(Of Boolean)(ZALRONOR.Common.DAL.Silos.PurchaseOrder.Fields.ISCANCELLED)
                Else
                    .IsCancelled = False
                End If

                If .PurchaseOrderID.HasValue Then
                    .IsConfirmed = RENNONOR _
                                    .DataLayer _
                                    .PurchaseOrder _
                                    .Get(.PurchaseOrderID) _
                                    .GetSingleValue(Of Boolean)(ZALRONOR.Common.DAL.Silos.PurchaseOrder.Fields.ISCONFIRMED)
                Else
                    .IsConfirmed = False
                End If

                If .PurchaseOrderID.HasValue Then
                    .IsPending = RENNONOR _
                                    .DataLayer _
                                    .PurchaseOrder _
                                    .Get(.PurchaseOrderID) _
                                    .GetSingleValue(Of Boolean)(ZALRONOR.Common.DAL.Silos.PurchaseOrder.Fields.ISPENDING)
                Else
                    .IsPending = False
                End If

            End With
        Catch dataEx As ScreenDataException
            ' A ScreenDataException carries its own error type, parameter text and user message,
            ' and all of them are passed through unchanged.
            _cfg.SetAbortAndClose(dataEx.ErrorType, dataEx.Message, dataEx.ParameterText, dataEx.UserErrorMessage)
        Catch ex As Exception
            ' Any other exception is recorded as ScreenUnhandledError, with the stack trace passed
            ' in the parameter-text position.
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
        Finally
            ' The flag is checked rather than the catch path, so the critical-error routine also
            ' runs when IsAbortAndClose was already set before this handler started.
            If (_cfg.IsAbortAndClose) Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Business logic for control ' SupplierID ' TextChanged event
    ''' </summary>
    ''' <param name="sender">A reference to the instance of the control generating this event</param>
    ''' <param name="e">Event Arguments for the event</param>
    Public Sub SupplierID_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields

                ' The old supplier product belongs to the previous supplier, so it is cleared
                ' before the list is reloaded or disabled. This also empties the product option
                ' chain, which hangs off this selection.
                .SupplierProductIDComboBox.SelectedValue = Nothing

                ' Both values are required to filter the list. For example, with a product type
                ' chosen and the supplier blank, the combo is disabled and left empty.
                If .ProductTypeIDComboBox.SelectedValue.HasValue And .SupplierID.HasValue Then
                    .SupplierProductIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

                    ' The first argument is True for a new line (no PurchaseOrderLineID yet) and
                    ' False when editing a saved line. The result is kept in SCREENDATA so the
                    ' bound data outlives this call.
                    SCREENDATA.SupplierProductIDComboBox_CACHEITEM = _
                        RENNONOR _
                        .DataLayer _
                        .SupplierProduct_SimpleList _
                        .Get(Not .PurchaseOrderLineID.HasValue, _
                             .ProductTypeIDComboBox.SelectedValue, _
                             .SupplierID)

                    ' A failed load is turned into a ScreenDataException built from the cache
                    ' item, so the Catch below aborts the screen with the data layer's own error
                    ' details.
                    If (Not SCREENDATA.SupplierProductIDComboBox_CACHEITEM.Success) Then
                        Throw New ScreenDataException(SCREENDATA.SupplierProductIDComboBox_CACHEITEM)
                    End If

                    ' Event suppression is switched on only for the Initialize call and switched
                    ' off straight after, so the combo's repopulation runs with
                    ' WFSV.IsSuppressEvents set.
                    WFSV.IsSuppressEvents = True
                    ' The list is bound with SUPPLIERPRODUCTID as the selectable value and
                    ' SUPPLIERPRODUCTNAME as the display text; GetState later reads
                    ' HASPRODUCTOPTION from the selected row of this same data.
                    .SupplierProductIDComboBox.Initialize(SCREENDATA.SupplierProductIDComboBox_CACHEITEM.Data, _
                                                                     SupplierProduct_SimpleList.Fields.SUPPLIERPRODUCTID, _
                                                                     SupplierProduct_SimpleList.Fields.SUPPLIERPRODUCTNAME)
                    WFSV.IsSuppressEvents = False
                Else
                    ' This sets the dependency layer of the combo's permissions, one of the three
                    ' layers this class writes, the others being modal (buttons) and state
                    ' (RefreshState).
                    .SupplierProductIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Disabled
                End If

            End With
        Catch dataEx As ScreenDataException
            _cfg.SetAbortAndClose(dataEx.ErrorType, dataEx.Message, dataEx.ParameterText, dataEx.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
        Finally
            If (_cfg.IsAbortAndClose) Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Business logic for control ' BatchPriceTextBox ' TextChanged event
    ''' </summary>
    ''' <param name="sender">A reference to the instance of the control generating this event</param>
    ''' <param name="e">Event Arguments for the event</param>
    Public Sub BatchPriceTextBox_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields

                ' A price edit dirties the screen so that Save can become available. The
                ' UserInteractionType argument is not read by Main_RefreshControlPermissions.
                _cfg.DataBinder.IsDirty = True
                Me.Main_RefreshControlPermissions(UserInteractionType.None)

            End With
        Catch dataEx As ScreenDataException
            _cfg.SetAbortAndClose(dataEx.ErrorType, dataEx.Message, dataEx.ParameterText, dataEx.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
        Finally
            If (_cfg.IsAbortAndClose) Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Business logic for control ' BatchQtyTextBox ' TextChanged event
    ''' </summary>
    ''' <param name="sender">A reference to the instance of the control generating this event</param>
    ''' <param name="e">Event Arguments for the event</param>
    Public Sub BatchQtyTextBox_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields

                ' A quantity edit follows the same dirty-then-refresh sequence as the price box,
                ' so Save re-evaluates Main_IsValid on every keystroke.
                _cfg.DataBinder.IsDirty = True
                Me.Main_RefreshControlPermissions(UserInteractionType.None)

            End With
        Catch dataEx As ScreenDataException
            _cfg.SetAbortAndClose(dataEx.ErrorType, dataEx.Message, dataEx.ParameterText, dataEx.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
        Finally
            If (_cfg.IsAbortAndClose) Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Business logic for control ' ProductTypeIDComboBox ' SelectedValueChanged event
    ''' </summary>
    ''' <param name="sender">A reference to the instance of the control generating this event</param>
    ''' <param name="e">Event Arguments for the event</param>
    Public Sub ProductTypeIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields

                ' This repeats the supplier-driven reload, with the same clearing, filtering and
                ' caching, but is triggered by the product type instead.
                .SupplierProductIDComboBox.SelectedValue = Nothing

                If .ProductTypeIDComboBox.SelectedValue.HasValue And .SupplierID.HasValue Then
                    .SupplierProductIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

                    SCREENDATA.SupplierProductIDComboBox_CACHEITEM = _
                        RENNONOR _
                        .DataLayer _
                        .SupplierProduct_SimpleList _
                        .Get(Not .PurchaseOrderLineID.HasValue, _
                             .ProductTypeIDComboBox.SelectedValue, _
                             .SupplierID)

                    If (Not SCREENDATA.SupplierProductIDComboBox_CACHEITEM.Success) Then
                        Throw New ScreenDataException(SCREENDATA.SupplierProductIDComboBox_CACHEITEM)
                    End If

                    WFSV.IsSuppressEvents = True
                    .SupplierProductIDComboBox.Initialize(SCREENDATA.SupplierProductIDComboBox_CACHEITEM.Data, _
                                                                     SupplierProduct_SimpleList.Fields.SUPPLIERPRODUCTID, _
                                                                     SupplierProduct_SimpleList.Fields.SUPPLIERPRODUCTNAME)
                    WFSV.IsSuppressEvents = False
                Else
                    .SupplierProductIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Disabled
                End If

                ' Unlike SupplierID_TextChanged, a product type change is a user edit, so the
                ' binder is marked dirty once the dependent list has been rebuilt.
                _cfg.DataBinder.IsDirty = True
                Me.Main_RefreshControlPermissions(UserInteractionType.None)

            End With
        Catch dataEx As ScreenDataException
            _cfg.SetAbortAndClose(dataEx.ErrorType, dataEx.Message, dataEx.ParameterText, dataEx.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
        Finally
            If (_cfg.IsAbortAndClose) Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Business logic for control ' SupplierProductIDComboBox ' SelectedValueChanged event
    ''' </summary>
    ''' <param name="sender">A reference to the instance of the control generating this event</param>
    ''' <param name="e">Event Arguments for the event</param>
    Public Sub SupplierProductIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields

                ' The options belong to the previous supplier product, so the selection is cleared
                ' before the list is replaced or disabled.
                .ProductOptionIDComboBox.SelectedValue = Nothing

                ' Options are filtered only by the chosen supplier product. The second and third
                ' arguments are passed as Nothing, and the first follows the same new-line test as
                ' the supplier product load.
                If .SupplierProductIDComboBox.SelectedValue.HasValue Then
                    .ProductOptionIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

                    SCREENDATA.ProductOptionIDComboBox_CACHEITEM = _
                        RENNONOR _
                        .DataLayer _
                        .ProductOption _
                        .Get(Not .PurchaseOrderLineID.HasValue,
                             Nothing,
                             Nothing,
                             .SupplierProductIDComboBox.SelectedValue)

                    ' A failed option load aborts the screen in the same way as a failed supplier
                    ' product load.
                    If (Not SCREENDATA.ProductOptionIDComboBox_CACHEITEM.Success) Then
                        Throw New ScreenDataException(SCREENDATA.ProductOptionIDComboBox_CACHEITEM)
                    End If

                    WFSV.IsSuppressEvents = True
                    .ProductOptionIDComboBox.Initialize(SCREENDATA.ProductOptionIDComboBox_CACHEITEM.Data, _
                                                                     ZALRONOR.Common.DAL.Silos.ProductOption.Fields.PRODUCTOPTIONID, _
                                                                     ZALRONOR.Common.DAL.Silos.ProductOption.Fields.PRODUCTOPTIONNAME)
                    WFSV.IsSuppressEvents = False
                Else
                    .ProductOptionIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Disabled
                End If

                ' Whichever way the checks go, the product option ends up cleared here, on top of
                ' the clearing at the start of the handler.
                If Not .SupplierProductIDComboBox.SelectedValue.HasValue Then
                    .ProductOptionIDComboBox.SelectedValue = Nothing
                End If

                If (.SupplierProductIDComboBox.SelectedValue.HasValue) Then
                    .ProductOptionIDComboBox.SelectedValue = Nothing
                End If

                ' The order matters here. Dirty is set first so Save can be considered, button
                ' permissions then use Main_IsValid (which needs a supplier product), and
                ' RefreshState last re-reads the new row's HASPRODUCTOPTION.
                _cfg.DataBinder.IsDirty = True
                Me.Main_RefreshControlPermissions(UserInteractionType.None)
                ' For example, picking a supplier product whose HASPRODUCTOPTION is False makes
                ' HasNoProductOption True, so the option combo becomes read-only.
                Me.RefreshState()

                ' The custom hook's result is stored on the Configuration. A user error message is
                ' only shown and does not abort the handler or the screen.
                _cfg.CustomMethodResult = _cfg.CustomMethods.UpdateControls(sender, e)
                If _cfg.CustomMethodResult.HasUserErrorMessage Then
                    MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserErrorMessage)
                End If

            End With
        Catch dataEx As ScreenDataException
            _cfg.SetAbortAndClose(dataEx.ErrorType, dataEx.Message, dataEx.ParameterText, dataEx.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
        Finally
            If (_cfg.IsAbortAndClose) Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Business logic for control ' ProductOptionIDComboBox ' SelectedValueChanged event
    ''' </summary>
    ''' <param name="sender">A reference to the instance of the control generating this event</param>
    ''' <param name="e">Event Arguments for the event</param>
    Public Sub ProductOptionIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields

                ' An option change has no dependants, so it only dirties the screen and refreshes
                ' the buttons.
                _cfg.DataBinder.IsDirty = True
                Me.Main_RefreshControlPermissions(UserInteractionType.None)

            End With
        Catch dataEx As ScreenDataException
            _cfg.SetAbortAndClose(dataEx.ErrorType, dataEx.Message, dataEx.ParameterText, dataEx.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
        Finally
            If (_cfg.IsAbortAndClose) Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Business logic for control ' BatchPriceTextBox ' Validated event
    ''' </summary>
    ''' <param name="sender">A reference to the instance of the control generating this event</param>
    ''' <param name="e">Event Arguments for the event</param>
    Public Sub BatchPriceTextBox_Validated(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields

                ' This runs when focus leaves the box, and only if the text differs from the
                ' remembered previous text. ResetPrevText then makes the current text the new
                ' baseline, so leaving again without editing skips the hook.
                If .BatchPriceTextBox.HasTextChanged Then
                    _cfg.CustomMethodResult = _cfg.CustomMethods.UpdateControls(sender, e)
                    If _cfg.CustomMethodResult.HasUserErrorMessage Then
                        MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserErrorMessage)
                    End If
                    .BatchPriceTextBox.ResetPrevText()
                End If

            End With
        Catch dataEx As ScreenDataException
            _cfg.SetAbortAndClose(dataEx.ErrorType, dataEx.Message, dataEx.ParameterText, dataEx.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
        Finally
            If (_cfg.IsAbortAndClose) Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Business logic for control ' BatchQtyTextBox ' Validated event
    ''' </summary>
    ''' <param name="sender">A reference to the instance of the control generating this event</param>
    ''' <param name="e">Event Arguments for the event</param>
    Public Sub BatchQtyTextBox_Validated(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields

                ' This follows the same changed-text gate as the price box, so UpdateControls runs
                ' once per actual quantity edit rather than on every exit from the box.
                If .BatchQtyTextBox.HasTextChanged Then
                    _cfg.CustomMethodResult = _cfg.CustomMethods.UpdateControls(sender, e)
                    If _cfg.CustomMethodResult.HasUserErrorMessage Then
                        MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserErrorMessage)
                    End If
                    .BatchQtyTextBox.ResetPrevText()
                End If

            End With
        Catch dataEx As ScreenDataException
            _cfg.SetAbortAndClose(dataEx.ErrorType, dataEx.Message, dataEx.ParameterText, dataEx.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
        Finally
            If (_cfg.IsAbortAndClose) Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' RefreshControlPermissions
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)
        ' Because this constant is True, isValid is simply the result of Main_IsValid.
        Const IgnoreIsValid As Boolean = True
        ' Starts as False and keeps the dirty flag seen on the previous call for this instance, so
        ' the block below can spot a change in dirtiness.
        Static prevStateIsDirty As Boolean

        Dim editModePermission As PermissionType
        Dim notEditModePermission As PermissionType
        Dim isDirty As Boolean
        Dim isValid As Boolean

        With _cfg.Fields

            '''' Set flags to determine state of screen ''''
            isDirty = _cfg.DataBinder.IsDirty
            isValid = IgnoreIsValid And Me.Main_IsValid()

            ' The edit and non-edit permission pair is worked out only when dirtiness has flipped
            ' since the last call; otherwise both locals keep their default value.
            If (Not isDirty = prevStateIsDirty) Then
                prevStateIsDirty = isDirty

                If (isDirty) Then
                    editModePermission = PermissionType.ReadOnly
                    notEditModePermission = PermissionType.Disabled
                Else
                    editModePermission = PermissionType.Enabled
                    notEditModePermission = PermissionType.Enabled
                End If
            End If

            ' A clean screen never offers Save. A dirty one offers it only when valid; for
            ' example, a dirty screen with an empty quantity box leaves Save disabled but renames
            ' Cancel to "&Cancel".
            If Not isDirty Then
                '''' Control State CANCEL, SAVE, DELETE ''''
                '''' Set up the Cancel Button to prevent any changes submitted. ''''
                .MainSaveButton.ControlPermissions.ModalPermissionType =
                    PermissionType.Disabled
                .MainCancelButton.ResetCaption() 'no changes in screen data-reset caption to default value
            Else
                If isValid Then
                    .MainSaveButton.ControlPermissions.ModalPermissionType =
                        PermissionType.Enabled

                Else 'NOT Is_Valid()
                    .MainSaveButton.ControlPermissions.ModalPermissionType =
                        PermissionType.Disabled
                End If
                .MainCancelButton.Caption = "&Cancel" 'changes exist in screen data-set caption to 'Cancel'
            End If
            ' Cancel is enabled in every state, so the user can always leave the dialog.
            .MainCancelButton.ControlPermissions.ModalPermissionType =
                PermissionType.Enabled
            ' Delete needs a saved line, so a new line with no PurchaseOrderLineID cannot be
            ' deleted.
            If .PurchaseOrderLineID.HasValue Then
                .MainDeleteButton.ControlPermissions.ModalPermissionType =
                        PermissionType.Enabled
            Else
                .MainDeleteButton.ControlPermissions.ModalPermissionType =
                        PermissionType.Disabled
            End If

        End With
    End Sub


    ''' <summary>
    ''' Is Valid.
    ''' </summary>
    Public Function Main_IsValid() As Boolean

        With _cfg.Fields

            ' The checks run in sequence and the first missing value returns False. No product
            ' option is required and the product type is not checked directly, so a line with
            ' batch size, parent order, price, quantity and supplier product counts as valid.
            If Not .BatchSize.HasValue Then
                Return False
            End If

            If Not .PurchaseOrderID.HasValue Then
                Return False
            End If

            If .BatchPriceTextBox.Value Is Nothing Then
                Return False
            End If

            If .BatchQtyTextBox.Value Is Nothing Then
                Return False
            End If

            If Not .SupplierProductIDComboBox.SelectedValue.HasValue Then
                Return False
            End If

            Return True
        End With
    End Function

    '''<summary>
    ''' Gets a new State object. Function injection implemented in this class
    ''' as state is screen-dependent.
    ''' Use for screen-specific overrides.
    ''' </summary>
    Protected Function [GetState]() As State
        With _cfg.Fields
            ' The first two arguments are opposites (new line and existing line). The third is
            ' True when no supplier product is chosen or the chosen row's HASPRODUCTOPTION is not
            ' True; OrElse means SelectedDataRow is read only when a value is selected. The last
            ' three come from the flags loaded in PurchaseOrderID_TextChanged.
            Return New State(
                Not .PurchaseOrderLineID.HasValue,
                .PurchaseOrderLineID.HasValue,
                Not .SupplierProductIDComboBox.SelectedValue.HasValue OrElse
                    Not ExactMatch(.SupplierProductIDComboBox.SelectedDataRow.Field(Of Boolean)(SupplierProduct_SimpleList.Fields.HASPRODUCTOPTION), True),
                ExactMatch(.IsCancelled, True),
                ExactMatch(.IsConfirmed, True),
                ExactMatch(.IsPending, True)
                )

        End With
    End Function

    ''' <summary>
    ''' Refresh Screen State;  Gets a State instance and evaluates
    ''' precedences; Affects local field CurrentState which is then
    ''' used to get a Permission State (ie, PermissionsByState).
    ''' </summary>
    Public Sub RefreshState()
        Try
            With _cfg.Fields

                '''' Get Current State; physically, calls Me.GetState() ''''
                Dim state As State = Me.GetState()

                '''' Reset the state for all Controls ''''
                .MainSaveButton.ControlPermissions.ResetState()
                ' Every control's state layer is cleared first so that locks from an earlier state
                ' do not linger; only the rules below can lock them again.
                .MainDeleteButton.ControlPermissions.ResetState()
                .BatchPriceTextBox.ControlPermissions.ResetState()
                .BatchQtyTextBox.ControlPermissions.ResetState()
                .ProductTypeIDComboBox.ControlPermissions.ResetState()
                .SupplierProductIDComboBox.ControlPermissions.ResetState()
                .ProductOptionIDComboBox.ControlPermissions.ResetState()

                '''' Modify Security State Based on other field values ''''
                If state.IsCancelled Then .BatchPriceTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                ' The rules only ever set ReadOnly and never unlock, so the order among them does
                ' not matter and any single matching condition is enough. For example, editing a
                ' saved line on a confirmed order locks product type and supplier product through
                ' Edit, and price, quantity, option, Save and Delete through IsConfirmed.
                If state.IsConfirmed Then .BatchPriceTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                If state.IsPending Then .BatchPriceTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                If state.IsCancelled Then .BatchQtyTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                If state.IsConfirmed Then .BatchQtyTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                If state.IsPending Then .BatchQtyTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                If state.HasNoProductOption Then .ProductOptionIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                If state.IsCancelled Then .ProductOptionIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                If state.IsConfirmed Then .ProductOptionIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                If state.IsPending Then .ProductOptionIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                ' Once a line exists, its product type and supplier product are fixed while price,
                ' quantity and option stay editable on an order that is not cancelled, confirmed
                ' or pending.
                If state.Edit Then .ProductTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                If state.IsCancelled Then .ProductTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                If state.IsConfirmed Then .ProductTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                If state.IsPending Then .ProductTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                If state.Edit Then .SupplierProductIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                If state.IsCancelled Then .SupplierProductIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                If state.IsConfirmed Then .SupplierProductIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                If state.IsPending Then .SupplierProductIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                ' In a single-line If, the statement after the colon is also part of the Then, so
                ' Save and Delete are both locked only when the condition holds.
                If state.IsCancelled Then .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly : .MainDeleteButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                If state.IsConfirmed Then .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly : .MainDeleteButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                If state.IsPending Then .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly : .MainDeleteButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                ' The state layer is applied only after every rule has run, so each control
                ' changes once to its combined permission instead of flickering through
                ' intermediate ones.
                .BatchPriceTextBox.ControlPermissions.ApplyPermissionType()
                .BatchQtyTextBox.ControlPermissions.ApplyPermissionType()
                .ProductTypeIDComboBox.ControlPermissions.ApplyPermissionType()
                .SupplierProductIDComboBox.ControlPermissions.ApplyPermissionType()
                .ProductOptionIDComboBox.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
                .MainDeleteButton.ControlPermissions.ApplyPermissionType()

            End With
        Catch dataEx As ScreenDataException
            _cfg.SetAbortAndClose(dataEx.ErrorType, dataEx.Message, dataEx.ParameterText, dataEx.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
        Finally
            If (_cfg.IsAbortAndClose) Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Business logic for Button click event handler.
    ''' </summary>
    Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
        ' AllowMultiSave is a True constant, so each "savedOK And AllowMultiSave" test below comes
        ' down to savedOK alone.
        Const IgnoreIsValid As Boolean = True
        Const AllowMultiSave As Boolean = True
        Dim savedOK As Boolean = True
        Dim saved As Boolean = True
        Dim callBusinessLogicPostSave As Boolean = False

        With _cfg.Fields

            ' This guard repeats the button's own permission check, because the method can also be
            ' reached through the Alt+S shortcut.
            If .MainSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.Enabled Then
                Return
            End If

            ' A False from the pre-save step ends the save quietly; no message is shown here and
            ' nothing is written.
            If Not _cfg.DataBinder.Main_PreSave() Then
                Return
            End If

            savedOK = _cfg.DataBinder.Main_Save()

            If savedOK Then
                callBusinessLogicPostSave = True
            End If

            '''' Close on save/save[ ]/save, reset on save/save[]/save ''''
            If savedOK And AllowMultiSave Then
                If _cfg.IsCloseOnSave Then
                    _cfg.DialogForm.DialogResult = DialogResult.OK
                ElseIf Not _cfg.IsResetOnSave Then
                    _cfg.IsInitialised = False
                    ' The line ID is copied into the spawn parameters before Refresh, so the
                    ' reload is driven by this line's ID.
                    _cfg.SpawnParameters.PurchaseOrderLineID = .PurchaseOrderLineID
                    _cfg.Refresh()
                End If
            End If

            ' PostSave runs after any close or reload step; in the reload case it reads
            ' Fields.PurchaseOrderID after Refresh has already run.
            If callBusinessLogicPostSave Then
                _cfg.BusinessLogic.PostSave()
            End If

            If savedOK And AllowMultiSave Then
                ' For reset-on-save, the screen is reinitialised only after the totals have been
                ' recalculated, so the refresh happens once PostSave is done.
                If _cfg.IsResetOnSave Then
                    _cfg.IsInitialised = False
                    _cfg.Refresh()
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Business logic for Button click event handler.
    ''' </summary>
    Public Sub CancelButton_Click(sender As Object, e As EventArgs)
        With _cfg.Fields
            ' The dialog result is set straight away, with no dirty check or confirmation, so
            ' unsaved edits are discarded.
            _cfg.DialogForm.DialogResult = DialogResult.Cancel

        End With
    End Sub

    ''' <summary>
    ''' Business logic for Button click event handler.
    ''' </summary>
    Public Sub DeleteButton_Click(sender As Object, e As EventArgs)
        With _cfg.Fields
            ' Only an explicit Yes continues; any other answer leaves the record and the screen
            ' untouched.
            If MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all " _
                & "associated data?") = System.Windows.Forms.DialogResult.Yes Then

                Dim DeleteOK As Boolean = False
                DeleteOK = _cfg.DataBinder.Delete()

                ' The OK result is set before the totals are recalculated, so PostDelete still
                ' runs, and its Boolean result is not used here.
                If DeleteOK Then
                    _cfg.DialogForm.DialogResult = DialogResult.OK
                End If
                If DeleteOK Then
                    _cfg.BusinessLogic.PostDelete()
                End If
            End If

        End With
    End Sub

    '''<summary>
    ''' Business logic for actions following Delete
    ''' </summary>
    Friend Function PostDelete() As Boolean
        With _cfg.Fields
            Dim procResult As ProcResult
            Dim ok As Boolean

            ' The recalculation needs the parent order's ID, so without one the user is told and
            ' no procedure runs.
            If Not .PurchaseOrderID.HasValue Then
                MessageBoxHelper.ShowOK("Post Delete Field PurchaseOrderID is NULL")
                Return False
            End If

            ok = True

            ' The line totals for the parent order are recalculated once the line is gone. A
            ' failure is logged only when it is not a validation failure, but its user message is
            ' shown either way.
            procResult = RENNONOR.DataLayer.PurchaseOrderLine_CalcTotals.Execute(.PurchaseOrderID)
            If Not procResult.Success Then
                ok = False
                If procResult.IsNotValidation Then
                    MainForm.LogScreenProcResultError(procResult)
                End If
                MessageBoxHelper.ShowOK(procResult.UserErrorMessage)
            End If

            Return ok
        End With
    End Function


    '''<summary>
    ''' Business logic for actions following Save
    ''' </summary>
    Friend Function PostSave() As Boolean
        With _cfg.Fields
            Dim procResult As ProcResult
            Dim ok As Boolean

            ok = True

            ' Two procedures run in sequence, line totals first and then order totals, and the
            ' second runs even if the first failed. For example, a validation failure in the first
            ' shows its message without logging, still runs the order totals, and returns False.
            procResult = RENNONOR.DataLayer.PurchaseOrderLine_CalcTotals.Execute(.PurchaseOrderID)
            If Not procResult.Success Then
                ok = False
                If procResult.IsNotValidation Then
                    MainForm.LogScreenProcResultError(procResult)
                End If
                MessageBoxHelper.ShowOK(procResult.UserErrorMessage)
            End If
            ' The order-level totals are recalculated after the line totals, so they are computed
            ' from the freshly recalculated line figures.
            procResult = RENNONOR.DataLayer.PurchaseOrder_CalcTotals.Execute(.PurchaseOrderID)
            If Not procResult.Success Then
                ok = False
                If procResult.IsNotValidation Then
                    MainForm.LogScreenProcResultError(procResult)
                End If
                MessageBoxHelper.ShowOK(procResult.UserErrorMessage)
            End If
            ' The result is True only when both procedures succeeded; MainSaveButton_Click does
            ' not use it.
            Return ok
        End With
    End Function

End Class
End Namespace
