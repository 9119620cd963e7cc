' Handles user input for the quote version editor: keyboard shortcuts, change events on the quote
' and date inputs, and the save and cancel buttons. Each input change marks the data binder dirty
' and recomputes the save button's permission from Main_IsValid, so save becomes selectable only
' when both a quote and a date are present. Saving runs the data binder's pre-save and save steps,
' then Main_PostSave sets the quote's status through the data layer, and the screen either closes,
' reloads the saved quote or resets. The event handlers route failures into the configuration's
' abort-and-close state and raise a critical screen error once that flag is set.
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security

Namespace QuoteVersion.Editor
Public Class BusinessLogic
	Private ReadOnly _cfg As Configuration

	Public Sub New (ByVal config As Configuration) 
		_cfg = config
	End Sub

	''' <summary>
	''' F7 and F8 move focus backward and forward from the active control, while F11 and F12 only
	''' highlight cancel and save. Alt+S and Alt+C select the button and run its handler, but only
	''' while that button is selectable.
	''' </summary>
	Public Sub KeyDown(e As KeyEventArgs)
        
        With _cfg
            
            If (e.KeyCode = Keys.F7)
                .SelectNextControl (.Screen.ActiveControl, False)
            ElseIf (e.KeyCode = Keys.F8)
                .SelectNextControl (.Screen.ActiveControl, True)
            ElseIf (e.KeyCode = Keys.F12)
                .Fields.MainSaveButton.Highlight()
            ElseIf ((e.Alt) And (e.KeyCode = Keys.S))
                If (.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Selectable)
                    .Fields.MainSaveButton.Select()
                     ' Sender and event args are passed as Nothing; the save handler does not read
                     ' them and checks the button's permission again itself.
                     .BusinessLogic.MainSaveButton_Click (Nothing, Nothing)
                End If
            ElseIf (e.KeyCode = Keys.F11)
                .Fields.MainCancelButton.Highlight()
            ElseIf ((e.Alt) And (e.KeyCode = Keys.C))
                If (.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Selectable)
                    .Fields.MainCancelButton.Select()
                    .BusinessLogic.CancelButton_Click (Nothing, Nothing)
                End If
            End If

        End With
    
    End Sub


    ''' <summary>
    ''' Any change to the quote selection marks the form dirty and re-evaluates permissions, so the
    ''' save button tracks whether the inputs are complete.
    ''' </summary>
    Public Sub QuoteByUIDComboBox_SelectedValueChanged (sender As Object, e As EventArgs)

        Try
            
            With _cfg.Fields

                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions (UserInteractionType.DataEntry)

            End With
        
        Catch ex As Common.Structures.ScreenDataException
            ' Screen data errors keep their own error type and user message, while any other
            ' exception is reported with code 19 and its stack trace.
            _cfg.SetAbortAndClose (CInt(ex.ErrorType), ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose (19, ex.Message, ex.StackTrace)
        Finally
            
            ' This runs whether or not an exception occurred, so an abort flag that was already
            ' set on the configuration also triggers the critical error here.
            If _cfg.IsAbortAndClose
                MainForm.ScreenCriticalError (_cfg)
            End If
        
        End Try

    End Sub


    ''' <summary>
    ''' Mirrors the quote selection handler, so a date change has the same effect on the dirty flag
    ''' and on the save permission.
    ''' </summary>
    Public Sub QuoteDateDatePicker_ValueChanged (sender As Object, e As EventArgs)

        Try
            
            With _cfg.Fields

                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions (UserInteractionType.DataEntry)

            End With
        
        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose (CInt(ex.ErrorType), ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose (19, ex.Message, ex.StackTrace)
        Finally
            
            If _cfg.IsAbortAndClose
                MainForm.ScreenCriticalError (_cfg)
            End If
        
        End Try

    End Sub


    ''' <summary>
    ''' fieldsAspect is always True and fieldsValid starts True, so the save button's modal
    ''' permission is Selectable exactly when Main_IsValid returns True, and ReadOnly otherwise. The
    ''' cancel button is always left Selectable with the caption &amp;Cancel.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions (ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)

        Dim fieldsValid As Boolean = True

        With _cfg.Fields
            
            Dim fieldsAspect   = True
            Dim fieldsValidity = fieldsValid And Main_IsValid()
            
            ' A Static local keeps its value between calls on this instance and starts False, so
            ' the first call enters the branch below and later calls skip it.
            Static fieldAspect As Boolean

            Dim inactivePermissionType As PermissionType
            Dim modalPermissionType As PermissionType
            
            If (fieldsAspect <> fieldAspect)

                fieldAspect = fieldsAspect

                If (fieldsAspect)
                    inactivePermissionType = PermissionType.Editable
                    modalPermissionType = PermissionType.ReadOnly
                Else
                    inactivePermissionType = PermissionType.Selectable
                    modalPermissionType = PermissionType.Selectable
                End If

            End If

            If ((fieldsAspect) AndAlso (fieldsValidity))
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Selectable
            Else
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
            End If

            If Not fieldsAspect
                .MainCancelButton.ResetCaption()
            Else
                ' The caption's C matches the Alt+C shortcut that KeyDown handles.
                .MainCancelButton.Caption = "&Cancel"
            End If

            .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Selectable

        End With

    End Sub


    ''' <summary>
    ''' Returns False when the quote combo has no selected value or the date picker has no value.
    ''' For example, a chosen quote with an empty date gives False, which keeps save ReadOnly.
    ''' </summary>
    Public Function Main_IsValid () As Boolean

        With _cfg.Fields
            
            If Not .QuoteByUIDComboBox.SelectedValue.HasValue
                Return False
            ElseIf Not .QuoteDateDatePicker.Value.HasValue
                Return False
            End If

            Return True

        End With

    End Function


    ''' <summary>
    ''' The first flag is True when there is no QuoteID and the second is True when one exists, so
    ''' exactly one of the two is set.
    ''' </summary>
    Protected Function GetState () As State
        
        With _cfg.Fields
             Return New State (Not .QuoteID.HasValue, .QuoteID.HasValue)
        End With

    End Function


    Public Sub RefreshState ()
    
        Try

            Dim state As State

            With _cfg.Fields

                state = GetState()
                
                ' Clears the save button's stored state before its permission type is applied
                ' again, so the applied state starts from a fresh reset.
                .MainSaveButton.ControlPermissions.ResetState()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()

            End With
        
        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose (CInt(ex.ErrorType), ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose (19, ex.Message, ex.StackTrace)
        Finally
            
            If _cfg.IsAbortAndClose
                MainForm.ScreenCriticalError (_cfg)
            End If
        
        End Try

    End Sub


    ''' <summary>
    ''' Does nothing unless the save button is selectable; this same check guards the Alt+S path
    ''' from KeyDown.
    ''' </summary>
    Public Sub MainSaveButton_Click (sender As Object, e As EventArgs)

        Dim isSaved As Boolean = True
        Dim inputPassed As Boolean = True
        Dim contentsModified As Boolean = False

        With _cfg.Fields

            If (.MainSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.Selectable)
                Exit Sub
            End If

            ' A False pre-save result stops the save before Main_Save is called.
            If Not (_cfg.DataBinder.Main_PreSave())
                Exit Sub
            End If
            
            isSaved = _cfg.DataBinder.Main_Save()
            
            If (isSaved)
                contentsModified = True
            End If
            
            If (isSaved) AndAlso (inputPassed)
                ' Close-on-save takes priority. Otherwise, unless reset-on-save is set, the screen
                ' re-initialises and reloads with QuoteID copied into the spawn parameters, so it
                ' reopens on the record just saved.
                If _cfg.IsCloseOnSave
                    _cfg.DialogForm.DialogResult = DialogResult.OK
                ElseIf Not _cfg.IsResetOnSave

                    _cfg.Initialise(_cfg.SpawnParameters)
                    ' The With target was evaluated once on entering the block, so .QuoteID reads
                    ' from the Fields object that was current when the click began, even after
                    ' Initialise has run.
                    _cfg.SpawnParameters.QuoteID = .QuoteID
                    _cfg.Refresh()

                End If
            End If
            
            ' The post-save status update runs after the close or reload decision, and only when
            ' the save succeeded.
            If (contentsModified)
                _cfg.BusinessLogic.Main_PostSave()
            End If

            ' Reset-on-save re-initialises from the spawn parameters without first copying the
            ' saved QuoteID into them.
            If (isSaved) AndAlso (inputPassed) AndAlso (_cfg.IsResetOnSave)
                _cfg.Initialise(_cfg.SpawnParameters)
                _cfg.Refresh()
            End If

        End With
    
    End Sub


    Public Sub CancelButton_Click (sender As Object, e As EventArgs)

        With _cfg.Fields
        
            ' Setting DialogResult on the dialog form is how both cancel and close-on-save end the
            ' dialog.
            _cfg.DialogForm.DialogResult = DialogResult.Cancel

        End With
    
    End Sub


    Friend Function Main_PostSave() As Boolean

        With _cfg.Fields
        
            ' Needs a QuoteID from the save; without one it shows a message and returns False
            ' without calling the data layer.
            If Not .QuoteID.HasValue
                MessageBoxHelper.ShowOK( "Post Save Field QuoteID is NULL", False)
                Return False
            End If
            Dim successful As Boolean = True
            ' Quote_SetStatus receives the saved QuoteID and Nothing for its second argument.
            Dim procResult As ProcResult = RENNONOR.DataLayer.Quote_SetStatus.Execute( .QuoteID, Nothing)
            If Not procResult.Success
                successful = False
                ' Only failures that are not validation failures are logged, but the user error
                ' message is shown for every failure.
                If procResult.IsNotValidation
                    MainForm.LogScreenProcResultError (procResult)
                End If

                MessageBoxHelper.ShowOK( procResult.UserErrorMessage, False)

            End If
            Return successful

        End With

    End Function


End Class
End Namespace
