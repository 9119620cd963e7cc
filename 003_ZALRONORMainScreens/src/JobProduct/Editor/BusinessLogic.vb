' Runs the dialog that edits one job product: keyboard shortcuts, the product type → product →
' product option chain of combo boxes, the enabling of Save and Cancel, and the save sequence.
' Every handler works through the shared Configuration. It reads controls from Fields, sets
' DataBinder.IsDirty, and then recomputes button permissions, so an edit is what makes Save
' reachable. Choosing a product type reloads the product list, and choosing a product reloads the
' option list. Errors in a handler are stored on the Configuration as an abort-and-close state and
' reported in Finally. Save runs a permission check, pre-save, save and post-save, then closes or
' refreshes the dialog.
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Helpers
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.DAL.Silos

Namespace JobProduct.Editor
Public Class BusinessLogic
    ''' <summary>
    ''' The owning screen configuration, set once by the constructor; every member reaches fields,
    ''' binder and dialog through it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' F7 and F8 move focus backward and forward through tab stops, and F12 and F11 only highlight
    ''' Save and Cancel. Alt+S and Alt+C act only while the button's current permission is Enabled,
    ''' so a shortcut cannot press a hidden or disabled button; S or C without Alt does nothing
    ''' here.
    ''' </summary>
    Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        With _cfg
            Select Case e.KeyCode
                Case Keys.F7
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                Case Keys.F8
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                Case Keys.F12
                    .Fields.MainSaveButton.Highlight()
                Case Keys.S
                    If e.Alt Then
                        If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            .Fields.MainSaveButton.Select()
                            ' Sender and event args are Nothing; MainSaveButton_Click checks the
                            ' button's permission again itself.
                            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                        End If
                    End If
                Case Keys.F11
                    .Fields.MainCancelButton.Highlight()
                Case Keys.C
                    If e.Alt Then
                        If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            .Fields.MainCancelButton.Select()
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                    End If
            End Select
        End With
    End Sub


    ''' <summary>
    ''' Any quantity edit marks the form dirty, and the permission refresh then re-runs
    ''' Main_IsValid, which requires a non-empty quantity.
    ''' </summary>
    Public Sub ItemQtyTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try

            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Me.Main_RefreshControlPermissions(UserInteractionType.OtherEvent)
            End With

        Catch ex As ZALRONOR.Common.Structures.ScreenDataException
            ' A ScreenDataException carries its own error type and user message; any other
            ' exception is recorded as a generic Exception with its stack trace.
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As System.Exception
            _cfg.SetAbortAndClose(RalnoRo.WinForms.Constants.ErrorType.Exception, ex.Message, ex.StackTrace)

        Finally
            ' The critical-error report runs only when the abort flag is set, and it names this
            ' handler.
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg, , , "ItemQtyTextBox_TextChanged")
            End If

        End Try
    End Sub


    Public Sub ProductTypeIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try

            With _cfg.Fields
                'Reset dependant combobox
                .ProductIDComboBox.SelectedValue = Nothing
                ' With a type chosen, the product combo is enabled and its list reloaded for that
                ' type, passing whether JobProductID is Nothing. With no type, the combo is
                ' disabled through its dependency permission.
                If .ProductTypeIDComboBox.SelectedValue IsNot Nothing Then
                    .ProductIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                    SCREENDATA.ProductIDComboBox_CACHEITEM = RENNONOR.DataLayer.Product_SimpleList.Get(.JobProductID Is Nothing, .ProductTypeIDComboBox.SelectedValue)
                    ' A failed load is turned into a ScreenDataException, which the first Catch
                    ' below turns into abort-and-close.
                    If SCREENDATA.ProductIDComboBox_CACHEITEM.Success = False Then
                        Throw New ZALRONOR.Common.Structures.ScreenDataException(SCREENDATA.ProductIDComboBox_CACHEITEM, False)
                    Else
                        ' The global event-suppression flag is raised while Initialize fills the
                        ' list and lowered straight after.
                        RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
                        .ProductIDComboBox.Initialize(SCREENDATA.ProductIDComboBox_CACHEITEM.Data, Product_SimpleList.Fields.PRODUCTID, Product_SimpleList.Fields.PRODUCTNAMEANDCODE)
                        RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
                    End If
                Else
                    .ProductIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Disabled
                End If
                _cfg.DataBinder.IsDirty = True
                Me.Main_RefreshControlPermissions(UserInteractionType.OtherEvent)
            End With

        Catch ex As ZALRONOR.Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As System.Exception
            _cfg.SetAbortAndClose(RalnoRo.WinForms.Constants.ErrorType.Exception, ex.Message, ex.StackTrace)

        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg, , , "ProductTypeIDComboBox_SelectedValueChanged")
            End If

        End Try
    End Sub


    ''' <summary>
    ''' Product change: clears the option, reloads the option list for the chosen product, then
    ''' refreshes permissions and state.
    ''' </summary>
    Public Sub ProductIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try

            With _cfg.Fields
                'Reset dependant combobox
                .ProductOptionIDComboBox.SelectedValue = Nothing
                If .ProductIDComboBox.SelectedValue IsNot Nothing Then
                    .ProductOptionIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                    ' Get is passed whether JobProductID is Nothing and the selected product, with
                    ' Nothing for its last two arguments.
                    SCREENDATA.ProductOptionIDComboBox_CACHEITEM = RENNONOR.DataLayer.ProductOption.Get(.JobProductID Is Nothing, .ProductIDComboBox.SelectedValue, Nothing, Nothing)
                    If SCREENDATA.ProductOptionIDComboBox_CACHEITEM.Success = False Then
                        Throw New ZALRONOR.Common.Structures.ScreenDataException(SCREENDATA.ProductOptionIDComboBox_CACHEITEM, False)
                    Else
                        RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
                        .ProductOptionIDComboBox.Initialize(SCREENDATA.ProductOptionIDComboBox_CACHEITEM.Data, ZALRONOR.Common.DAL.Silos.ProductOption.Fields.PRODUCTOPTIONID, ZALRONOR.Common.DAL.Silos.ProductOption.Fields.PRODUCTOPTIONNAME)
                        RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
                    End If
                Else
                    .ProductOptionIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Disabled
                End If
                ' The two checks cover both cases, so the option selection ends up cleared
                ' whatever the product value is.
                If .ProductIDComboBox.SelectedValue Is Nothing Then
                    .ProductOptionIDComboBox.SelectedValue = Nothing
                End If
                If .ProductIDComboBox.SelectedValue IsNot Nothing Then
                    .ProductOptionIDComboBox.SelectedValue = Nothing
                End If
                _cfg.DataBinder.IsDirty = True
                Me.Main_RefreshControlPermissions(UserInteractionType.OtherEvent)
                ' RefreshState runs after the permission refresh and disables the option combo
                ' when the new product has no options.
                RefreshState()
            End With

        Catch ex As ZALRONOR.Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As System.Exception
            _cfg.SetAbortAndClose(RalnoRo.WinForms.Constants.ErrorType.Exception, ex.Message, ex.StackTrace)

        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg, , , "ProductIDComboBox_SelectedValueChanged")
            End If

        End Try
    End Sub


    ''' <summary>
    ''' An option change only marks the form dirty and re-evaluates Save; nothing depends on the
    ''' option.
    ''' </summary>
    Public Sub ProductOptionIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try

            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Me.Main_RefreshControlPermissions(UserInteractionType.OtherEvent)
            End With

        Catch ex As ZALRONOR.Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As System.Exception
            _cfg.SetAbortAndClose(RalnoRo.WinForms.Constants.ErrorType.Exception, ex.Message, ex.StackTrace)

        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg, , , "ProductOptionIDComboBox_SelectedValueChanged")
            End If

        End Try
    End Sub


    ''' <summary>
    ''' The dirty flag and Main_IsValid decide Save's modal permission, and the dirty flag alone
    ''' decides the Cancel caption.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)
        Dim enabledIDResult As Boolean = True

        Dim mainSavePermissionTypeWhenDisabled As PermissionType
        Dim mainSavePermissionTypeWhenEnabled As PermissionType
        ' Static in an instance method, so the value lasts between calls on this instance and
        ' starts as False.
        Static lastDirtyState As Boolean
        With _cfg.Fields
            Dim dirtyState As Boolean = _cfg.DataBinder.IsDirty
            Dim isMainFormValid As Boolean = enabledIDResult And Me.Main_IsValid
            If dirtyState <> lastDirtyState Then
                lastDirtyState = dirtyState
                If dirtyState Then
                    mainSavePermissionTypeWhenDisabled = PermissionType.Disabled
                    mainSavePermissionTypeWhenEnabled = PermissionType.Hidden
                Else
                    mainSavePermissionTypeWhenDisabled = PermissionType.Enabled
                    mainSavePermissionTypeWhenEnabled = PermissionType.Enabled
                End If
            End If
            ' Save is Enabled only when the form is dirty and valid. For example, a dirty form
            ' with no quantity, or any clean form, hides it.
            If dirtyState AndAlso isMainFormValid Then
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
            End If
            ' While dirty, the caption shows "&Cancel", whose mnemonic matches the Alt+C shortcut;
            ' otherwise ResetCaption restores the default caption.
            If dirtyState Then
                .MainCancelButton.Caption = "&Cancel"
            Else
                .MainCancelButton.ResetCaption()
            End If
            ' Cancel stays enabled in every state, so the dialog can always be left.
            .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        End With
    End Sub
    ''' <summary>
    ''' A record is valid once it has a JobID, a quantity and a product; product type and option are
    ''' not required.
    ''' </summary>
    Public Function Main_IsValid() As Boolean
        With _cfg.Fields
            If .JobID Is Nothing Then
                Return False
            ElseIf .ItemQtyTextBox.Value Is Nothing Then
                Return False
            ElseIf .ProductIDComboBox.SelectedValue Is Nothing Then
                Return False
            Else
                Return True
            End If
        End With
    End Function

    ''' <summary>
    ''' Builds State from three flags: JobProductID is Nothing, JobProductID is set, and "no product
    ''' option". The last is True when no product is selected or the selected row's HASPRODUCTOPTION
    ''' is not an exact match for True. For example, a row with False gives True. OrElse keeps
    ''' SelectedDataRow from being read when no product is selected.
    ''' </summary>
    Protected Function GetState() As State
        Dim state As State
        With _cfg.Fields
            state = New State(.JobProductID Is Nothing,
                        .JobProductID IsNot Nothing,
                        .ProductIDComboBox.SelectedValue Is Nothing OrElse Not GeneralHelpers.ExactMatch(.ProductIDComboBox.SelectedDataRow.Field(Of Boolean)(Product_SimpleList.Fields.HASPRODUCTOPTION), True)
                        )
            Return state
        End With
    End Function

    ''' <summary>
    ''' State permissions are reset before being set again, so a Disabled state left from a previous
    ''' product does not linger. ApplyPermissionType then pushes the combined permission to each
    ''' control.
    ''' </summary>
    Public Sub RefreshState()
        Try
            With _cfg.Fields
                Dim state As State = GetState()

                .MainSaveButton.ControlPermissions.ResetState()
                .ProductOptionIDComboBox.ControlPermissions.ResetState()

                If state.HasNotProductOption Then
                    .ProductOptionIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                End If

                .ProductOptionIDComboBox.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
            End With

        Catch ex As ZALRONOR.Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As System.Exception
            _cfg.SetAbortAndClose(RalnoRo.WinForms.Constants.ErrorType.Exception, ex.Message, ex.StackTrace)

        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, , , "RefreshState")

        End Try
    End Sub


    ''' <summary>
    ''' Order matters: permission check, Main_PreSave, Main_Save, the close or refresh decision,
    ''' Main_PostSave, then the reset refresh. isValidationSuccessful stays True throughout the
    ''' shown code.
    ''' </summary>
    Public Sub MainSaveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim isSaveSuccessful As Boolean = True
        Dim isValidationSuccessful As Boolean = True
        Dim isSaved As Boolean = False
        'Save the Entity 
        With _cfg.Fields
            'Check permissions & Pre Save. These methods need to run in the same order as the specified sequence
            If .MainSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.Enabled Then Exit Sub
            ' A False pre-save ends the click with nothing saved and no message from this method.
            If _cfg.DataBinder.Main_PreSave = False Then Exit Sub
            'Save 
            isSaveSuccessful = _cfg.DataBinder.Main_Save()
            If isSaveSuccessful Then isSaved = True
            'Main Edit Screen Save
            If isSaveSuccessful And isValidationSuccessful Then
                ' IsCloseOnSave, True by default in Configuration, ends the dialog with OK. When
                ' neither closing nor resetting, the screen is re-initialised and refreshed before
                ' post-save.
                If _cfg.IsCloseOnSave Then
                    _cfg.DialogForm.DialogResult = DialogResult.OK
                ElseIf _cfg.IsResetOnSave = False Then
                    _cfg.IsInitialised = False
                    _cfg.Refresh()
                End If
            End If
            'Post Save
            If isSaved Then _cfg.BusinessLogic.Main_PostSave()
            ' With IsResetOnSave, the refresh waits until after Main_PostSave. Clearing
            ' IsInitialised makes Configuration.Refresh reload every control through the
            ' DataBinder.
            If isSaveSuccessful And isValidationSuccessful Then
                If _cfg.IsResetOnSave Then
                    _cfg.IsInitialised = False
                    _cfg.Refresh()
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Ends the dialog with Cancel at once, with no check for unsaved changes.
    ''' </summary>
    Public Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        'Close the dialog screen with an Cancel result
        With _cfg.Fields
            _cfg.DialogForm.DialogResult = DialogResult.Cancel
        End With
    End Sub

    ''' <summary>
    ''' Runs after the record is already saved, so a failure here does not undo the save. The False
    ''' result is ignored by MainSaveButton_Click.
    ''' </summary>
    Friend Function Main_PostSave() As Boolean
        With _cfg.Fields
            Dim Result As ZALRONOR.Common.DAL.Framework.ProcResult
            Dim returnResult As Boolean = True
            'Call StockAllocation_StockRequired with default parameters to recalculate if any uncompelted jobs are unable to be satisfied with stock
            Result = RENNONOR.DataLayer.StockAllocation_StockRequired.Execute()
            ' Only non-validation failures are logged, but every failure shows its user message.
            If Not Result.Success Then
                returnResult = False
                If Result.IsNotValidation Then MainForm.LogScreenProcResultError(Result)
                MessageBoxHelper.ShowOK(Result.UserErrorMessage, False)
            End If
            Return returnResult
        End With
    End Function

End Class
End Namespace
