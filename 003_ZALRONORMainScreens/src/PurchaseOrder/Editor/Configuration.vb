' Holds the purchase order editor's screen setup and lifecycle: dialog size and title, the lazily
' created fields, data binder, business logic, controller and view, and the save-behaviour flags.
' Initialise builds the components, and ShowScreen clears cached screen data and performs the
' first refresh. Refresh reloads controls when needed, then recomputes permissions, state and
' focus. The other components reach each other through the properties here. Failures in Initialise
' and Refresh flag the screen to abort and trigger the critical-error path.
Option Explicit On

Namespace PurchaseOrder.Editor
Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

    ''' <summary>
    ''' False until ShowScreen finishes; while it is False, Refresh reloads the controls, and the
    ''' save path clears it to force a reload.
    ''' </summary>
    Public Property IsInitialised As Boolean = False
    Public Property SpawnParameters As SpawnParameters
    ''' <summary>
    ''' With the default True, a successful save sets the dialog result to OK instead of reloading
    ''' before PostSave.
    ''' </summary>
    Friend Property IsCloseOnSave As Boolean = True
    ''' <summary>
    ''' When True, a successful save reloads the screen after PostSave, in addition to any close.
    ''' </summary>
    Friend Property IsResetOnSave As Boolean = False

    ''' <summary>
    ''' Declared without a type, so it returns Object and calls made through it, such as
    ''' ActiveControl and SelectNextControl, are late-bound.
    ''' </summary>
    Friend ReadOnly Property Screen
        Get
            Return Me.DialogForm
        End Get
    End Property

    Friend ReadOnly Property BusinessLogic As BusinessLogic
        Get
            Return _businessLogic
        End Get
    End Property

    Friend ReadOnly Property DataBinder As DataBinder
        Get
            Return _dataBinder
        End Get
    End Property

    Friend ReadOnly Property Fields As Fields
        Get
            Return _fields
        End Get
    End Property

    ''' <summary>
    ''' Resets the abort state, size and title on every call, but creates each component only when
    ''' missing, so repeated calls reuse the same objects and the Controller wires its handlers
    ''' once. Fields must exist before the others, and BusinessLogic before the Controller, whose
    ''' constructor attaches handlers taken from both.
    ''' </summary>
    Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
        Me.SpawnParameters = spawnParameters

        Me.IsInitialised = False
        Me.ClearAbortAndClose()
        Me.DialogWidth = 620
        Me.DialogHeight = 313
        ' Screen Title
        Me.ScreenTitle = "Add New Purchase Order"
        Try
            ' Fields
            If _fields Is Nothing Then
                _fields = New Fields(Me)
            End If

            If Me._dataBinder Is Nothing Then Me._dataBinder = New DataBinder(Me)
            If Me._businessLogic Is Nothing Then Me._businessLogic = New BusinessLogic(Me)
            If Me._controller Is Nothing Then Me._controller = New Controller(Me)
            If Me._view Is Nothing Then Me._view = New View(Me)

        Catch ex As ZALRONOR.Common.Structures.ScreenDataException
            Me.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As System.Exception
            Me.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)     ' log exception details to db
        Finally
            If Me.IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
        End Try
    End Sub

    ''' <summary>
    ''' Applies the configured permissions to the field controls, their labels and the Save button;
    ''' Cancel is not included here.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()
        With Me.Fields
            ' Fields
            .PurchaseByUserDisplayNameTextBox.ControlPermissions.ApplyPermissionType()
            .PurchaseByUserDisplayNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .ScheduledDeliveryDateTimeDateTimePicker.ControlPermissions.ApplyPermissionType()
            .ScheduledDeliveryDateTimeDateTimePicker_Label.ControlPermissions.ApplyPermissionType()
            .SupplierIDComboBox.ControlPermissions.ApplyPermissionType()
            .SupplierIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .IsAutoPopulateCheckBox.ControlPermissions.ApplyPermissionType()
            .IsAutoPopulateCheckBox_Label.ControlPermissions.ApplyPermissionType()
            ' Buttons
            .MainSaveButton.ControlPermissions.ApplyPermissionType()
        End With
    End Sub

    ' Called when show screen called
    Public Overrides Sub ShowScreen()
        ' Event suppression is raised only around clearing the cached screen item and supplier
        ' item, and is lowered before the refresh.
        RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True

        SCREENDATA.CacheItem = Nothing
        SCREENDATA.SupplierIDComboBox_CACHEITEM = Nothing
        RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False

        ' IsInitialised is still False at this point, so this Refresh reloads the controls.
        Me.Refresh()

        ' Enter now performs a Save click and Escape a Cancel click; MainSaveButton_Click still
        ' checks its permission.
        DirectCast(Me.DialogForm, System.Windows.Forms.Form).AcceptButton = Me.Fields.MainSaveButton.ButtonControl
        DirectCast(Me.DialogForm, System.Windows.Forms.Form).CancelButton = Me.Fields.MainCancelButton.ButtonControl
        Me.DataBinder.SetControlInitialValues()

        ' Set last so that later Refresh calls can skip the reload while the form is clean.
        Me.IsInitialised = True
    End Sub

    ' Called when screen Focus or Refresh called
    Public Overrides Sub Refresh()
        Try
            ' Reloads when the screen is not initialised, when the binder is dirty, or when
            ' SCREENDATA is invalid. For example, an initialised, clean screen with valid data
            ' skips the reload, while a save that clears IsInitialised forces one.
            If Not (Me.IsInitialised AndAlso Not Me._dataBinder.IsDirty) OrElse Not SCREENDATA.IsValid() Then      ' cache not containing underlying model properties, need refresh
                Me._dataBinder.RefreshControls()
            End If

            Me.IsContentShowing = True ' enable events

            ' Permissions are recomputed after any reload, so Main_IsValid reads the loaded
            ' values.
            Me._businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Refresh)
            Me._businessLogic.RefreshState()

            Me.SelectInitialControl()

            If Common.Helpers.RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

        Catch ex As ZALRONOR.Common.Structures.ScreenDataException
            Me.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As System.Exception
            Me.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)     ' log exception details to db
        Finally
            If Me.IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
        End Try
    End Sub

    Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
        Return _view.CreateScreen()
    End Function

    Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)
        _businessLogic.KeyDown(key)
    End Sub

    ' Select initial control
    Public Overrides Sub SelectInitialControl()
        ' Focus and then Select go to the preferred control; without one, focus goes to the first
        ' tab stop.
        If Me.InitialControl IsNot Nothing Then
            Me.InitialControl.Focus()
            Me.InitialControl.Select()
        Else
            Me.SelectFirstControl()
        End If
    End Sub

    ' Give focus to the next control
    Friend Sub SelectNextControl(currentControl As System.Windows.Forms.Control, isForward As Boolean)
        ' Only tab stops count, nested ones included, and wrap is on, so F8 on the last control
        ' reaches the first.
        Me.Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    ' Give focus to the first control
    Friend Sub SelectFirstControl()
        ' Starting from the form itself, the forward search lands on its first tab-stop control.
        Me.Screen.SelectNextControl(ctl:=Me.Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

End Class
End Namespace
