' Drives the purchase order processing dialog by turning keystrokes, checkbox toggles, combo
' changes and the Save and Cancel buttons into changes to control permissions and to the dialog
' result. Every member works through the Configuration held in _cfg, which gives it the Fields,
' DataBinder and CustomMethods. Edits set DataBinder.IsDirty and then call
' Main_RefreshControlPermissions, so Save is usable only while there are unsaved changes.
' RefreshState separately disables the confirm and send checkboxes from a State snapshot built by
' GetState. Handler failures go through SetAbortAndClose and then MainForm.ScreenCriticalError,
' while a failing custom save rule is passed to MainForm.LogCustomMethodException instead.
Option Explicit On

Imports ZALRONOR.Common
Imports ZALRONOR.Common.Helpers
Imports RalnoRo.WinForms.Settings

Namespace PurchaseOrder_Process.Editor
Public Class BusinessLogic
    ''' <summary>
    ''' THe Configuration object used to aggregate the components that make up this Screen.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' The Configuration creates this object during Initialise and passes itself in, so every
    ''' handler below shares that one instance.
    ''' </summary>
    Public Sub New(ByVal config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' F7 and F8 move focus backward and forward through the tab order, wrapping at either end. F12
    ''' and F11 only highlight Save and Cancel. Alt+S and Alt+C select and run the matching button.
    ''' </summary>
    Public Sub KeyDown(ByVal e As Windows.Forms.KeyEventArgs)
        Dim config As Configuration = _cfg

        If e.KeyCode = Windows.Forms.Keys.F7 Then
            ' Screen is typed Object, so ActiveControl is looked up at run time. Its value is then
            ' cast to a Control for the tab walk.
            _cfg.SelectNextControl(CType(_cfg.Screen.ActiveControl, Windows.Forms.Control), False)
        ElseIf e.KeyCode = Windows.Forms.Keys.F8 Then
            _cfg.SelectNextControl(CType(_cfg.Screen.ActiveControl, Windows.Forms.Control), True)
        ElseIf e.KeyCode = Windows.Forms.Keys.F12 Then
            _cfg.Fields.MainSaveButton.Highlight()
        ElseIf e.Alt And e.KeyCode = Windows.Forms.Keys.S Then
            ' Alt+S is ignored unless Save's current permission is Enabled, which
            ' Main_RefreshControlPermissions grants only while the binder is dirty.
            ' MainSaveButton_Click makes the same check again on entry.
            If config.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
                config.Fields.MainSaveButton.Select()
                config.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
            End If
        ElseIf e.KeyCode = Windows.Forms.Keys.F11 Then
            _cfg.Fields.MainCancelButton.Highlight()
        ElseIf e.Alt And e.KeyCode = Windows.Forms.Keys.C Then
            ' Cancel is always set to Enabled by Main_RefreshControlPermissions, so in practice
            ' Alt+C closes the dialog whenever the key is pressed.
            If config.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
                config.Fields.MainCancelButton.Select()
                config.BusinessLogic.CancelButton_Click(Nothing, Nothing)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reloads the communication types whenever the purchase order changes. Any earlier selection
    ''' is cleared first, because the old choice may not belong to the new order.
    ''' </summary>
    Public Sub PurchaseOrderID_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try

            With _cfg.Fields
                .CommTypeIDComboBox.SelectedValue = Nothing

                If .PurchaseOrderID Is Nothing Then
                    ' When there is no order ID, the combo is disabled and left without a newly
                    ' fetched list.
                    .CommTypeIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                Else
                    .CommTypeIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                    SCREENDATA.CommTypeIDComboBox_CACHEITEM = Common.Helpers.RENNONOR.DataLayer.CommType_ByPurchaseOrder.Get(.PurchaseOrderID)
                    ' If the fetch fails, a ScreenDataException is thrown. The first catch turns
                    ' it into an abort, and the Finally block then reports it as a critical screen
                    ' error.
                    If Not SCREENDATA.CommTypeIDComboBox_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(SCREENDATA.CommTypeIDComboBox_CACHEITEM, False)
                    ' The IsSuppressEvents flag is raised only while the combo is refilled from
                    ' the fetched rows, which provide the ID and the display name columns.
                    WFSV.IsSuppressEvents = True
                    .CommTypeIDComboBox.Initialize(SCREENDATA.CommTypeIDComboBox_CACHEITEM.Data, DAL.Silos.CommType_ByPurchaseOrder.Fields.COMMTYPEID, DAL.Silos.CommType_ByPurchaseOrder.Fields.COMMTYPENAME)
                    WFSV.IsSuppressEvents = False
                End If

            End With

        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Ticking or clearing the confirm checkbox counts as an unsaved change. Marking the binder
    ''' dirty and then refreshing permissions is what turns Save on.
    ''' </summary>
    Public Sub Confirm_Purchase_OrderCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try

            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Me.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Click)
            End With

        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same path as the confirm checkbox: it marks the binder dirty and then refreshes
    ''' permissions so that Save becomes available.
    ''' </summary>
    Public Sub Send_Purchase_OrderCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try

            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Me.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Click)
            End With

        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Choosing a communication type also marks the screen dirty. Refreshing permissions afterwards
    ''' is what enables Save.
    ''' </summary>
    Public Sub CommTypeIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try

            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Me.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Click)
            End With

        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Recomputes the Save and Cancel button permissions from DataBinder.IsDirty alone.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType, Optional ByVal gridName As String = Nothing)
        With _cfg.Fields
            Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
            Dim toggleDependencyPermission As Boolean = True
            Static lastIsDirty As Boolean
            Dim lastDependencyPermission As RalnoRo.WinForms.Security.PermissionType
            Dim lastModalPermission As RalnoRo.WinForms.Security.PermissionType
            If isDirty <> lastIsDirty Then
                lastIsDirty = isDirty
                If isDirty Then
                    lastDependencyPermission = RalnoRo.WinForms.Security.PermissionType.Disabled
                    lastModalPermission = RalnoRo.WinForms.Security.PermissionType.[ReadOnly]
                Else
                    lastDependencyPermission = RalnoRo.WinForms.Security.PermissionType.Enabled
                    lastModalPermission = RalnoRo.WinForms.Security.PermissionType.Enabled
                End If
            End If

            ' toggleDependencyPermission is True, so Save's modal permission simply follows
            ' isDirty. For example, a dirty binder gives Enabled, and a clean one gives ReadOnly.
            .MainSaveButton.ControlPermissions.ModalPermissionType = If(isDirty AndAlso toggleDependencyPermission, RalnoRo.WinForms.Security.PermissionType.Enabled, RalnoRo.WinForms.Security.PermissionType.[ReadOnly])

            ' A dirty screen labels the button "&Cancel", which discards edits, while a clean one
            ' gets its default caption back. In either case Cancel stays Enabled.
            If Not isDirty Then .MainCancelButton.ResetCaption() Else .MainCancelButton.Caption = "&Cancel"
            .MainCancelButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled

        End With
    End Sub

#Region "Dependency & State Flags"
    ''' <summary>
    ''' Builds an immutable State snapshot from the current field values. Add and Edit are always
    ''' opposites of each other, since both depend only on whether PurchaseOrderID is Nothing.
    ''' </summary>
    Protected Function GetState() As State
        With _cfg.Fields
            Return New State( _
                              Add:=.PurchaseOrderID Is Nothing _
                              , Edit:=Not .PurchaseOrderID Is Nothing _
                              , IsConfirmed:=GeneralHelpers.ExactMatch(.IsConfirmed, True) _
                              , IsNotOpen:=If(GeneralHelpers.ExactMatch(.OrderStatusID, New Integer?(12)) OrElse GeneralHelpers.ExactMatch(.OrderStatusID, New Integer?(6)) OrElse GeneralHelpers.ExactMatch(.OrderStatusID, New Integer?(5)) OrElse GeneralHelpers.ExactMatch(.OrderStatusID, New Integer?(7)) OrElse GeneralHelpers.ExactMatch(.OrderStatusID, New Integer?(10)), New Boolean?(True), .IsCancelled).Value)
        End With
    End Function
#End Region

    ''' <summary>
    ''' Recalculates the state-based permissions of Save and the two checkboxes and then applies
    ''' them. Each one is reset first, so a Disabled flag left by an earlier state does not stay
    ''' once that state no longer holds.
    ''' </summary>
    Public Sub RefreshState()
        Try

            With _cfg.Fields
                Dim state As State = Me.GetState()
                .MainSaveButton.ControlPermissions.ResetState()
                .Confirm_Purchase_OrderCheckBox.ControlPermissions.ResetState()
                .Send_Purchase_OrderCheckBox.ControlPermissions.ResetState()

                ' For example, once IsConfirmed matches True, the confirm checkbox is disabled.
                ' IsNotOpen disables the send checkbox in the same way. Save is reset and applied
                ' again, but no state rule changes it.
                If state.IsConfirmed Then
                    .Confirm_Purchase_OrderCheckBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                End If
                If state.IsNotOpen Then
                    .Send_Purchase_OrderCheckBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                End If
                'Apply State & Role Permissions
                .Confirm_Purchase_OrderCheckBox.ControlPermissions.ApplyPermissionType()
                .Send_Purchase_OrderCheckBox.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()

            End With

        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the save. It checks the permission, then the binder's PreSave, then the custom
    ''' Main_Save rule, and only then closes or reloads the dialog.
    ''' </summary>
    Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim isValid As Boolean = True
        Dim allRulesPass As Boolean = True
        Dim isResultSuccessful As Boolean = False
        With _cfg.Fields

            ' A click while Save is not Enabled, for example from Alt+S when the screen is clean,
            ' is dropped without any message.
            If .MainSaveButton.ControlPermissions.CurrentPermissionType <> RalnoRo.WinForms.Security.PermissionType.Enabled Then Exit Sub

            If Not _cfg.DataBinder.Main_PreSave() Then Exit Sub

            'Callout to Screen Business Rule    
            Try
                _cfg.CustomMethodResult = _cfg.CustomMethods.Main_Save()
                ' Any user message from the rule is shown whether or not the save succeeded.
                ' Success alone decides whether the save continues.
                If _cfg.CustomMethodResult.HasUserErrorMessage Then RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserErrorMessage, False)
                isValid = _cfg.CustomMethodResult.Success
                If isValid Then isResultSuccessful = True
            Catch ex As Exception
                ' An exception from the custom rule is logged and the dialog stays open. It is not
                ' routed through SetAbortAndClose.
                MainForm.LogCustomMethodException(ex)
                Exit Sub
            End Try

            'Return value from Screen Business Rules
            If isValid And allRulesPass Then
                ' With the default settings, where IsCloseOnSave is True and IsResetOnSave is
                ' False, a successful save only sets DialogResult to OK, and that returns from the
                ' modal dialog.
                If _cfg.IsCloseOnSave Then
                    _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.OK
                ElseIf Not _cfg.IsResetOnSave Then
                    ' Clearing IsInitialised makes Refresh rebind the controls and run
                    ' PostInitialise again. The order ID is kept, so the same purchase order is
                    ' reloaded after the save.
                    _cfg.IsInitialised = False
                    _cfg.SpawnParameters.PurchaseOrderID = .PurchaseOrderID
                    _cfg.Refresh()
                End If
            End If

            'Refresh with Reset (isResetOnSave option)
            If isValid And allRulesPass AndAlso _cfg.IsResetOnSave Then
                ' In reset mode, the spawn parameters are not updated before Refresh. If
                ' IsCloseOnSave is also True, this runs after DialogResult has already been set to
                ' OK.
                _cfg.IsInitialised = False
                _cfg.Refresh()

            End If

        End With
    End Sub

    ''' <summary>
    ''' Cancel ends the dialog with DialogResult.Cancel without checking for unsaved changes.
    ''' </summary>
    Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        With _cfg.Fields
            _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.Cancel
        End With
    End Sub

End Class
''' <summary>
''' An immutable snapshot of the screen's state flags, built by GetState. The read-only
''' auto-properties are filled through their backing fields in the constructor.
''' </summary>
Public Structure State
    Public ReadOnly Property Add() As Boolean
    Public ReadOnly Property Edit() As Boolean
    Public ReadOnly Property IsConfirmed() As Boolean
    Public ReadOnly Property IsNotOpen() As Boolean

    Public Sub New(ByVal Add As Boolean, ByVal Edit As Boolean, ByVal IsConfirmed As Boolean, ByVal IsNotOpen As Boolean)
        _Add = Add
        _Edit = Edit
        _IsConfirmed = IsConfirmed
        _IsNotOpen = IsNotOpen
    End Sub
End Structure

End Namespace
