' Drives the supplier contact log editor dialog by reacting to its control events and keys and
' deciding which buttons and fields the user may use. Every field edit handler marks the shared
' data binder dirty and then recomputes save, cancel and delete permissions from the dirty flag
' and the mandatory-field check. Changing the supplier reloads the contact list and supplier name.
' Save, cancel and delete finish by setting the dialog result or by refreshing the screen. All
' state is reached through the one configuration object, and failures in the guarded handlers go
' through its abort-and-close flag.
Imports RalnoRo
Imports VBFW = RalnoRo.WinForms
Imports RalnoRo.WinForms.Helpers
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Structures
Imports ZALRONOR.Common.DAL.Silos

Namespace ContactLog_Supplier.Editor
Public Class BusinessLogic

  ''' <summary>
  ''' Shared screen configuration. Every member here reaches the fields, data binder, dialog form,
  ''' spawn parameters and abort flag through it.
  ''' </summary>
  Private ReadOnly _cfg As Configuration

  Public Sub New(ByVal config As Configuration)
    _cfg = config
  End Sub

  ''' <summary>
  ''' Forwards to the completion action through the configuration's BusinessLogic reference rather
  ''' than calling it on Me directly.
  ''' </summary>
  Public Sub Main_CompleteContactLogButton_Click(sender As Object, e As EventArgs)
    With _cfg.Fields
      _cfg.BusinessLogic.Main_CompleteContactLogButton_Action(sender, e)
    End With
  End Sub

  ''' <summary>
  ''' The function keys are tested before the Alt combinations, so the Alt branches are reached only
  ''' for the S and C key codes. Alt+S and Alt+C do nothing unless the button's current permission
  ''' is Editable, which mirrors what a mouse user could click.
  ''' </summary>
  Public Sub KeyDown(ByVal e As KeyEventArgs)
    With _cfg
      If e.KeyCode = Keys.F7 Then 'Next control on screen
        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
      ElseIf e.KeyCode = Keys.F8 Then 'Previous control on screen
        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
      ElseIf e.KeyCode = Keys.F12 Then 'Highlight the save button
        _cfg.Fields.MainSaveButton.Highlight()
      ElseIf e.Alt = True And e.KeyCode = Keys.S Then 'ALT+S calls the save function
        If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Editable Then
          ' Focus moves onto the button before the save runs, so the field being edited loses
          ' focus first, as it would on a real click.
          .Fields.MainSaveButton.Select()
          ' The click handler checks the Editable permission again itself, so calling it here with
          ' Nothing arguments is harmless.
          .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
        End If
      ElseIf e.KeyCode = Keys.F11 Then 'Highlight the cancel button
        _cfg.Fields.MainCancelButton.Highlight()
      ElseIf e.Alt = True And e.KeyCode = Keys.C Then 'ALT+C calls the cancel function
        If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Editable Then
          .Fields.MainCancelButton.Select()
          .BusinessLogic.CancelButton_Click(Nothing, Nothing)
        End If
      End If
    End With
  End Sub

  Public Sub SupplierID_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Try
      With _cfg.Fields

        ' The contact selection is cleared first, so a contact chosen for the previous supplier
        ' never survives a supplier change. This runs before events are suppressed.
        .ContactIDComboBox.SelectedValue = New Integer?
        ' With no supplier the contact combo is read-only and keeps its old list. With a supplier
        ' it becomes editable and is reloaded for that supplier.
        If Not .SupplierID.HasValue Then
          .ContactIDComboBox.ControlPermissions.DependencyPermissionType = WinForms.Security.PermissionType.ReadOnly
        Else
          .ContactIDComboBox.ControlPermissions.DependencyPermissionType = WinForms.Security.PermissionType.Editable
          ' The third argument is True only while ContactLogID is empty, that is for a record not
          ' yet saved. The result is cached in SCREENDATA before it is checked.
          SCREENDATA.ContactIDComboBox_CACHEITEM = RENNONOR.DataLayer.Contact_SimpleList.Get(
          Nothing, Nothing, .ContactLogID.HasValue = False, .SupplierID)
          ' A failed load becomes a ScreenDataException, which the handler below turns into an
          ' abort of the screen.
          If Not SCREENDATA.ContactIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.ContactIDComboBox_CACHEITEM, False)
          ' The global suppress flag is raised only around Initialize, so refilling the combo's
          ' items is kept out of the framework's event handling.
          VBFW.Settings.WFSV.IsSuppressEvents = True
          .ContactIDComboBox.Initialize(SCREENDATA.ContactIDComboBox_CACHEITEM.Data, Contact_SimpleList.Fields.CONTACTID, Contact_SimpleList.Fields.CONTACTSHORTNAME)
          VBFW.Settings.WFSV.IsSuppressEvents = False
        End If
        If .SupplierID.HasValue Then
          ' The supplier name is looked up again on each supplier change and cleared when there is
          ' no supplier.
          .SupplierNameTextBox.Value = RENNONOR.DataLayer.Supplier.Get(.SupplierID).GetSingleValue(Of String)(ZALRONOR.Common.DAL.Silos.Supplier.Fields.SUPPLIERNAME, True)
        Else
          .SupplierNameTextBox.Value = Nothing
        End If
      End With
    Catch ex As ScreenDataException
      ' A ScreenDataException carries its own error type, parameter text and user message. Any
      ' other exception is logged as ScreenUnhandledError with its stack trace as the parameter
      ' text.
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
    Finally
      ' The Finally block checks the flag and not the exception, so an abort requested earlier
      ' also triggers the critical-error display here.
      If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  ''' <summary>
  ''' The change handlers from here down to the contact combo all follow one pattern. Each sets
  ''' IsDirty and refreshes permissions, so the save button appears as soon as an edit leaves the
  ''' mandatory fields filled.
  ''' </summary>
  Public Sub ActionByUIDComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Try
      With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Me.Main_RefreshControlPermissions(VBFW.Constants.UserInteractionType.None, Nothing)
      End With
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
    Finally
      If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  ''' <summary>
  ''' Only the dirty flag is handled here. Default action fields are filled from the Validated
  ''' handler, so they are not reapplied on every value change.
  ''' </summary>
  Public Sub ActionDateDatePicker_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Try
      With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Me.Main_RefreshControlPermissions(VBFW.Constants.UserInteractionType.None, Nothing)
      End With
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
    Finally
      If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  Public Sub ActionPriorityIDComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Try
      With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Me.Main_RefreshControlPermissions(VBFW.Constants.UserInteractionType.None, Nothing)
      End With
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
    Finally
      If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  Public Sub AddedByUIDComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Try
      With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Me.Main_RefreshControlPermissions(VBFW.Constants.UserInteractionType.None, Nothing)
      End With
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
    Finally
      If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  Public Sub AddedDateTimeDateTimePicker_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Try
      With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Me.Main_RefreshControlPermissions(VBFW.Constants.UserInteractionType.None, Nothing)
      End With
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
    Finally
      If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  ''' <summary>
  ''' The completion action also assigns this combo and the completed date picker, so a completed
  ''' record becomes dirty through these handlers whenever the controls raise their change events.
  ''' </summary>
  Public Sub CompletedByUIDComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Try
      With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Me.Main_RefreshControlPermissions(VBFW.Constants.UserInteractionType.None, Nothing)
      End With
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
    Finally
      If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  Public Sub CompletedDateTimeDateTimePicker_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Try
      With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Me.Main_RefreshControlPermissions(VBFW.Constants.UserInteractionType.None, Nothing)
      End With
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
    Finally
      If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  Public Sub NotesTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Try
      With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Me.Main_RefreshControlPermissions(VBFW.Constants.UserInteractionType.None, Nothing)
      End With
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
    Finally
      If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  Public Sub SubjectTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Try
      With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Me.Main_RefreshControlPermissions(VBFW.Constants.UserInteractionType.None, Nothing)
      End With
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
    Finally
      If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  ''' <summary>
  ''' The reset of the selection on a supplier change comes through this handler as well, whenever
  ''' the combo raises the event.
  ''' </summary>
  Public Sub ContactIDComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Try
      With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Me.Main_RefreshControlPermissions(VBFW.Constants.UserInteractionType.None, Nothing)
      End With
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
    Finally
      If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  ''' <summary>
  ''' The action runs only if the picker reports changed text. ResetPrevText then clears that mark,
  ''' so leaving the field again without a new edit does not repeat it.
  ''' </summary>
  Public Sub ActionDateDatePicker_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Try
      With _cfg.Fields
        If .ActionDateDatePicker.HasTextChanged Then
          _cfg.BusinessLogic.ActionDateDatePicker_ValueChanged_Action()
          .ActionDateDatePicker.ResetPrevText()
        End If
      End With
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
    Finally
      If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As VBFW.Constants.UserInteractionType, Optional ByVal gridName As String = Nothing)
    'Refresh the controls dependend on the current field values
    'Apply any business rules and determine which of the other controls is required
    Dim IsAllowEdits As Boolean = True
    Dim isValid As Boolean
    Dim isDirtyCurrent As Boolean
    ' Because it is a Static local in an instance method, isDirtyPrev keeps its value between
    ' calls on the same instance.
    Static isDirtyPrev As Boolean
    Dim securityPermissionTypeIfClean As VBFW.Security.PermissionType
    Dim securityPermissionTypeIfDirty As VBFW.Security.PermissionType

    'property shortcuts:
    With _cfg.Fields

      'save the dirty and valid states so we can test if they have changed
      isDirtyCurrent = _cfg.DataBinder.IsDirty
      ' IsAllowEdits is fixed at True here, so isValid is simply the result of Main_IsValid.
      isValid = IsAllowEdits And Me.Main_IsValid()

      'Change the permission type granularly
      If isDirtyCurrent <> isDirtyPrev Then
        'always restore the previous state
        isDirtyPrev = isDirtyCurrent

        'determine which permission type are required for the requested action
        If isDirtyCurrent Then
          'dirty only
          securityPermissionTypeIfClean = VBFW.Security.PermissionType.ReadOnly
          securityPermissionTypeIfDirty = VBFW.Security.PermissionType.Hidden
        Else
          'clean only
          securityPermissionTypeIfClean = VBFW.Security.PermissionType.Editable
          securityPermissionTypeIfDirty = VBFW.Security.PermissionType.Editable
        End If
      End If

      ' For example, a clean record hides Save, and a dirty record with an empty subject also
      ' hides it. Only dirty and valid together make it Editable.
      If isDirtyCurrent And isValid Then
        .MainSaveButton.ControlPermissions.ModalPermissionType = VBFW.Security.PermissionType.Editable
      Else
        .MainSaveButton.ControlPermissions.ModalPermissionType = VBFW.Security.PermissionType.Hidden
      End If
      ' While there are unsaved edits the cancel button shows "&Cancel". Once clean it returns to
      ' its default caption. It stays Editable in both cases.
      If isDirtyCurrent Then
        .MainCancelButton.Caption = "&Cancel"
      Else
        .MainCancelButton.ResetCaption()
      End If
      .MainCancelButton.ControlPermissions.ModalPermissionType = VBFW.Security.PermissionType.Editable

      ' Delete is offered only for a record that already has a ContactLogID, meaning one that has
      ' been saved.
      If .ContactLogID.HasValue Then
        .MainDeleteButton.ControlPermissions.ModalPermissionType = VBFW.Security.PermissionType.Editable
      Else
        .MainDeleteButton.ControlPermissions.ModalPermissionType = VBFW.Security.PermissionType.Hidden
      End If

    End With
  End Sub

  ''' <summary>
  ''' Returns False at the first missing mandatory value, checking the added-by user, then the added
  ''' date, notes and subject. Notes and subject fail only when their Value is Nothing.
  ''' </summary>
  Public Function Main_IsValid() As Boolean

    With _cfg.Fields

      'Check mandatory fields
      If Not .AddedByUIDComboBox.SelectedValue.HasValue Then Return False
      If Not .AddedDateTimeDateTimePicker.Value.HasValue Then Return False
      If .NotesTextBox.Value Is Nothing Then Return False
      If .SubjectTextBox.Value Is Nothing Then
        Return False
      End If

      Return True 'valid passed all tests

    End With
  End Function

  ''' <summary>
  ''' The first constructor argument becomes the Add flag and is True only when ContactLogID is
  ''' empty. The second is its opposite.
  ''' </summary>
  Protected Function GetState() As State
    With _cfg.Fields

      'record level
      Dim ret As New State(
        Not .ContactLogID.HasValue,
        .ContactLogID.HasValue
      )


      Return ret
    End With
  End Function

  Public Sub RefreshState()
    Try
      With _cfg.Fields
        'Reset all control permissions applied through state permissions
        Dim st As State = GetState()

        ' State permissions are reset before they are set again. Otherwise the read-only state
        ' from add mode would stay on the completion fields after the record is saved.
        .MainSaveButton.ControlPermissions.ResetState()
        .MainDeleteButton.ControlPermissions.ResetState()
        .CompletedByUIDComboBox.ControlPermissions.ResetState()
        .CompletedDateTimeDateTimePicker.ControlPermissions.ResetState()

        'Apply state permissions

        'record level
        If st.Add Then .CompletedByUIDComboBox.ControlPermissions.StatePermissionType = VBFW.Security.PermissionType.ReadOnly
        ' While adding, both completion fields are read-only.
        If st.Add Then .CompletedDateTimeDateTimePicker.ControlPermissions.StatePermissionType = VBFW.Security.PermissionType.ReadOnly

        'Apply dependency permissions
        .CompletedByUIDComboBox.ControlPermissions.ApplyPermissionType()
        ' ApplyPermissionType comes after all the state values are set, so the four controls pick
        ' up the combined result.
        .CompletedDateTimeDateTimePicker.ControlPermissions.ApplyPermissionType()
        .MainSaveButton.ControlPermissions.ApplyPermissionType()
        .MainDeleteButton.ControlPermissions.ApplyPermissionType()
      End With
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
    Finally
      If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  Public Sub MainSaveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Dim successDataBind As Boolean = True
    Dim successPostSave As Boolean = True
    Dim successModuleSave As Boolean = False

    With _cfg.Fields
      ' This check repeats the guard from the Alt+S path, because that path and other callers can
      ' reach this method without clicking.
      If Not .MainSaveButton.ControlPermissions.CurrentPermissionType = VBFW.Security.PermissionType.Editable Then Exit Sub

      'perform save for Business Logic callable partial save method:
      If Not _cfg.DataBinder.Main_PreSave() Then Exit Sub

      successDataBind = _cfg.DataBinder.Main_Save()
      If successDataBind Then successModuleSave = True

      'post save action screen framework console and display
      If successDataBind And successPostSave Then
        ' After a successful save there are three outcomes. Close-on-save returns OK, which closes
        ' a modal dialog. Without reset-on-save the form reloads the record using the ContactLogID
        ' the fields hold after the save. With reset-on-save it refreshes without passing that ID.
        If _cfg.IsCloseOnSave Then
          _cfg.DialogForm.DialogResult = DialogResult.OK
        ElseIf Not _cfg.IsResetOnSave Then
          _cfg.IsInitialised = False
          
          _cfg.SpawnParameters.ContactLogID = .ContactLogID

          _cfg.Refresh()
        End If
      End If
      'allow reset button to take effect if isclose is set to false when saving.
      If successDataBind And successPostSave Then
        ' This block is separate from the one above, so when both close-on-save and reset-on-save
        ' are set, the form both sets OK and refreshes.
        If _cfg.IsResetOnSave Then
          _cfg.IsInitialised = False
          _cfg.Refresh()
        End If
      End If
    End With
  End Sub

  Public Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    With _cfg.Fields
      ' Cancel does not check for unsaved edits. It only sets the Cancel result.
      _cfg.DialogForm.DialogResult = DialogResult.Cancel
    End With
  End Sub

  Public Sub DeleteButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    With _cfg.Fields
      ' Nothing is deleted unless the user answers Yes.
      If MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?", False) = DialogResult.Yes Then
        Dim result As Boolean = False

        result = _cfg.DataBinder.Delete()

        If result Then
          ' If Delete returns False, the dialog stays open with the record still loaded.
          _cfg.DialogForm.DialogResult = DialogResult.OK
        End If
      End If
    End With
  End Sub

  Public Sub ActionDateDatePicker_ValueChanged_Action()
    'Handle any extra business logic here
    With _cfg.Fields
      ' Each field is filled only when empty, so values the user already chose are kept. For
      ' example, an empty priority becomes ID 3 and an empty user becomes the signed-in user.
      If Not .ActionByUIDComboBox.SelectedValue.HasValue Then .ActionByUIDComboBox.SelectedValue = VBFW.Settings.WFSV.CurrentUser.UserID
      If Not .ActionPriorityIDComboBox.SelectedValue.HasValue Then .ActionPriorityIDComboBox.SelectedValue = 3
    End With
  End Sub
  
  Public Sub Main_CompleteContactLogButton_Action(ByVal sender As System.Object, ByVal e As System.EventArgs)

    With _cfg.Fields
      ' This overwrites any existing completion date and user, taking the date from
      ' RENNONOR.SysDateTime.
      .CompletedDateTimeDateTimePicker.Value = RENNONOR.SysDateTime
      .CompletedByUIDComboBox.SelectedValue = VBFW.Settings.WFSV.CurrentUser.UserID

    End With
  End Sub


End Class
End Namespace
