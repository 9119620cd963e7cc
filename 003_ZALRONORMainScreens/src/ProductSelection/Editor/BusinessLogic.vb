' Handles the copy-product dialog's keyboard shortcuts, field change events, button permissions
' and save and cancel actions, all through the shared Configuration. Field change handlers mark
' the DataBinder dirty and recompute permissions, so save becomes Full only once something changed
' and a product name is present. Saving runs Main_PreSave then Main_Save, then either closes the
' dialog with OK or re-initialises and refreshes the screen. The change handlers and RefreshState
' send exceptions to SetAbortAndClose and report a critical error when that flag ends up set.
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Constants
Imports ZALRONOR.Common.Structures

Namespace ProductSelection.Editor

Public Class BusinessLogic

  Private ReadOnly _cfg As Configuration

  Public Sub New(ByVal config As Configuration)
    _cfg = config
  End Sub

#Region "Business logic"

  ''' <summary>
  ''' F7 and F8 move focus back and forward through tab stops, and F12 and F11 only highlight the
  ''' save and cancel buttons. Alt+S and Alt+C call the save or cancel handler directly, but only
  ''' when that button has Full permission.
  ''' </summary>
  Public Sub KeyDown(ByVal e As KeyEventArgs)
    With _cfg
      If e.KeyCode = Keys.F7 Then
        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
      ElseIf e.KeyCode = Keys.F8 Then
        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
      ElseIf e.KeyCode = Keys.F12 Then
        _cfg.fields.MainSaveButton.Highlight()
      ElseIf (e.Alt And e.KeyCode = Keys.S) Then
        If _cfg.fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Full Then
          _cfg.fields.MainSaveButton.Select()
          ' Nothing is passed for sender and e because the click handler does not read them; it
          ' checks the Full permission again itself.
          _cfg.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
        End If
      ElseIf e.KeyCode = Keys.F11 Then
        _cfg.fields.MainCancelButton.Highlight()
      ElseIf (e.Alt And e.KeyCode = Keys.C) Then
        If _cfg.fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Full Then
          _cfg.fields.MainCancelButton.Select()
          _cfg.BusinessLogic.CancelButton_Click(Nothing, Nothing)
        End If
      End If
    End With
  End Sub

#End Region

#Region "Control Event Handlers"

  ''' <summary>
  ''' A client change marks the form dirty and recomputes permissions. The Finally block names this
  ''' handler in the critical error report when the abort flag was set.
  ''' </summary>
  Public Sub ClientIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
    Try
      With _cfg.Fields

        'REFRESH
        _cfg.DataBinder.IsDirty = True

        Main_RefreshControlPermissions(Nothing)
      End With
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg, , , "ClientIDComboBox_SelectedValueChanged")
      End If
    End Try
  End Sub

  ''' <summary>
  ''' Follows the same dirty-and-recompute path as the client combo box, under its own name in error
  ''' reports.
  ''' </summary>
  Public Sub EndClientIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
    Try
      With _cfg.Fields

        'REFRESH
        _cfg.DataBinder.IsDirty = True

        Main_RefreshControlPermissions(Nothing)
      End With
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg, , , "EndClientIDComboBox_SelectedValueChanged")
      End If
    End Try
  End Sub

  ''' <summary>
  ''' Typing a name dirties the form and can also make it valid, since Main_IsValid checks only this
  ''' textbox.
  ''' </summary>
  Public Sub NewProductNameTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
    Try
      With _cfg.Fields

        'REFRESH
        _cfg.DataBinder.IsDirty = True

        Main_RefreshControlPermissions(Nothing)
      End With
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg, , , "NewProductNameTextBox_TextChanged")
      End If
    End Try
  End Sub

#End Region

#Region "Control Permissions"

  ''' <summary>
  ''' Save gets Full only when the form is dirty and Main_IsValid passes, otherwise Read. For
  ''' example, right after a load IsDirty is False, so save shows Read and cancel keeps its reset
  ''' caption. Cancel is always left Full so the dialog can still be closed.
  ''' </summary>
  Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)
    ' Static keeps the last dirty value between calls on this instance, so the block below runs
    ' only when dirtiness changes.
    Static _previous_IsDirty As Boolean

    Dim isFormValid As Boolean
    Dim isDependantValid As Boolean = True
    Dim isDirty As Boolean
    Dim saveControlPermission As PermissionType
    Dim cancelControlPermission As PermissionType
    With _cfg.Fields
      isDirty = _cfg.DataBinder.IsDirty

      'MAIN SAVE
      isFormValid = Main_IsValid()
      Dim isAllValid As Boolean = isDependantValid And isFormValid


      'UPDATE PERMISSIONS
      If isDirty <> _previous_IsDirty Then
        _previous_IsDirty = isDirty

        'UPDATE PERMISSIONS
        If isDirty Then
          saveControlPermission = PermissionType.Off
          cancelControlPermission = PermissionType.Read
        Else
          saveControlPermission = PermissionType.Full
          cancelControlPermission = PermissionType.Full
        End If
      End If

      'SAVE BUTTON
      If isDirty AndAlso isAllValid = True Then
        .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Full
      Else
        .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Read
      End If

      'CANCEL BUTTON
      If Not isDirty Then
        .MainCancelButton.ResetCaption()
      Else
        .MainCancelButton.Caption = "&Cancel"
      End If
      .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Full

    End With

  End Sub

#End Region

#Region "Form Data Binding"

  ''' <summary>
  ''' Requires only a non-Nothing new product name; the client and end client selections are not
  ''' checked here.
  ''' </summary>
  Public Function Main_IsValid() As Boolean
    With _cfg.fields
      If .NewProductNameTextBox.Value Is Nothing Then
        Return False
      End If
      Return True
    End With
  End Function

#End Region

#Region "Component Refresh"

  ''' <summary>
  ''' A missing ProductID means a new record, so Add and Edit always come out opposite.
  ''' </summary>
  Protected Function GetState() As State
    With _cfg.fields
      Dim isNew As Boolean = Not (.ProductID.HasValue)
      Return New State(isNew, Not (isNew))
    End With
  End Function

  Public Sub RefreshState()
    Try
      With _cfg.Fields
        Dim currentState As State = GetState()
        Dim modalPermissionType As PermissionType

        'MainSaveButton
        .MainSaveButton.ControlPermissions.ResetState()
        .MainSaveButton.ControlPermissions.ApplyPermissionType()

      End With

    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg, , , "RefreshState")
      End If
    End Try

  End Sub

#End Region

#Region "Control Event Handlers"

  ''' <summary>
  ''' Returns quietly if save isn't Full or PreSave rejects. With the default IsCloseOnSave of True,
  ''' a successful save only sets DialogResult to OK. Otherwise the screen reloads either the copied
  ''' product, whose id Main_Save put in ProductID, or, with IsResetOnSave, the originally spawned
  ''' product.
  ''' </summary>
  Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
    Dim ok As Boolean = True
    ' isExit is never changed, so the two blocks below depend only on ok.
    Dim isExit As Boolean = True

    Dim guiState As Boolean = False

    With _cfg.Fields

      If .MainSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.Full Then Return
      If Not _cfg.DataBinder.Main_PreSave() Then Return

      'SAVE
      ok = _cfg.DataBinder.Main_Save()

      If ok Then
        guiState = True
      End If

      If ok And isExit Then
        If _cfg.IsCloseOnSave Then
          _cfg.DialogForm.DialogResult = Windows.Forms.DialogResult.OK
        Else
          If Not _cfg.IsResetOnSave Then
            ' Clearing IsInitialised makes RefreshControls reset the fields and reload from
            ' SpawnParameters.ProductID, which is pointed at the saved product first.
            _cfg.IsInitialised = False
            _cfg.SpawnParameters.ProductID = .ProductID
            _cfg.Refresh()
          End If
        End If

      End If

      If ok And isExit Then
        If _cfg.IsResetOnSave Then
          _cfg.IsInitialised = False
          _cfg.Refresh()
        End If
      End If

    End With
  End Sub

  ''' <summary>
  ''' Only sets DialogResult to Cancel, without asking about unsaved edits.
  ''' </summary>
  Public Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As EventArgs)
    With _cfg.Fields
      _cfg.DialogForm.DialogResult = DialogResult.Cancel
    End With
  End Sub

#End Region

End Class

End Namespace
