' Drives the accept-quote-and-create-job dialog by reacting to keys and field edits, deciding when
' Save is allowed, and running the save. Field change handlers mark the data binder dirty and
' recompute permissions, which enable Save only once a job is chosen. Saving runs in a fixed
' order: the data binder pre-save, a quote status update here, the data binder save, then either
' closing or refreshing the screen, and finally the confirmation message. Every handler routes
' exceptions into the configuration's abort flag and shows the critical error screen when that
' flag is set.
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers.RENNONOR.DataLayer
Imports ZALRONOR.Common.Structures
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports ZALRONOR.Common.Extensions

Namespace QuoteToJob.Editor

Public Class BusinessLogic
	
	private ReadOnly _cfg As Configuration
	Private _previousModalState As Boolean

	Public Sub New(config as Configuration)
		_cfg = config
	End Sub

    ''' <summary>
    ''' F7 and F8 move focus backward and forward through the tab stops, wrapping at the ends. F12
    ''' and F11 only highlight the buttons. Alt+S and Alt+C select and invoke the buttons directly,
    ''' but only when the button's current permission is Enabled, so the shortcuts cannot act on a
    ''' disabled button.
    ''' </summary>
    Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)

        'dual key exception handling objects, for NEXT IN TAB ORDER and PREV IN TAB ORDER to reduce arrow left and right required
        'changed to next and previous in the TAB order rather than in the screen position

        If e.KeyCode = Keys.F7 Then _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
        If e.KeyCode = Keys.F8 Then _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)

        If e.KeyCode = Keys.F12 Then _cfg.Fields.MainSaveButton.Highlight()
        If e.Alt And e.KeyCode = Keys.S Then
            If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                _cfg.Fields.MainSaveButton.Select()
                _cfg.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
            End If
        End If

        If e.KeyCode = Keys.F11 Then _cfg.Fields.MainCancelButton.Highlight()
        If e.Alt And e.KeyCode = Keys.C Then
            If _cfg.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                _cfg.Fields.MainCancelButton.Select()
                _cfg.BusinessLogic.CancelButton_Click(Nothing, Nothing)
            End If
        End If

    End Sub

	
            
    ''' <summary>
    ''' Any change of job marks the binder dirty, which also makes the next Refresh reload the
    ''' controls. It then recomputes permissions so Save follows whether a job is selected.
    ''' </summary>
    Public Sub JobByUIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields

				_cfg.DataBinder.IsDirty = true

				Main_RefreshControlPermissions(UserInteractionType.StateChange)

			End With
		Catch ex as ScreenDataException
			' Screen data errors keep their own error type and user message. Any other exception
			' is recorded as an unhandled screen error with its stack trace.
			_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)	
		Catch ex as Exception
    		_cfg.SetAbortAndClose( ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace )
    	Finally
    		' Finally runs whether or not an exception occurred, so an abort flag set anywhere
    		' earlier also brings up the critical error screen.
    		If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub
    
    ''' <summary>
    ''' Follows the same pattern as the job handler: a date change marks the data dirty and
    ''' recomputes permissions.
    ''' </summary>
    Public Sub StartDateDatePicker_ValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields

				_cfg.DataBinder.IsDirty = true

				Main_RefreshControlPermissions(UserInteractionType.StateChange)

			End With
		Catch ex as ScreenDataException
			_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)	
		Catch ex as Exception
    		_cfg.SetAbortAndClose( ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace )
    	Finally
    		If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

	
''' <summary>
''' Save's modal type is Enabled only when Main_IsValid holds; for example, with no job selected it
''' becomes Disabled. Cancel stays Enabled with the caption "&amp;Cancel", where the ampersand makes
''' C the access key, matching Alt+C in KeyDown. The new types take effect when RefreshState applies
''' the Save button permission.
''' </summary>
Public Sub Main_RefreshControlPermissions( ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)

	'Initialise Permissions
	Dim isEnabled As Boolean = True
	Dim modalPermissionType As PermissionType
	Dim modalPermissionTypeWithAddPermission As PermissionType
	With _cfg.Fields

		Dim isModalEnabled As Boolean = True

		'Set Whether Control Should Be Enabled For Editing
		Dim isValid As Boolean = isEnabled And Main_IsValid()

		'Only Run Business Code If Control State Has Changed
		If Not (isModalEnabled = _previousModalState) Then
			_previousModalState = isModalEnabled
			If isModalEnabled Then
				modalPermissionType = PermissionType.[ReadOnly]
				modalPermissionTypeWithAddPermission = PermissionType.Disabled
			Else
				modalPermissionType = PermissionType.Enabled
				modalPermissionTypeWithAddPermission = PermissionType.Enabled
			End If
		End If

		'MainSaveButton
		If isModalEnabled AndAlso isValid Then
			.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
		Else
			.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
		End If
		'MainCancelButton
		If Not isModalEnabled Then
			.MainCancelButton.ResetCaption()
		Else
			.MainCancelButton.Caption = "&Cancel"
		End If
		.MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
	End With
End Sub

''' <summary>
''' The screen is valid only when the job combo box has a selected value. The start date is not
''' checked.
''' </summary>
Public Function Main_IsValid() As Boolean
	With _cfg.Fields
        If Not .JobByUIDComboBox.SelectedValue.HasValue Then Return False
		Return True
	End With
End Function
	''' <summary>
	''' Exactly one flag is set: Add when there is no quote ID, and Edit when there is one.
	''' </summary>
	Protected Function GetState() As State

		'Structure to define State - Add/Edit Only, if desired this could be expanded to be Add/Edit/View
		With _cfg.Fields
			Return New State(Not .QuoteID.HasValue, .QuoteID.HasValue)
		End With

	End Function
	
Public Sub RefreshState()

	Try
	    With _cfg.Fields
			Dim screenState As State = GetState()

			' Resetting and reapplying the Save permission makes the button show the modal type
			' chosen in Main_RefreshControlPermissions. Refresh calls that method before this one.
			.MainSaveButton.ControlPermissions.ResetState()
			.MainSaveButton.ControlPermissions.ApplyPermissionType()

			
		End With
	Catch ex as ScreenDataException
		_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
	Catch ex as Exception
		_cfg.SetAbortAndClose( ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace )
	Finally
		If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
	End Try
	
End Sub

	''' <summary>
	''' Alt+S calls this with null arguments, so the Enabled check below also guards saves made by
	''' shortcut.
	''' </summary>
	Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)

		Dim isSuccess As Boolean = True
		Dim isSaveDataSuccess As Boolean = True
		Dim isPostSaveSuccess As Boolean = False

		With _cfg.Fields

			If Not .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then Exit Sub

			' Each pre-save step can cancel the save. The quote status is changed before the data
			' save, so a failed data save has to restore it right after.
			If Not _cfg.DataBinder.Main_PreSave() Then Exit Sub
			If Not _cfg.BusinessLogic.Main_PreSave() Then Exit Sub
			isSaveDataSuccess = _cfg.DataBinder.Main_Save()
			' A failed data save sets the status back from the data (Sent for a quote with no job).
			If Not isSaveDataSuccess Then ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Quote_SetStatus.Execute(.QuoteID, Nothing)

			If isSaveDataSuccess Then isPostSaveSuccess = True

			If isSaveDataSuccess And isSuccess Then

                ' With the constructor defaults (close on save true, reset false), the dialog
                ' result becomes OK. Otherwise the screen stays open and reloads with the same
                ' quote ID, because IsInitialised is cleared first.
                If _cfg.IsCloseOnSave Then
                    _cfg.DialogForm.DialogResult = DialogResult.OK
                ElseIf Not _cfg.IsResetOnSave Then

                    _cfg.IsInitialised = False

                    'set state params so is still view/edit mode
                    _cfg.SpawnParameters.QuoteID = .QuoteID

                    _cfg.Refresh()

                End If
			End If

			' The confirmation message comes after the close or refresh step, and only after a
			' successful data save.
			If isPostSaveSuccess Then
				_cfg.BusinessLogic.Main_PostSave()
			End If

			' Reset mode refreshes after the message and does not carry the quote ID forward.
			If isSaveDataSuccess And isSuccess AndAlso _cfg.IsResetOnSave Then
				_cfg.IsInitialised = False

				_cfg.Refresh()
			End If

		End With

	End Sub
	Public Sub CancelButton_Click(sender As Object, e As EventArgs)
       With _cfg.Fields

           _cfg.DialogForm.DialogResult = DialogResult.Cancel
       End With
    End Sub
	
    ''' <summary>
    ''' isSuccess never changes here, so the message always shows and the result is always True.
    ''' </summary>
    Friend Function Main_PostSave() As Boolean
        With _cfg.Fields

            Dim isSuccess As Boolean = True

            If isSuccess Then MessageBoxHelper.ShowOK("The Quote has been accepted and Job record(s) have been created from this Quote", False)
            Return isSuccess
        End With
    End Function
	
	
	Friend Function Main_PreSave() As Boolean

		With _cfg.Fields

			Dim result As ProcResult

			Dim isSuccess As Boolean = True

			' The status update runs as a data layer procedure before the data binder saves. On
			' failure, only non-validation errors are logged, the user always sees the message,
			' and returning False stops the save.
			result = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Quote_SetStatus.Execute(.QuoteID, 3)
			If Not result.Success Then
				isSuccess = False
				If result.IsNotValidation Then
					MainForm.LogScreenProcResultError(result)
				End If
				MessageBoxHelper.ShowOK(result.UserErrorMessage, False)
			End If

			Return isSuccess

		End With

	End Function


End Class

End Namespace
