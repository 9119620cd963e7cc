' Runs the job copy editor's screen logic: keyboard shortcuts, reactions to the client, job and
' contact combo boxes, Save permissions, and the save and cancel actions. Each combo handler marks
' the data binder dirty and then calls Main_RefreshControlPermissions, which enables Save only
' when Main_IsValid finds a client and a job chosen. The client handler also reloads the contact
' list for that client. Handlers record errors in the configuration's abort state and report them
' from Finally. Saving goes through the data binder's PreSave and Save before the screen closes,
' reloads or resets.
Imports System.ComponentModel
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Settings
Imports ZALRONOR.Common
Imports ZALRONOR.Common.Helpers

Imports RalnoRo.Reporting.Customisations

Namespace Job_Copy.Editor
Public Class BusinessLogic
    Private ReadOnly _cfg As Configuration

    Public Sub New(config As Configuration)
        _cfg = config
    End Sub
    
    ''' <summary>
    ''' Keys are checked in If/ElseIf order, so one press triggers at most one action. F12 and F11
    ''' only highlight Save and Cancel; Alt+S and Alt+C run them, but only while that button's
    ''' current permission is Enabled.
    ''' </summary>
    Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        With _cfg
            If e.KeyCode = Keys.F7 Then
                _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
            ElseIf e.KeyCode = Keys.F8 Then
                _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True) 
            ElseIf e.KeyCode = Keys.F12 Then
                _cfg.Fields.MainSaveButton.Highlight()
            ElseIf e.Alt And e.KeyCode = Keys.S Then
                If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                    ' The button is selected before its handler runs, and Nothing is passed for
                    ' sender and e because neither handler reads them.
                    .Fields.MainSaveButton.Select()
                    .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                End If
            ElseIf e.KeyCode = Keys.F11 Then
                _cfg.Fields.MainCancelButton.Highlight()
            ElseIf e.Alt And e.KeyCode = Keys.C Then
                If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                    .Fields.MainCancelButton.Select()
                    .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                End If
            End If
        End With

    End Sub
     Public Sub ClientIDComboBox_SelectedValueChanged(sender as Object, e As System.EventArgs) 
        Try
            With _cfg.fields

            ' The contact choice is cleared first, so a contact picked under the previous client
            ' does not stay selected after the client changes.
            .ClientContactIDComboBox.SelectedValue = Nothing
            If .ClientIDComboBox.SelectedValue.HasValue Then
                .ClientContactIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                 ' Loads the chosen client's contacts, with the third argument True when JobID has
                 ' no value; a failed load becomes a ScreenDataException, caught below.
                 SCREENDATA.ClientContactIDComboBox_CACHEITEM = RENNONOR.DataLayer.Contact_SimpleList.Get( .ClientIDComboBox.SelectedValue,  Nothing, Not .JobID.HasValue, Nothing)
                If Not SCREENDATA.ClientContactIDComboBox_CACHEITEM.Success Then
                    Throw New Structures.ScreenDataException(SCREENDATA.ClientContactIDComboBox_CACHEITEM, False)
                End If
                ' Events are suppressed only while the list is filled, then re-enabled before the
                ' dirty flag and permission refresh that follow.
                WFSV.IsSuppressEvents = True
                .ClientContactIDComboBox.Initialize(SCREENDATA.ClientContactIDComboBox_CACHEITEM.Data, DAL.Silos.Contact_SimpleList.Fields.CONTACTID, DAL.Silos.Contact_SimpleList.Fields.CONTACTSHORTNAME)
                WFSV.IsSuppressEvents = False
            Else
                ' With no client, the contact combo is disabled through its dependency permission
                ' and stays empty from the clear above.
                .ClientContactIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
            End If
            _cfg.DataBinder.IsDirty = True
            
            Main_RefreshControlPermissions(Nothing)
            End With 

        Catch ex As Structures.ScreenDataException
            ' Data errors keep their own error type, parameter text and user message; any other
            ' exception is recorded as ScreenUnhandledError with its stack trace.
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
        Finally
            ' Finally runs on every exit, so the critical-error report fires whenever the abort
            ' state is set, naming this handler.
            If _cfg.IsAbortAndClose() Then
            
            MainForm.ScreenCriticalError(_cfg, , ,  "ClientIDComboBox_SelectedValueChanged")
                
            End If
        End Try
    End Sub
     ''' <summary>
     ''' Choosing a job only marks the record dirty and re-evaluates Save, with the same error
     ''' handling as the client handler; the contact handler below works the same way.
     ''' </summary>
     Public Sub JobByUIDComboBox_SelectedValueChanged(sender as Object, e As System.EventArgs) 
        Try
            With _cfg.fields
            _cfg.DataBinder.IsDirty = True
            
            Main_RefreshControlPermissions(Nothing)
            End With 

        Catch ex As Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
        Finally
            If _cfg.IsAbortAndClose() Then
            
            MainForm.ScreenCriticalError(_cfg, , ,  "JobByUIDComboBox_SelectedValueChanged")
                
            End If
        End Try
    End Sub
     Public Sub ClientContactIDComboBox_SelectedValueChanged(sender as Object, e As System.EventArgs) 
        Try
            With _cfg.fields
            _cfg.DataBinder.IsDirty = True
            
            Main_RefreshControlPermissions(Nothing)
            End With 

        Catch ex As Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
        Finally
            If _cfg.IsAbortAndClose() Then
            
            MainForm.ScreenCriticalError(_cfg, , ,  "ClientContactIDComboBox_SelectedValueChanged")
                
            End If
        End Try
    End Sub
   
    ''' <summary>
    ''' With ModelState fixed at True, Save's modal permission follows Main_IsValid alone: a client
    ''' chosen with no job gives ModelDoesNotAllowSaveOrCancel, and both chosen gives Enabled.
    ''' Cancel is always set to Enabled.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(Optional ByVal userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType = RalnoRo.WinForms.Constants.UserInteractionType.None,  Optional ByVal gridName As String = Nothing) 
        Dim Enabled As Boolean = True
        ' Static, so the value persists between calls on this instance; it starts False, so the
        ' first call sees a change.
        Static LastModelState As Boolean
        
        Dim PermissionTypeSaveButton As PermissionType
        Dim PermissionTypeCancelButton As PermissionType

        With _cfg.fields
            Dim ModelState  As Boolean = True
            Dim Valid  As Boolean = Enabled AND Main_IsValid()
            if ModelState <> LastModelState then
                LastModelState = ModelState
                If ModelState Then
                    PermissionTypeSaveButton = PermissionType.Disabled
                    PermissionTypeCancelButton = PermissionType.ModelDoesNotAllowSaveOrCancel
                Else
                    PermissionTypeSaveButton = PermissionType.Enabled
                    PermissionTypeCancelButton = PermissionType.Enabled
                End If
            End If
            
                
            If ModelState AndAlso Valid Then
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.ModelDoesNotAllowSaveOrCancel
            End If
            
            If ModelState Then
                ' The ampersand makes C the caption's access key, matching the Alt+C shortcut in
                ' KeyDown.
                .MainCancelButton.Caption = "&Cancel"
            Else
                .MainCancelButton.ResetCaption()
            End If
            .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            
        End With
    End Sub
    ''' <summary>
    ''' Requires both a client and a job; the contact combo is not checked, so it may stay empty.
    ''' </summary>
    Public Function Main_IsValid() As Boolean
        With _cfg.Fields
            If Not .ClientIDComboBox .SelectedValue.HasValue Then
                Return False
            End If
           If Not .JobByUIDComboBox .SelectedValue.HasValue Then
                Return False
            End If
             Return True
        End With
    End Function
    Protected Function GetState() As State
        With _cfg.Fields
            Dim objReturn As New State(Not .JobID.HasValue, .JobID.HasValue)
            Return objReturn
        End With
    End Function
    Public Sub RefreshState()
        Try
            With _cfg.Fields
                Dim CurrentState As State = GetState()
                .MainSaveButton .ControlPermissions.ResetState()
                .MainSaveButton .ControlPermissions.ApplyPermissionType()
            End With
        Catch ex As Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
        Finally
            If _cfg.IsAbortAndClose() Then
                MainForm.ScreenCriticalError(_cfg, , , "RefreshState")
            End If
        End Try
    End Sub
    
    ''' <summary>
    ''' Re-checks that Save is Enabled, so both a click and the Alt+S path stop when it is not.
    ''' PreSave can veto before Main_Save runs, and a failed Main_Save leaves the screen as it is.
    ''' </summary>
    Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
        Dim main_ok As Boolean = True
        Dim ok As Boolean = True
        Dim SaveOccured As Boolean = False
        
        With _cfg.Fields
            If Not .MainSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
                Exit Sub
            End If
            If Not _cfg.DataBinder.Main_PreSave() Then
                Exit Sub
            End If
            
            main_ok = _cfg.DataBinder.Main_Save()
            If main_ok Then
                SaveOccured = True
            End If
            
            If main_ok And ok Then
                ' Close-on-save sets DialogResult to OK. Otherwise, unless reset-on-save applies,
                ' JobID is copied into the spawn parameters so that Refresh reloads the record
                ' just saved.
                If _cfg.IsCloseOnSave Then
                    _cfg.DialogForm.DialogResult = DialogResult.OK
                ElseIf Not _cfg.IsResetOnSave Then
                    _cfg.IsInitialised = False
                    _cfg.SpawnParameters.JobID = .JobID
                    
                    _cfg.Refresh()
                End If
            End If
            
            
            ' This check runs apart from the block above: with both IsCloseOnSave and
            ' IsResetOnSave set, DialogResult becomes OK and the screen is still reinitialised.
            ' Unlike the reload path, it does not copy JobID into the spawn parameters.
            If main_ok And ok AndAlso _cfg.IsResetOnSave Then
                
                _cfg.IsInitialised = False
                _cfg.Refresh()
                
            End If
            
        End With
    End Sub
    
      Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        With _cfg.Fields
            ' Sets DialogResult to Cancel straight away, without checking the dirty flag.
            _cfg.DialogForm.DialogResult = DialogResult.Cancel
            
        End With
    End Sub
End Class
End Namespace
