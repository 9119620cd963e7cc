Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Security
Imports ZALRONOR.Common.DAL
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.DAL.Silos
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Screens
Imports ZALRONOR.Common.Structures


Namespace Location.Editor

''' <summary>
''' This holds the event handlers, validation, permission refresh and save/cancel logic for the
''' location editor. All of it works through the shared Configuration.
''' </summary>
Public Class BusinessLogic

#Region " Fields "

     Private ReadOnly _cfg As Configuration

     ''' <summary>
     ''' This starts False, so the first refresh with dirty data counts as a change of state.
     ''' </summary>
     Private _lastIsDirty As Boolean ' Last DataBinder IsDirty state

#End Region

#Region " Constructors "

    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

#End Region

#Region  "Screen Properties"

    ''' <summary>
    ''' Any dialog result other than Cancel is treated as accepted and copies the returned
    ''' AddressID.
    ''' </summary>
    Public Sub MAIN_EDITADDRESSBUTTON_Click(sender As System.Object, e As System.EventArgs)

        ' Get a reference to the fields object
        With _cfg.Fields

            ' Call the child screen
            Dim result = App.MainForm.OpenDialog( _
             GetType(ZALRONOR.Main.Screens.Address.Editor.Configuration), _
              New ZALRONOR.Main.Screens.Address.Editor.SpawnParameters() With {.AddressID = _cfg.Fields.AddressID})

            ' Get a reference to the child screen fields
            Dim addressFields = CType(result.Fields, ZALRONOR.Main.Screens.Address.Editor.Fields)

            ' Handle the result
            If Not result.Result = System.Windows.Forms.DialogResult.Cancel Then

                'Copy the values
                .AddressID = addressFields.AddressID

                'now reload all of the other fields
                _cfg.BusinessLogic.AddressID_TextChanged(sender, e)

                'tell the databinder the data is dirty and refresh control permissions
                _cfg.DataBinder.IsDirty = True
                ' The address was edited in the child dialog, not in a bound control, so dirtiness
                ' and permissions are set by hand here.
                _cfg.BusinessLogic.Main_RefreshControlPermissions(UserInteractionType.LostFocus)

            End If

        End With

    End Sub

    ''' <summary>
    ''' This opens the stored PostcodeUrl. RefreshState disables the button when there is no
    ''' postcode, and it is also disabled while there are unsaved changes.
    ''' </summary>
    Public Sub Main_ExtPostcodeMapButton_Click(sender As System.Object, e As System.EventArgs)

        'Get screen fields object
        With _cfg.Fields

            'Launch URL stored in the postcode URL field
            MainFormHelpers.ViewItem(.PostcodeUrl)

        End With

    End Sub

    Public Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)

        With _cfg

            ' Check for short cut keys (F7 = Next control, F8 - Previous, F12 - Save, Alt + S - Save, F11 - Cancel, Alt + C - Cancel)
            If e.KeyCode = Keys.F7 Then
                ' F7 passes False and F8 passes True, and each returns before the other keys are
                ' checked.
                _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                Exit Sub
            Else
                If e.KeyCode = Keys.F8 Then
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                    Exit Sub
                Else

                    If e.KeyCode = Keys.F12 Then
                        ' F12 only highlights Save. The save itself runs through Alt+S.
                        _cfg.Fields.MainSaveButton.Highlight()
                        Exit Sub
                    Else
                        ' Comparison binds tighter than And, so this reads as Alt combined with
                        ' (KeyCode = S).
                        If e.Alt And e.KeyCode = Keys.S Then
                            ' The save runs only when the Save button is currently enabled, which
                            ' requires dirty and valid data.
                            If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                                .Fields.MainSaveButton.Select()
                                .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                            End If
                            Exit Sub
                        Else
                            If e.KeyCode = Keys.F11 Then
                                _cfg.Fields.MainCancelButton.Highlight()
                                Exit Sub
                            Else
                                If e.Alt And e.KeyCode = Keys.C Then
                                    ' Cancel is always enabled by Main_RefreshControlPermissions,
                                    ' so Alt+C normally always cancels.
                                    If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                                        .Fields.MainCancelButton.Select()
                                        .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                                    End If
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                End If
            End If

        End With

    End Sub

    ''' <summary>
    ''' Each address box is read from the cache separately, which means six lookups when an
    ''' AddressID is set. When there is no AddressID, all six boxes are cleared.
    ''' </summary>
    Public Sub AddressID_TextChanged(sender As System.Object, e As System.EventArgs)

        '====================================================================================
        ' TextChanged Event Handler
        '------------------------------------------------------------------------------------
        ' This event handler does not manipulate the focused control and therefore it 
        ' IS invoked programatically as a result of the TextChanged events on the main 
        ' Editor screen
        '------------------------------------------------------------------------------------
        ' Handles the TextChanged event for the following fields:
        ' AddressID
        '====================================================================================

        Try

            ' Get a reference to the fields object
            With _cfg.Fields

                'Copy the value from the MAIN screen to the relevant EDITOR screen fields
                If .AddressID.HasValue Then
                    'Get from the cache
                    .Address1TextBox.Value = RENNONOR.DataLayer.Address.Get(.AddressID).GetSingleValue(Of String)(Silos.Address.Fields.ADDRESS1, True)
                Else
                    ' With no address every derived box is set to Nothing, which also leaves the
                    ' postcode empty and disables the map button on the next RefreshState.
                    .Address1TextBox.Value = Nothing
                End If

                'Copy the value from the MAIN screen to the relevant EDITOR screen fields
                If .AddressID.HasValue Then
                    'Get from the cache
                    .Address2TextBox.Value = RENNONOR.DataLayer.Address.Get(.AddressID).GetSingleValue(Of String)(Silos.Address.Fields.ADDRESS2, True)
                Else
                    .Address2TextBox.Value = Nothing
                End If

                'Copy the value from the MAIN screen to the relevant EDITOR screen fields
                If .AddressID.HasValue Then
                    'Get from the cache
                    .Address3TextBox.Value = RENNONOR.DataLayer.Address.Get(.AddressID).GetSingleValue(Of String)(Silos.Address.Fields.ADDRESS3, True)
                Else
                    .Address3TextBox.Value = Nothing
                End If

                'Copy the value from the MAIN screen to the relevant EDITOR screen fields
                If .AddressID.HasValue Then
                    'Get from the cache
                    .CountyTextBox.Value = RENNONOR.DataLayer.Address.Get(.AddressID).GetSingleValue(Of String)(Silos.Address.Fields.COUNTY, True)
                Else
                    .CountyTextBox.Value = Nothing
                End If

                'Copy the value from the MAIN screen to the relevant EDITOR screen fields
                If .AddressID.HasValue Then
                    'Get from the cache
                    .PostcodeTextBox.Value = RENNONOR.DataLayer.Address.Get(.AddressID).GetSingleValue(Of String)(Silos.Address.Fields.POSTCODE, True)
                Else
                    .PostcodeTextBox.Value = Nothing
                End If

                'Copy the value from the MAIN screen to the relevant EDITOR screen fields
                If .AddressID.HasValue Then
                    'Get from the cache
                    .TownTextBox.Value = RENNONOR.DataLayer.Address.Get(.AddressID).GetSingleValue(Of String)(Silos.Address.Fields.TOWN, True)
                Else
                    .TownTextBox.Value = Nothing
                End If

            End With

            ' Catch any specific screen data exceptions and then handle appropriately.
        Catch ex As ZALRONOR.Common.Structures.ScreenDataException
            ' Recording the abort here makes the Finally block below report the critical error.
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            ' Catch any unhandled screen exceptions and then handle appropriately.
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)

        Finally
            ' Handle severe error if necessary (does nothing if no error has occured).
            ' An error will be displayed.
            If _cfg.IsAbortAndClose = True Then
                ' (The stacktrace typename is omitted with the third parameter).
                'callstack,0,functionname
                MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Location\Location.Editor\BusinessLogic.vb", "AddressID_TextChanged")
            End If
        End Try

    End Sub

    Public Sub LocationID_TextChanged(sender As System.Object, e As System.EventArgs)

        '====================================================================================
        ' TextChanged Event Handler
        '------------------------------------------------------------------------------------
        ' This event handler does not manipulate the focused control and therefore it 
        ' IS invoked programatically as a result of the TextChanged events on the main 
        ' Editor screen
        '------------------------------------------------------------------------------------
        ' Handles the TextChanged event for the following fields:
        ' LocationID
        '====================================================================================

        Try

            ' Get a reference to the fields object
            With _cfg.Fields


                ' The selection is cleared before the list is reloaded, so a stock location from a
                ' previous LocationID is never kept. When there is no LocationID the box stays
                ' empty and is hidden.
                .DefaultStockLocationIDComboBox.SelectedValue = Nothing

                '*** Set DefaultStockLocationID LOV cache filter
                If .LocationID.HasValue Then
                    .DefaultStockLocationIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                    ' Inside this branch LocationID always has a value, so the first argument is
                    ' always False here and the list is filtered to this location's stock
                    ' locations.
                    SCREENDATA.DefaultStockLocationIDComboBox_CACHEITEM = RENNONOR.DataLayer.StockLocation.Get(Not (.LocationID.HasValue), .LocationID)
                    If Not SCREENDATA.DefaultStockLocationIDComboBox_CACHEITEM.Success _
                    Then Throw New ScreenDataException(SCREENDATA.DefaultStockLocationIDComboBox_CACHEITEM, False)
                    ' Events are suppressed while the list is loaded so that filling the combo box
                    ' does not run DefaultStockLocationIDComboBox_SelectedValueChanged and mark
                    ' the record dirty.
                    WFSV.IsSuppressEvents = True 'Otherwise HandleChange will fire
                    .DefaultStockLocationIDComboBox.Initialize(SCREENDATA.DefaultStockLocationIDComboBox_CACHEITEM.Data, Silos.StockLocation.Fields.STOCKLOCATIONID, Silos.StockLocation.Fields.STOCKLOCATIONNAME)
                    WFSV.IsSuppressEvents = False 'Otherwise HandleChange will fire
                Else
                    .DefaultStockLocationIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Hidden
                End If


            End With

            ' Catch any specific screen data exceptions and then handle appropriately.
        Catch ex As ZALRONOR.Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            ' Catch any unhandled screen exceptions and then handle appropriately.
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)

        Finally
            ' Handle severe error if necessary (does nothing if no error has occured).
            ' An error will be displayed.
            If _cfg.IsAbortAndClose = True Then
                ' (The stacktrace typename is omitted with the third parameter).
                'callstack,0,functionname
                MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Location\Location.Editor\BusinessLogic.vb", "LocationID_TextChanged")
            End If
        End Try

    End Sub

    Public Sub IsActiveCheckBox_ToggleStateChanged(sender As System.Object, e As System.EventArgs)

        '====================================================================================
        ' ToggleStateChanged Event Handler
        '------------------------------------------------------------------------------------
        ' Handles the ToggleStateChanged event for the following fields:
        ' IsActive
        '====================================================================================

        Try

            ' Get a reference to the fields object
            With _cfg.Fields

                'Set Is Dirty (this NOOPs during 'UpdateFields' and 'InsertFields' so the DB is not polluted when loading datasets)
                _cfg.DataBinder.IsDirty = True

                ' Every edit handler follows the same order: mark dirty first, then refresh
                ' permissions, so Save and Cancel see the new state.
                Main_RefreshControlPermissions(UserInteractionType.LostFocus)

            End With

            ' Catch any specific screen data exceptions and then handle appropriately.
        Catch ex As ZALRONOR.Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            ' Catch any unhandled screen exceptions and then handle appropriately.
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)

        Finally
            ' Handle severe error if necessary (does nothing if no error has occured).
            ' An error will be displayed.
            If _cfg.IsAbortAndClose = True Then
                ' (The stacktrace typename is omitted with the third parameter).
                'callstack,0,functionname
                MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Location\Location.Editor\BusinessLogic.vb", "IsActiveCheckBox_ToggleStateChanged")
            End If
        End Try

    End Sub

    Public Sub LocationNameTextBox_TextChanged(sender As System.Object, e As System.EventArgs)

        '====================================================================================
        ' TextChanged Event Handler
        '------------------------------------------------------------------------------------
        ' Handles the TextChanged event for the following fields:
        ' LocationName
        '====================================================================================

        Try

            ' Get a reference to the fields object
            With _cfg.Fields

                'Set Is Dirty (this NOOPs during 'UpdateFields' and 'InsertFields' so the DB is not polluted when loading datasets)
                _cfg.DataBinder.IsDirty = True

                Main_RefreshControlPermissions(UserInteractionType.LostFocus)

            End With

            ' Catch any specific screen data exceptions and then handle appropriately.
        Catch ex As ZALRONOR.Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            ' Catch any unhandled screen exceptions and then handle appropriately.
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)

        Finally
            ' Handle severe error if necessary (does nothing if no error has occured).
            ' An error will be displayed.
            If _cfg.IsAbortAndClose = True Then
                ' (The stacktrace typename is omitted with the third parameter).
                'callstack,0,functionname
                MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Location\Location.Editor\BusinessLogic.vb", "LocationNameTextBox_TextChanged")
            End If
        End Try

    End Sub

    Public Sub NotesTextBox_TextChanged(sender As System.Object, e As System.EventArgs)

        '====================================================================================
        ' TextChanged Event Handler
        '------------------------------------------------------------------------------------
        ' Handles the TextChanged event for the following fields:
        ' Notes
        '====================================================================================

        Try

            ' Get a reference to the fields object
            With _cfg.Fields

                'Set Is Dirty (this NOOPs during 'UpdateFields' and 'InsertFields' so the DB is not polluted when loading datasets)
                _cfg.DataBinder.IsDirty = True

                Main_RefreshControlPermissions(UserInteractionType.LostFocus)

            End With

            ' Catch any specific screen data exceptions and then handle appropriately.
        Catch ex As ZALRONOR.Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            ' Catch any unhandled screen exceptions and then handle appropriately.
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)

        Finally
            ' Handle severe error if necessary (does nothing if no error has occured).
            ' An error will be displayed.
            If _cfg.IsAbortAndClose = True Then
                ' (The stacktrace typename is omitted with the third parameter).
                'callstack,0,functionname
                MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Location\Location.Editor\BusinessLogic.vb", "NotesTextBox_TextChanged")
            End If
        End Try

    End Sub

    Public Sub PhoneNoTextBox_TextChanged(sender As System.Object, e As System.EventArgs)

        '====================================================================================
        ' TextChanged Event Handler
        '------------------------------------------------------------------------------------
        ' Handles the TextChanged event for the following fields:
        ' PhoneNo
        '====================================================================================

        Try

            ' Get a reference to the fields object
            With _cfg.Fields

                'Set Is Dirty (this NOOPs during 'UpdateFields' and 'InsertFields' so the DB is not polluted when loading datasets)
                _cfg.DataBinder.IsDirty = True

                Main_RefreshControlPermissions(UserInteractionType.LostFocus)

            End With

            ' Catch any specific screen data exceptions and then handle appropriately.
        Catch ex As ZALRONOR.Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            ' Catch any unhandled screen exceptions and then handle appropriately.
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)

        Finally
            ' Handle severe error if necessary (does nothing if no error has occured).
            ' An error will be displayed.
            If _cfg.IsAbortAndClose = True Then
                ' (The stacktrace typename is omitted with the third parameter).
                'callstack,0,functionname
                MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Location\Location.Editor\BusinessLogic.vb", "PhoneNoTextBox_TextChanged")
            End If
        End Try

    End Sub

    Public Sub DefaultStockLocationIDComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)

        '====================================================================================
        ' SelectedValueChanged Event Handler
        '------------------------------------------------------------------------------------
        ' Handles the SelectedValueChanged event for the following fields:
        ' DefaultStockLocationID
        '====================================================================================

        Try

            ' Get a reference to the fields object
            With _cfg.Fields

                'Set Is Dirty (this NOOPs during 'UpdateFields' and 'InsertFields' so the DB is not polluted when loading datasets)
                _cfg.DataBinder.IsDirty = True

                Main_RefreshControlPermissions(UserInteractionType.LostFocus)

            End With

            ' Catch any specific screen data exceptions and then handle appropriately.
        Catch ex As ZALRONOR.Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            ' Catch any unhandled screen exceptions and then handle appropriately.
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)

        Finally
            ' Handle severe error if necessary (does nothing if no error has occured).
            ' An error will be displayed.
            If _cfg.IsAbortAndClose = True Then
                ' (The stacktrace typename is omitted with the third parameter).
                'callstack,0,functionname
                MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Location\Location.Editor\BusinessLogic.vb", "DefaultStockLocationIDComboBox_SelectedValueChanged")
            End If
        End Try

    End Sub

#End Region

#Region "Validation & Control Permissions"

    ''' <summary>
    ''' Save is enabled only when the data is both dirty and valid. Cancel is always enabled, and
    ''' its caption follows the dirty state.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)

        ' isEnabled never changes, so MainIsValid always equals Main_IsValid(). And does not
        ' short-circuit, so Main_IsValid still runs on every refresh.
        Dim isEnabled As Boolean = True

        Dim footerPermissionType, bypassPermissionType As PermissionType

        With _cfg.Fields

            ' Check changes to data binder, if any.
            Dim DataBinderIsDirty As Boolean = _cfg.DataBinder.IsDirty

            ' Determine whether main data is valid:
            Dim MainIsValid As Boolean = isEnabled And Main_IsValid()

            '*** Apply EditMode footer and bypass permissions if state has changed
            If Not (DataBinderIsDirty = _lastIsDirty) Then
                ' Footer and bypass types are applied only when the dirty state flips. Since
                ' _lastIsDirty starts False, a first call with clean data leaves the map button's
                ' modal permission as it was.
                _lastIsDirty = DataBinderIsDirty
                If (DataBinderIsDirty) Then 'IsDirty
                    footerPermissionType = PermissionType.Hidden
                    bypassPermissionType = PermissionType.Disabled
                Else 'Not IsDirty
                    footerPermissionType = PermissionType.Enabled
                    bypassPermissionType = PermissionType.Enabled
                End If
                ' The postcode map button is disabled while there are unsaved changes and enabled
                ' again once the data is clean.
                .Main_ExtPostcodeMapButton.ControlPermissions.ModalPermissionType = bypassPermissionType
            End If

            ' (Main) Save
            If DataBinderIsDirty AndAlso MainIsValid Then
                ' Both conditions are needed. Clean data or a missing location name leaves Save
                ' disabled.
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            End If

            ' (Main) Cancel
            If (DataBinderIsDirty) Then
                ' While there are changes the caption becomes "&Cancel". Otherwise the button's
                ' default caption is restored.
                .MainCancelButton.Caption = "&Cancel"
            Else
                .MainCancelButton.ResetCaption()
            End If
            .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled

        End With

    End Sub

    Public Function Main_IsValid() As Boolean

        Main_IsValid = True

        With _cfg.Fields

            ' Only a Nothing value fails validation. This is an Is Nothing test, not an emptiness
            ' test, so the result for a blank box depends on what the control returns.
            If .LocationNameTextBox.Value Is Nothing Then
                Return False
            End If

        End With

    End Function

#End Region

#Region " State Management "

    Protected Function GetState() As State
        'Efficient state checking coding

        With _cfg.Fields

            ' The arguments are positional and their order must match the State constructor. The
            ' postcode value is read once here instead of on each check.
            Return New State _
            ( _
            Not .LocationID.HasValue, _
            .LocationID.HasValue, _
            .PostcodeTextBox.Value Is Nothing _
            )

        End With

    End Function

    ''' <summary>
    ''' The Save button's state permission is reset and reapplied with no state rule of its own, so
    ''' only the modal permission from Main_RefreshControlPermissions decides it.
    ''' </summary>
    Public Sub RefreshState()

        Try

            With _cfg.Fields

                'State is used to avoid constant checking of the same thing
                Dim state As State = GetState()

                'Run the states first then normal business logic rules.
                .MainSaveButton.ControlPermissions.ResetState()


                .Main_ExtPostcodeMapButton.ControlPermissions.ResetState()
                ' ResetState above clears any earlier state permission, so a postcode added after
                ' a refresh re-enables the map button on the next call. The reset must come before
                ' this check and ApplyPermissionType must come after it.
                If state.HasNoPostcode Then
                    .Main_ExtPostcodeMapButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                End If


                .Main_ExtPostcodeMapButton.ControlPermissions.ApplyPermissionType()


                .MainSaveButton.ControlPermissions.ApplyPermissionType()
            End With

            ' Catch any specific screen data exceptions and then handle appropriately.
        Catch ex As ZALRONOR.Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            ' Catch any unhandled screen exceptions and then handle appropriately.
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)

        Finally
            ' Handle severe error if necessary (does nothing if no error has occured).
            ' An error will be displayed.
            If _cfg.IsAbortAndClose = True Then
                ' (The stacktrace typename is omitted with the third parameter).
                'callstack,0,functionname
                MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Location\Location.Editor\BusinessLogic.vb", "RefreshState")
            End If
        End Try

    End Sub

#End Region

#Region "Save & Cancel Buttons"

    Public Sub MainSaveButton_Click(sender As System.Object, e As System.EventArgs)

        ' shouldClose is never changed, so the close and reset tests depend on isValid alone.
        Dim isValid As Boolean = True, shouldClose As Boolean = True
        Dim dataWasSaved As Boolean = False
        With _cfg.Fields

            ' This repeats the enabled check in KeyDown so that direct calls, made with Nothing
            ' sender and args, cannot save while Save is disabled.
            If Not .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                Exit Sub
            End If

            'Is Valid & Pre Save
            If Not _cfg.DataBinder.Main_PreSave Then
                ' When PreSave returns False nothing is saved and the screen stays open as it was.
                Exit Sub
            End If

            'Save
            isValid = _cfg.DataBinder.Main_Save

            'Set flag
            If isValid Then
                dataWasSaved = True
            End If

            'Close?
            If isValid And shouldClose Then
                'Should we close the screen?
                If _cfg.IsCloseOnSave Then
                    ' CType throws if DialogForm is not a Form. Setting DialogResult on a modal
                    ' form closes it.
                    CType(_cfg.DialogForm, Form).DialogResult = DialogResult.OK
                Else
                    'Should we reset the screen?
                    If Not _cfg.IsResetOnSave Then
                        'No, we should refresh instead
                        _cfg.IsInitialised = False
                        ' The current LocationID is passed into the spawn parameters so the
                        ' refresh reloads this same record instead of the one the screen was first
                        ' opened with.
                        _cfg.SpawnParameters.LocationID = .LocationID
                        _cfg.Refresh()
                    End If
                End If
            End If

            'Reset?
            If isValid And shouldClose Then
                ' This block runs independently of the close branch above. When IsCloseOnSave and
                ' IsResetOnSave are both set, the screen has its DialogResult set and is also
                ' reset.
                If _cfg.IsResetOnSave Then
                    _cfg.IsInitialised = False
                    _cfg.Refresh()
                End If
            End If

        End With


    End Sub

    ''' <summary>
    ''' Cancel closes the dialog without saving, whether or not there are changes.
    ''' </summary>
    Public Sub CancelButton_Click(sender As System.Object, e As System.EventArgs)

        With _cfg.Fields

            'Set the cancel button
            CType(_cfg.DialogForm, Form).DialogResult = DialogResult.Cancel

        End With

    End Sub

#End Region

End Class

End Namespace
