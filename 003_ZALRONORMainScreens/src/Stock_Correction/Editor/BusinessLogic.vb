' Runs the stock correction dialog's screen logic. It handles shortcut keys, marks the data dirty
' when the actual quantity or notes change, and sets the Save and Cancel buttons from the dirty
' flag and the required fields. It also saves through the DataBinder and then runs two data-layer
' procedures. Every member works through the shared Configuration, which owns the Fields, the
' DataBinder and the dialog form. Any exception in an event handler or in RefreshState is recorded
' with SetAbortAndClose, and MainForm.ScreenCriticalError is called from Finally once the abort
' flag is set.
Option Explicit On
Option Infer Off

Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Security

Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Structures

Namespace Stock_Correction.Editor
    Public Class BusinessLogic

#Region " Member Variables "

        ''' <summary>
        ''' The Configuration shared by all parts of the screen; every field, binder and dialog
        ''' access goes through it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#End Region


        Public Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub


        ''' <summary>
        ''' F7 and F8 move focus backward and forward through tab stops, and F11 and F12 only
        ''' highlight the Cancel and Save buttons. Alt+C and Alt+S select the button and run its
        ''' click handler, but only when that button currently has FullAccess.
        ''' </summary>
        Public Sub KeyDown(ByVal e As KeyEventArgs)
            With _cfg
                If e.KeyCode = Keys.F7 Then
                    .SelectNextControl(_cfg.Screen.ActiveControl, False)
                ElseIf e.KeyCode = Keys.F8 Then
                    .SelectNextControl(_cfg.Screen.ActiveControl, True)
                ElseIf e.KeyCode = Keys.F12 Then
                    .Fields.MainSaveButton.Highlight()
                ElseIf e.Alt And e.KeyCode = Keys.S Then
                    If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.FullAccess Then
                        .Fields.MainSaveButton.Select()
                        ' The handler is called through the Configuration with Nothing arguments;
                        ' MainSaveButton_Click checks the permission again before saving.
                        .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                    End If
                ElseIf e.KeyCode = Keys.F11 Then
                    .Fields.MainCancelButton.Highlight()
                ElseIf e.Alt And e.KeyCode = Keys.C Then
                    If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.FullAccess Then
                        .Fields.MainCancelButton.Select()
                        .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If
                End If
            End With
        End Sub


#Region " Control Events "

        ''' <summary>
        ''' Any text change sets the dirty flag and recalculates button permissions, so Save becomes
        ''' available once the data is dirty and valid.
        ''' </summary>
        Public Sub ActualQtyTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.DataChanged)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        Public Sub NotesTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.DataChanged)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

#End Region

        ''' <summary>
        ''' Save gets FullAccess only when the data is both dirty and valid, otherwise ReadOnly. For
        ''' example, editing the notes while LocationNameTextBox has no value leaves Save ReadOnly.
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)
            Dim refresh As Boolean = True

            With _cfg.Fields
                ' A Static local in an instance method keeps its value per BusinessLogic instance
                ' across calls.
                Static lastDirty As Boolean
                Dim Dirty As Boolean = _cfg.DataBinder.IsDirty
                Dim IsValid As Boolean = refresh And Main_IsValid()
                Dim currentPermissionType As PermissionType

                ' master screen permissions:
                Dim newPermissionType As PermissionType
                If Dirty <> lastDirty Then
                    lastDirty = Dirty
                    If Dirty Then
                        currentPermissionType = PermissionType.NoAccess
                        newPermissionType = PermissionType.ReadOnly
                    Else
                        currentPermissionType = PermissionType.FullAccess
                        newPermissionType = PermissionType.FullAccess
                    End If
                End If

                If Dirty AndAlso IsValid Then
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.FullAccess
                Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
                End If

                ' The ampersand makes C the mnemonic, matching the Alt+C shortcut in KeyDown.
                If Dirty Then
                    .MainCancelButton.Caption = "&Cancel"
                Else
                    .MainCancelButton.ResetCaption()
                End If
                ' Cancel stays usable whether or not there are unsaved changes.
                .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.FullAccess

            End With
        End Sub

        ''' <summary>
        ''' A field counts as missing only when its Value is Nothing. ProductOptionNameTextBox is
        ''' not among the required fields.
        ''' </summary>
        Public Function Main_IsValid() As Boolean
            With _cfg.Fields
                If .LocationNameTextBox.Value Is Nothing Then
                    Return False
                ElseIf .ProductNameTextBox.Value Is Nothing Then
                    Return False
                ElseIf .StockLocationNameTextBox.Value Is Nothing Then
                    Return False
                ElseIf .StockQtyTextBox.Value Is Nothing Then
                    Return False
                ElseIf .ActualQtyTextBox.Value Is Nothing Then
                    Return False
                ElseIf .NotesTextBox.Value Is Nothing Then
                    Return False
                End If

                Return True
            End With
        End Function


#Region " State Machine "


        ''' <summary>
        ''' Exactly one flag is true: Add when no CurrentStockID is loaded, Edit when one is.
        ''' </summary>
        Protected Function GetState() As State
            With _cfg.Fields
                Return New State(Add:=Not .CurrentStockID.HasValue, Edit:=.CurrentStockID.HasValue)

            End With
        End Function


        ''' <summary>
        ''' Resets the Save button's permission state and reapplies it; the permissions then in
        ''' force come from the ModalPermissionType set by Main_RefreshControlPermissions.
        ''' </summary>
        Public Sub RefreshState()
            Try
                With _cfg.Fields
                    Dim currentState As State = GetState()

                    .MainSaveButton.ControlPermissions.ResetState()
                    .MainSaveButton.ControlPermissions.ApplyPermissionType()

                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub


#End Region

        Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            Dim savedOK As Boolean = True
            Dim isContinue As Boolean = True
            Dim isSaved As Boolean = False

            With _cfg.Fields

                ' This guard is needed because KeyDown can call this handler directly, not only
                ' through a button click.
                If .MainSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.FullAccess Then Return

                ' A False result from Main_PreSave stops the save before anything is written.
                If Not _cfg.DataBinder.Main_PreSave() Then Return

                savedOK = _cfg.DataBinder.Main_Save()
                If savedOK Then isSaved = True

                If savedOK And isContinue Then
                    If _cfg.IsCloseOnSave() Then
                        ' Setting DialogResult on the modal dialog closes it, but the rest of this
                        ' method still runs, including PostSave.
                        _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.OK
                    End If
                End If

                ' PostSave runs only after a successful Main_Save, so the stock procedures see the
                ' saved record.
                If isSaved Then _cfg.BusinessLogic.PostSave()

                ' When the dialog neither closes nor resets, the saved CurrentStockID is copied
                ' into SpawnParameters and the screen reloads. With the defaults from the
                ' Configuration constructor (close on save true, reset off) this branch is
                ' skipped.
                If savedOK And isContinue AndAlso Not _cfg.IsCloseOnSave() AndAlso Not _cfg.IsResetOnSave() Then
                    _cfg.IsInitialised = False
                    _cfg.SpawnParameters.CurrentStockID = .CurrentStockID
                    _cfg.Refresh()
                End If

                ' if reset on save ...
                If savedOK And isContinue AndAlso _cfg.IsResetOnSave Then
                    ' Clearing IsInitialised makes Configuration.Refresh reload the controls even
                    ' though the binder is no longer dirty.
                    _cfg.IsInitialised = False
                    _cfg.Refresh()
                End If
            End With
        End Sub

        Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            With _cfg.Fields

                ' Closes the dialog with Cancel at once; unsaved changes are not checked.
                _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.Cancel
            End With
        End Sub

        ''' <summary>
        ''' Runs both procedures in turn; a failure in the first does not stop the second. Each
        ''' failure shows its UserErrorMessage and is logged only when it is not a validation
        ''' failure. Returns False if either procedure failed.
        ''' </summary>
        Friend Function PostSave() As Boolean
            With _cfg.Fields
                Dim procResult As ProcResult
                Dim postOk As Boolean = True

                ' Populate Current Stock
                procResult = RENNONOR.DataLayer.Movement_PopulateCurrentStock.Execute(.LocationID, .ProductID, Nothing, .StockLocationID)
                If Not procResult.Success Then
                    postOk = False
                    If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
                    MessageBoxHelper.ShowOK(procResult.UserErrorMessage)
                End If

                ' Allocate Stock
                procResult = RENNONOR.DataLayer.StockAllocation_Correction.Execute(.CurrentStockID)
                If Not procResult.Success Then
                    postOk = False
                    If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
                    MessageBoxHelper.ShowOK(procResult.UserErrorMessage)
                End If

                Return postOk
            End With
        End Function

    End Class


End Namespace
