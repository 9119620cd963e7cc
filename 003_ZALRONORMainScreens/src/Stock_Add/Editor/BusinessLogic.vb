' Drives the stock-adding editor screen: keyboard shortcuts, change handlers for its five input
' fields, Save and Cancel permissions, validation and the save sequence. Each field handler marks
' the data binder dirty and then calls Main_RefreshControlPermissions, which uses Main_IsValid to
' decide whether Save may be used. The handlers route failures into SetAbortAndClose on the shared
' configuration object, and their Finally blocks report a critical error once that flag is set.
' Saving runs pre-save and save on the data binder, then PostSave, which calls two data-layer
' procedures with the saved field values. The screen is refreshed before or after PostSave
' depending on the reset option.
Option Explicit On
Option Infer Off
Option Strict Off

Imports System.ComponentModel
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls
Imports ZALRONOR.Common
Imports ZALRONOR.Common.Structures
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Enums
Imports RalnoRo.WinForms.Tabulator.Base
Imports RalnoRo.WinForms.Helpers

Namespace Stock_Add.Editor
Public Class BusinessLogic
    ''' <summary>
    ''' Shared screen configuration that gives access to the fields, data binder, dialog form and
    ''' save options; every member reads through it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

#Region "Constructor"

    Public Sub New(ByVal config As Configuration)
        _cfg = config
    End Sub

#End Region

    ''' <summary>
    ''' Maps keys: F7 moves focus backward and F8 forward from the active control. F12 and F11 call
    ''' Highlight on Save and Cancel, while Alt+S and Alt+C select the button and invoke its click
    ''' handler, but only when that button currently has ReadWrite permission.
    ''' </summary>
    Public Sub KeyDown(ByVal e As KeyEventArgs)

        With _cfg
        If e.KeyCode = Keys.F7 Then
            _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
        ElseIf e.KeyCode = Keys.F8 Then
            _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
        ElseIf e.KeyCode = Keys.F12 Then
            _cfg.Fields.MainSaveButton.Highlight()
        ElseIf e.Alt And e.KeyCode = Keys.S Then
            If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadWrite Then
                _cfg.Fields.MainSaveButton.Select()
                ' Passing Nothing for sender and args works because MainSaveButton_Click reads
                ' neither; it still rechecks the permission itself.
                _cfg.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
            End If
        ElseIf e.KeyCode = Keys.F11 Then
            _cfg.Fields.MainCancelButton.Highlight()
        ElseIf e.Alt And e.KeyCode = Keys.C Then
            If _cfg.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadWrite Then
                _cfg.Fields.MainCancelButton.Select()
                _cfg.BusinessLogic.CancelButton_Click(Nothing, Nothing)
            End If

        End If
        End With
    End Sub


#Region "LocationIDComboBox"


    ''' <summary>
    ''' Any location change counts as an edit. The dirty flag must be set before the refresh,
    ''' because Main_RefreshControlPermissions reads it to decide Save's permission and Cancel's
    ''' caption.
    ''' </summary>
    Public Sub LocationIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            With _cfg.Fields

                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(Nothing)

            End With
        Catch ex As ScreenDataException
            ' A ScreenDataException carries its own error type and user message; any other
            ' exception is recorded as ScreenUnhandledError with its stack trace.
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
        Finally
            ' Runs whether or not an exception occurred, so an abort flag set by either catch is
            ' reported before the handler returns.
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Stock_Add\Stock_Add.Editor\BusinessLogic.vb", "LocationIDComboBox_SelectedValueChanged")
            End If
        End Try
    End Sub

#End Region

#Region "ProductTypeIDComboBox"


    ''' <summary>
    ''' Changing the product type invalidates the chosen product. The selection is cleared, and then
    ''' either the product list is reloaded for the new type or the combo drops to Read when no type
    ''' is chosen.
    ''' </summary>
    Public Sub ProductTypeIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            With _cfg.Fields

                'Clear ProductIDComboBox when ProductTypeIDComboBox changes.
                .ProductIDComboBox.SelectedValue = Nothing

                'ProductIDComboBox permission depends on whether SelectedValue is set or not.
                If .ProductTypeIDComboBox.SelectedValue IsNot Nothing Then
                    .ProductIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadWrite

                    ' The first argument is True when there is no current stock ID, the same test
                    ' GetState uses for Add. The result is kept in SCREENDATA as the product
                    ' combo's cache item.
                    SCREENDATA.ProductIDComboBox_CACHEITEM = Helpers.RENNONOR.DataLayer.Product_SimpleList.Get(.CurrentStockID Is Nothing, .ProductTypeIDComboBox.SelectedValue)
                    ' A failed load raises ScreenDataException, which the catch below turns into
                    ' an abort-and-close.
                    If Not SCREENDATA.ProductIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.ProductIDComboBox_CACHEITEM, False)

                    ' The global suppression flag is set only while the combo's items are rebuilt,
                    ' and it is cleared straight after Initialize.
                    RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
                    .ProductIDComboBox.Initialize(SCREENDATA.ProductIDComboBox_CACHEITEM.Data, DAL.Silos.Product_SimpleList.Fields.PRODUCTID, DAL.Silos.Product_SimpleList.Fields.PRODUCTNAMEANDCODE)
                    RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
                Else
                    ' Without a type no product can be picked, so Main_IsValid keeps returning
                    ' False and Save stays unavailable.
                    .ProductIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Read
                End If


                'Set the IsDirty state.
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(Nothing)


            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Stock_Add\Stock_Add.Editor\BusinessLogic.vb", "ProductTypeIDComboBox_SelectedValueChanged")
            End If
        End Try
    End Sub

#End Region

#Region "StockLocationIDComboBox"


    ''' <summary>
    ''' Same pattern as the location handler: mark dirty, then re-evaluate the buttons.
    ''' </summary>
    Public Sub StockLocationIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            With _cfg.Fields

                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(Nothing)

            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Stock_Add\Stock_Add.Editor\BusinessLogic.vb", "StockLocationIDComboBox_SelectedValueChanged")
            End If
        End Try
    End Sub

#End Region

#Region "StockQtyTextBox"


    ''' <summary>
    ''' Fires on every text edit, so each keystroke marks the data dirty and re-evaluates Save.
    ''' </summary>
    Public Sub StockQtyTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            With _cfg.Fields

                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(Nothing)

            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Stock_Add\Stock_Add.Editor\BusinessLogic.vb", "StockQtyTextBox_TextChanged")
            End If
        End Try
    End Sub

#End Region

#Region "ProductIDComboBox"


    ''' <summary>
    ''' Picking a product may complete the required set, so Save's permission is recomputed here.
    ''' </summary>
    Public Sub ProductIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            With _cfg.Fields

                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(Nothing)

            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Stock_Add\Stock_Add.Editor\BusinessLogic.vb", "ProductIDComboBox_SelectedValueChanged")
            End If
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Last dirty value seen by Main_RefreshControlPermissions, used to detect transitions between
    ''' clean and dirty.
    ''' </summary>
    Private _isDirtyPrevState As Boolean

    ''' <summary>
    ''' Recomputes Save and Cancel from the dirty flag and Main_IsValid. For example, dirty with
    ''' every field filled gives Save ReadWrite, dirty with the quantity empty gives None, and clean
    ''' gives None regardless of validity.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(ByVal interactionType As UserInteractionType, Optional ByVal gridName As String = Nothing)

        Dim enableControlsForValidationPurposes As Boolean = True
        Dim permState As PermissionType
        Dim permModal As PermissionType
        With _cfg.Fields


            Dim isDirtyNewState As Boolean = _cfg.DataBinder.IsDirty
            Dim isValid As Boolean = enableControlsForValidationPurposes And Me.Main_IsValid
            ' permState and permModal are assigned only on a change: Read/None on becoming dirty,
            ' ReadWrite/ReadWrite on becoming clean.
            If isDirtyNewState <> _isDirtyPrevState Then
                _isDirtyPrevState = isDirtyNewState
                If isDirtyNewState Then
                    permState = PermissionType.Read
                    permModal = PermissionType.None
                Else
                    permState = PermissionType.ReadWrite
                    permModal = PermissionType.ReadWrite
                End If

            End If

            'DEPENDANT ON DIRTY STATE
            If Not isDirtyNewState Then
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.None
            ElseIf isValid Then
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.ReadWrite
            Else
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.None
            End If

            ' When dirty, the caption becomes "&Cancel", which matches the Alt+C shortcut;
            ' otherwise ResetCaption restores the default caption.
            If Not isDirtyNewState Then
                .MainCancelButton.ResetCaption()
            Else
                .MainCancelButton.Caption = "&Cancel"
            End If
            ' Cancel is ReadWrite in every state, so the user can always leave the dialog.
            .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.ReadWrite

        End With
    End Sub

#Region "IsValid"

    ''' <summary>
    ''' Requires all five inputs. The four combos need a selected value and the quantity box a
    ''' non-Nothing Value; the first missing one returns False.
    ''' </summary>
    Public Function Main_IsValid() As Boolean

        With _cfg.Fields
            If Not .LocationIDComboBox.SelectedValue.HasValue Then Return False
            If Not .ProductTypeIDComboBox.SelectedValue.HasValue Then Return False
            If Not .StockLocationIDComboBox.SelectedValue.HasValue Then Return False
            If .StockQtyTextBox.Value Is Nothing Then Return False
            If Not .ProductIDComboBox.SelectedValue.HasValue Then Return False

            'If no values fallout, then return True.
            Return True
        End With
    End Function

#End Region

#Region "RefreshState"

    ''' <summary>
    ''' Add is True and Edit False when there is no current stock ID; both flip once an ID exists.
    ''' </summary>
    Protected Function GetState() As State
        With _cfg.Fields
            Return New State(.CurrentStockID Is Nothing, .CurrentStockID IsNot Nothing)

        End With
    End Function

    ''' <summary>
    ''' Resets the Save button's permission state and reapplies it; errors follow the same
    ''' abort-and-close path as the field handlers.
    ''' </summary>
    Public Sub RefreshState()
        Try
            With _cfg.Fields
                Dim screenState As State = GetState()

                'SAVE button
                .MainSaveButton.ControlPermissions.ResetState()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()

            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Stock_Add\Stock_Add.Editor\BusinessLogic.vb", "RefreshState")
            End If
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Saves through the data binder, then runs PostSave. The close and reset options decide
    ''' whether the dialog closes, or the screen is reinitialised before or after PostSave.
    ''' </summary>
    Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As EventArgs)

        Dim isAbleToAdvance As Boolean = True
        Dim isPostSave As Boolean = False
        Dim dataSaved As Boolean = True

        With _cfg.Fields

            'Check whether the control is in a state that allows it to perform a save.
            If Not .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadWrite Then Exit Sub
            ' PreSave can veto the save; returning False leaves the screen as it is.
            If Not _cfg.DataBinder.Main_PreSave Then Exit Sub

            dataSaved = _cfg.DataBinder.Main_Save
            If dataSaved Then isPostSave = True

            If dataSaved And isAbleToAdvance Then
                ' Close-on-save sets DialogResult to OK, but PostSave below still runs within this
                ' handler.
                If _cfg.IsCloseOnSave Then
                    _cfg.DialogForm.DialogResult = DialogResult.OK
                ElseIf Not _cfg.IsResetOnSave Then
                    _cfg.IsInitialised = False
                    _cfg.Refresh()
                End If
            End If

            'BusinessLogicActions that occur post save.
            If isPostSave Then _cfg.BusinessLogic.PostSave()

            If dataSaved And isAbleToAdvance Then
                ' With reset-on-save, the refresh waits until after PostSave, so PostSave still
                ' reads the values just entered.
                If _cfg.IsResetOnSave Then
                    _cfg.IsInitialised = False
                    _cfg.Refresh()
                End If
            End If
        End With
    End Sub

#Region "MainCancelButton"

    ''' <summary>
    ''' Only sets DialogResult; nothing is saved or rolled back here.
    ''' </summary>
    Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        With _cfg.Fields
            'Set DialogResult property.
            _cfg.DialogForm.DialogResult = DialogResult.Cancel

        End With
    End Sub

#End Region

    ''' <summary>
    ''' Runs two procedures in order, and the second runs even if the first fails. Each failure
    ''' shows its user message, is logged only when IsNotValidation, and makes the return value
    ''' False.
    ''' </summary>
    Friend Function PostSave() As Boolean
        Dim result As DAL.Framework.ProcResult
        Dim isSuccess As Boolean = True

        With _cfg.Fields

            'Call stored procedure 'Movement_PopulateCurrentStock'.
            result = Helpers.RENNONOR.DataLayer.Movement_PopulateCurrentStock.Execute(.LocationIDComboBox.SelectedValue, .ProductIDComboBox.SelectedValue, Nothing, .StockLocationIDComboBox.SelectedValue)
            If Not result.Success Then
                isSuccess = False
                If result.IsNotValidation Then MainForm.LogScreenProcResultError(result, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Stock_Add\Stock_Add.Editor\BusinessLogic.vb", "PostSave")
                MessageBoxHelper.ShowOK(result.UserErrorMessage, False)
            End If

            'Call stored procedure 'StockAllocation_Correction'.
            result = Helpers.RENNONOR.DataLayer.StockAllocation_Correction.Execute(.CurrentStockID)
            If Not result.Success Then
                isSuccess = False
                If result.IsNotValidation Then MainForm.LogScreenProcResultError(result, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Stock_Add\Stock_Add.Editor\BusinessLogic.vb", "PostSave")
                MessageBoxHelper.ShowOK(result.UserErrorMessage, False)
            End If

        End With

        Return isSuccess

    End Function


End Class
End Namespace
