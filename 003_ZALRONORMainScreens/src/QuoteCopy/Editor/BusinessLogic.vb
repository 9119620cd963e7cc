' Drives the Copy Quote editor dialog: keyboard shortcuts, reactions to field changes, whether
' Save is allowed, and the save and cancel flow, all working through the Configuration passed to
' the constructor. Each field-change handler marks the DataBinder dirty and calls
' Main_RefreshControlPermissions. That method allows saving only when Main_IsValid finds a client,
' a quote-by and a quote date. Saving runs the DataBinder pre-save and save, then Main_PostSave
' sets the quote's status, and the dialog closes or reloads depending on the Configuration flags.
' The change handlers and RefreshState send failures to SetAbortAndClose and show a critical error
' when the abort flag is set.
Imports ZALRONOR.Common
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings

Namespace QuoteCopy.Editor
Public Class BusinessLogic
#Region " Constructors "
  ''' <summary>
  ''' Shared screen configuration that gives access to the fields, data binder, dialog form and
  ''' abort-and-close state used throughout this class.
  ''' </summary>
  Private ReadOnly _cfg As Configuration
  Public Sub New(config As Configuration)
    Me._cfg = config
  End Sub
#End Region

#Region " Screen State "
  ''' <summary>
  ''' Derives the screen mode from the quote key: no QuoteID means Add and a QuoteID means Edit, so
  ''' exactly one of the two flags is True.
  ''' </summary>
  Protected Function GetState() As State

    Dim screenFields As Fields = Me._cfg.Fields

    Return New State(
      Not screenFields.QuoteID.HasValue, ' Add
      screenFields.QuoteID.HasValue) ' Edit


  End Function

  Public Sub RefreshState()

    Try
      Dim screenFields As Fields = Me._cfg.Fields
      Dim screenState As State = Me.GetState

      ' Resets the save button's dynamic permission and applies it again, so what the button shows
      ' follows the modal permission last set by Main_RefreshControlPermissions.
      screenFields.MainSaveButton.ControlPermissions.ResetState()
      screenFields.MainSaveButton.ControlPermissions.ApplyPermissionType()

    Catch ex As Structures.ScreenDataException
      Me._cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      Me._cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
    Finally
      ' Runs whether or not an exception occurred, so an abort flag set earlier also triggers the
      ' critical-error path.
      If Me._cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(Me._cfg, Nothing)
    End Try
  End Sub
#End Region

#Region " KeyDown "
  ''' <summary>
  ''' Maps the screen shortcuts: F7 and F8 move focus backward and forward through tab stops, F11
  ''' and F12 highlight Cancel and Save, and Alt+C and Alt+S invoke them.
  ''' </summary>
  Public Sub KeyDown(e As KeyEventArgs)

    If e.KeyCode = Keys.F7 Then
      Me._cfg.SelectNextControl(Me._cfg.Screen.ActiveControl, False)
    ElseIf e.KeyCode = Keys.F8 Then
      Me._cfg.SelectNextControl(Me._cfg.Screen.ActiveControl, True)
    ElseIf e.KeyCode = Keys.F12 Then
      Me._cfg.Fields.MainSaveButton.Highlight()
    ElseIf e.Alt And e.KeyCode = Keys.S Then

      With Me._cfg
        ' Alt+S saves only when the save button currently has Edit permission, so the shortcut
        ' respects the same denial that invalid input puts on the button; the button is selected
        ' first so that focus moves to it as it would on a click.
        If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Edit Then
          .Fields.MainSaveButton.Select()
          .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
        End If
      End With

    ElseIf e.KeyCode = Keys.F11 Then
      Me._cfg.Fields.MainCancelButton.Highlight()
    ElseIf e.Alt And e.KeyCode = Keys.C Then

      With Me._cfg
        ' Same permission guard as Alt+S, applied to the Cancel button before cancelling.
        If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Edit Then
          .Fields.MainCancelButton.Select()
          .BusinessLogic.CancelButton_Click(Nothing, Nothing)
        End If
      End With

    End If

  End Sub
#End Region

#Region " Control Changed Events "
  ''' <summary>
  ''' The selected client drives the contact list. The contact combo is cleared first so it never
  ''' keeps a contact from the previous client. It is then reloaded for the new client, or made
  ''' read-only when no client is chosen.
  ''' </summary>
  Public Sub ClientIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

    '-------------------------------------------------------------------------------------
    ' Dependent Data Processing
    '-------------------------------------------------------------------------------------

    Try
      With Me._cfg.Fields

        '-------------------------------------------------------------------------------------
        ' CLEAR Dependent Controls
        '-------------------------------------------------------------------------------------

        .ClientContactIDComboBox.SelectedValue = New Integer?
        '-------------------------------------------------------------------------------------
        ' POPULATE Dependent Controls
        '-------------------------------------------------------------------------------------

        If .ClientIDComboBox.SelectedValue Is Nothing = False Then
          .ClientContactIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Edit
          'SCREEN DATA 
          SCREENDATA.ClientContactIDComboBox_CACHEITEM = Helpers.RENNONOR.DataLayer.Contact_SimpleList.Get(.ClientIDComboBox.SelectedValue, Nothing, .QuoteID Is Nothing, Nothing)

          ' A failed load becomes a ScreenDataException, which the Catch below turns into
          ' abort-and-close.
          If SCREENDATA.ClientContactIDComboBox_CACHEITEM.Success = False Then
            Throw New Structures.ScreenDataException(SCREENDATA.ClientContactIDComboBox_CACHEITEM, False)
          End If

          ' Sets the suppress-events flag around the programmatic fill and clears it straight
          ' after, so reactions tied to that flag stay quiet while the combo is loaded.
          WFSV.IsSuppressEvents = True
          .ClientContactIDComboBox.Initialize(SCREENDATA.ClientContactIDComboBox_CACHEITEM.Data, DAL.Silos.Contact_SimpleList.Fields.CONTACTID, DAL.Silos.Contact_SimpleList.Fields.CONTACTSHORTNAME)
          WFSV.IsSuppressEvents = False
        Else
          ' With no client there are no contacts to choose, so the contact combo is made
          ' read-only.
          .ClientContactIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
        End If

        '-------------------------------------------------------------------------------------
        ' DIRTY our data binding object
        '-------------------------------------------------------------------------------------

        Me._cfg.DataBinder.IsDirty = True

        '-------------------------------------------------------------------------------------
        ' REFRESH the control Permissions and state
        '-------------------------------------------------------------------------------------

        Me.Main_RefreshControlPermissions(Nothing)

      End With
    Catch ex As Structures.ScreenDataException
      Me._cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      Me._cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
    Finally
      If Me._cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(Me._cfg, Nothing)
    End Try
  End Sub
  ''' <summary>
  ''' Quote-by, date and contact changes load nothing dependent. They only mark the binder dirty,
  ''' which makes the next Configuration.Refresh reload the controls, and then recompute whether
  ''' Save is allowed.
  ''' </summary>
  Public Sub QuoteByUIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
    Try
      With Me._cfg.Fields

        '-------------------------------------------------------------------------------------
        ' DIRTY our data binding object
        '-------------------------------------------------------------------------------------

        Me._cfg.DataBinder.IsDirty = True

        '-------------------------------------------------------------------------------------
        ' REFRESH the control Permissions and state
        '-------------------------------------------------------------------------------------

        Me.Main_RefreshControlPermissions(Nothing)

      End With
    Catch ex As Structures.ScreenDataException
      Me._cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      Me._cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
    Finally
      If Me._cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(Me._cfg, Nothing)
    End Try
  End Sub
  ''' <summary>
  ''' Clearing the date makes Main_IsValid return False, so this refresh then denies Save.
  ''' </summary>
  Public Sub QuoteDateDatePicker_ValueChanged(sender As Object, e As EventArgs)
    Try
      With Me._cfg.Fields

        '-------------------------------------------------------------------------------------
        ' DIRTY our data binding object
        '-------------------------------------------------------------------------------------

        Me._cfg.DataBinder.IsDirty = True

        '-------------------------------------------------------------------------------------
        ' REFRESH the control Permissions and state
        '-------------------------------------------------------------------------------------

        Me.Main_RefreshControlPermissions(Nothing)

      End With
    Catch ex As Structures.ScreenDataException
      Me._cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      Me._cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
    Finally
      If Me._cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(Me._cfg, Nothing)
    End Try
  End Sub
  ''' <summary>
  ''' The contact is optional for saving: Main_IsValid does not check it, so this refresh leaves
  ''' Save in the state the other fields give it.
  ''' </summary>
  Public Sub ClientContactIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

    '-------------------------------------------------------------------------------------
    ' Dependent Data Processing
    '-------------------------------------------------------------------------------------

    Try
      With Me._cfg.Fields

        '-------------------------------------------------------------------------------------
        ' DIRTY our data binding object
        '-------------------------------------------------------------------------------------

        Me._cfg.DataBinder.IsDirty = True

        '-------------------------------------------------------------------------------------
        ' REFRESH the control Permissions and state
        '-------------------------------------------------------------------------------------

        Me.Main_RefreshControlPermissions(Nothing)

      End With
    Catch ex As Structures.ScreenDataException
      Me._cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      Me._cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
    Finally
      If Me._cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(Me._cfg, Nothing)
    End Try
  End Sub
#End Region

#Region " Main Control Permissions "
  ''' <summary>
  ''' Remembers the enabled flag from the previous call so the retain-permission branch runs only
  ''' when the flag changes; it starts False, so the first call takes that branch.
  ''' </summary>
  Dim _main_IsControlEnabled As Boolean
  ''' <summary>
  ''' Sets the modal permissions: Save gets Edit only when a row is selected and Main_IsValid
  ''' passes, otherwise Denied, and Cancel gets Edit. For example, with a client and a quote-by
  ''' chosen but no date, Main_IsValid is False and Save is Denied.
  ''' </summary>
  Public Sub Main_RefreshControlPermissions(interactionType As UserInteractionType, Optional gridName As String = Nothing)
    Dim trueRetainPermissionType As PermissionType
    Dim falseRetainPermissionType As PermissionType
    Dim isRowSelected As Boolean = True
    With Me._cfg.Fields
      Dim main_IsControlEnabled As Boolean = True
      ' MAIN CONTROLS 
      Dim _controlEnabled As Boolean = isRowSelected And Me.Main_IsValid

      ' MODAL CONTROL PERMISSIONS EVENT
      If Not (main_IsControlEnabled = Me._main_IsControlEnabled) Then
        Me._main_IsControlEnabled = main_IsControlEnabled
        If main_IsControlEnabled Then
          trueRetainPermissionType = PermissionType.ReadOnly
          falseRetainPermissionType = PermissionType.Denied
        Else
          trueRetainPermissionType = PermissionType.Edit
          falseRetainPermissionType = PermissionType.Edit
        End If
      End If

      'MAIN CONTROLS 
      If main_IsControlEnabled = True AndAlso _controlEnabled = True Then
        .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Edit
      Else
        .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Denied
      End If

      ' MODAL CONTROL PERMISSIONS EVENT
      If main_IsControlEnabled = False Then
        .MainCancelButton.ResetCaption()
      Else
        .MainCancelButton.Caption = "&Cancel"
      End If
      .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Edit

    End With
  End Sub

  ''' <summary>
  ''' Required fields for saving are the client, the quote-by and the quote date; the first empty
  ''' one returns False.
  ''' </summary>
  Public Function Main_IsValid() As Boolean
    With Me._cfg.Fields
      If .ClientIDComboBox.SelectedValue Is Nothing Then Return False
      If .QuoteByUIDComboBox.SelectedValue Is Nothing Then Return False
      If .QuoteDateDatePicker.Value Is Nothing Then Return False
      Return True
    End With
  End Function
#End Region

#Region " Save / Cancel "
  Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
    Dim result As Boolean = True
    Dim isFieldValidationSuccess As Boolean = True
    Dim isPostSave As Boolean = False
    With Me._cfg.Fields

      ' Nothing is written unless Save currently has Edit permission and the binder's pre-save
      ' check passes.
      If Not .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Edit Then Exit Sub
      If Not Me._cfg.DataBinder.Main_PreSave() Then Exit Sub

      result = Me._cfg.DataBinder.Main_Save()
      If result Then isPostSave = True

      If result And isFieldValidationSuccess Then
        ' With IsCloseOnSave, the Configuration default, the dialog returns OK. Otherwise, unless
        ' a reset follows, the screen reloads the saved quote by passing its QuoteID through
        ' SpawnParameters and refreshing while uninitialised.
        If Me._cfg.IsCloseOnSave Then
          Me._cfg.DialogForm.DialogResult = DialogResult.OK
        Else
          If Not Me._cfg.IsResetOnSave Then
            Me._cfg.IsInitialised = False
            Me._cfg.SpawnParameters.QuoteID = .QuoteID
            Me._cfg.Refresh()
          End If
        End If
      End If

      ' Setting DialogResult does not end this handler, so the status update still runs after a
      ' successful save even on the close path.
      If isPostSave Then Me._cfg.BusinessLogic.Main_PostSave()

      ' Reset path: clearing IsInitialised makes Refresh reload the controls instead of reusing
      ' the current data.
      If (result And isFieldValidationSuccess) AndAlso Me._cfg.IsResetOnSave Then
        Me._cfg.IsInitialised = False
        Me._cfg.Refresh()
      End If

    End With
  End Sub

  Public Sub CancelButton_Click(sender As Object, e As EventArgs)
    With Me._cfg.Fields
      ' Setting DialogResult to Cancel closes the modal dialog without saving.
      Me._cfg.DialogForm.DialogResult = DialogResult.Cancel
    End With
  End Sub

  ''' <summary>
  ''' Sets the saved quote's status through Quote_SetStatus. It shows a message and returns False if
  ''' QuoteID is missing or the call fails.
  ''' </summary>
  Friend Function Main_PostSave() As Boolean
    With Me._cfg.Fields
      Dim quoteIDValue As Integer? = .QuoteID
      If quoteIDValue Is Nothing Then
        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK("Post Save Field QuoteID is NULL", False) : Return False
      End If
      Dim result As Boolean = True

      Dim quote_SetStatusResult As DAL.Framework.ProcResult = Helpers.RENNONOR.DataLayer.Quote_SetStatus.Execute(.QuoteID, New Integer?)
      If Not quote_SetStatusResult.Success Then
        result = False
        ' Only non-validation failures are logged; validation failures just show their user
        ' message.
        If quote_SetStatusResult.IsNotValidation Then
          MainForm.LogScreenProcResultError(quote_SetStatusResult)
        End If
        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(quote_SetStatusResult.UserErrorMessage, False)
      End If

      Return result
    End With
  End Function
#End Region

End Class

''' <summary>
''' Immutable snapshot of the screen mode, built by GetState.
''' </summary>
Public Structure State
  Public ReadOnly Property Add As Boolean
  Public ReadOnly Property Edit As Boolean
  Public Sub New(Add As Boolean,
                 Edit As Boolean)
    Me.Add = Add
    Me.Edit = Edit
  End Sub
End Structure
End Namespace
