' Builds and drives the "User Options" dialog. Initialise creates Fields, DataBinder,
' BusinessLogic, Controller and View, each only once, in an order where the Controller finds the
' fields and handlers it wires already in place. ShowScreen clears the cached screen data and
' calls Refresh. Refresh reloads controls when needed, then reapplies permissions, state and
' focus. IsInitialised, IsCloseOnSave and IsResetOnSave are shared with BusinessLogic to decide
' what follows a save. Key presses are forwarded to BusinessLogic.KeyDown.
Imports ZALRONOR.Common.Helpers
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Layout.Panels

Namespace DBUser_Options.Editor
Public Class Configuration
    Inherits Base.Configuration
#Region "Members"
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    ''' <summary>
    ''' Kept so that a repeated Initialise reuses the instance instead of attaching the event
    ''' handlers again.
    ''' </summary>
    Private _controller As Controller
#End Region
#Region "Constructors"
    ''' <summary>
    ''' By default a successful save closes the dialog.
    ''' </summary>
    Public Sub New()
        Me.IsInitialised = False
        Me.IsCloseOnSave = True
        Me.IsResetOnSave = False
    End Sub
#End Region
#Region "Properties"
    ''' <summary>
    ''' While False, RefreshControls resets the checkboxes and takes DBUserID from SpawnParameters.
    ''' </summary>
    Public Property IsInitialised As Boolean
    Public Property SpawnParameters As SpawnParameters

    Friend Property IsCloseOnSave As Boolean
    Friend Property IsResetOnSave As Boolean
#End Region
#Region "ReadOnly Properties"
    ''' <summary>
    ''' Typed as Object, so SelectNextControl calls on it are resolved at run time against the
    ''' dialog form.
    ''' </summary>
    Friend ReadOnly Property Screen As Object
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
#End Region
#Region "IConfiguration"
#Region "Initialise"
    ''' <summary>
    ''' The flags and abort state are reset on every call. The component instances are created only
    ''' when they are still Nothing.
    ''' </summary>
    Public Overrides Sub Initialise(spawnParameters As Interfaces.ISpawnParameters)
        '' Setup spawn parameters
        Me.SpawnParameters = spawnParameters
        '' Clear init flag
        Me.IsInitialised = False
        '' Reset abort flag
        MyBase.ClearAbortAndClose()
        '' Set the dialog dimensions before first render
        Me.DialogWidth = 320
        Me.DialogHeight = 255
        '' Set the screen title
        Me.ScreenTitle = "User Options"
        '' Try and load the screen configurations
        Try
            '' Initialise fields
            If _fields Is Nothing Then _fields = New Fields(Me)
            '' Set the data binder instance
            If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
            '' Set the business logic instance
            If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
            '' Set the event controller instance
            If _controller Is Nothing Then _controller = New Controller(Me)
            '' Create the screen view instance
            If _view Is Nothing Then _view = New View(Me)
        Catch dataException As Common.Structures.ScreenDataException
            '' A screen error has occurred
            Me.SetAbortAndClose(dataException.ErrorType, dataException.Message, dataException.ParameterText, dataException.UserErrorMessage)
        Catch ex As Exception
            '' A general error or unknown failure has occurred
            Me.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
        Finally
            '' Deal with error conditions
            If Me.IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
        End Try
    End Sub
#End Region
#Region "ApplyInitialPermissions"
    ''' <summary>
    ''' Applies the configured permissions to both checkboxes, their labels and the Save button.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()

        With Fields
            '' IsAutoCollapseFilterPanelCheckBox
            .IsAutoCollapseFilterPanelCheckBox.ControlPermissions.ApplyPermissionType()
            .IsAutoCollapseFilterPanelCheckBox_Label.ControlPermissions.ApplyPermissionType()
            '' IsAutoCollapseLeftMenuCheckBox
            .IsAutoCollapseLeftMenuCheckBox.ControlPermissions.ApplyPermissionType()
            .IsAutoCollapseLeftMenuCheckBox_Label.ControlPermissions.ApplyPermissionType()
            '' MainSaveButton
            .MainSaveButton.ControlPermissions.ApplyPermissionType()
        End With
    End Sub
#End Region
#Region "ShowScreen"
    ''' <summary>
    ''' IsInitialised is False here because of Initialise, so Refresh always reloads the controls.
    ''' The flag becomes True only after the initial values are set.
    ''' </summary>
    Public Overrides Sub ShowScreen()
        '' Clear the screen data
        WFSV.IsSuppressEvents = True
        ' Events are suppressed so that clearing the cached record does not trigger handlers, and
        ' stale data from an earlier display is dropped.
        SCREENDATA.CacheItem = Nothing
        WFSV.IsSuppressEvents = False
        '' Refresh
        Me.Refresh()
        '' Set the AcceptButton and CancelButton
        Me.DialogForm.AcceptButton = Me.Fields.MainSaveButton.ButtonControl
        ' AcceptButton makes Enter press Save, and CancelButton makes Escape press Cancel.
        Me.DialogForm.CancelButton = Me.Fields.MainCancelButton.ButtonControl
        '' Set any initial control values
        Me.DataBinder.SetControlInitialValues()
        '' Set the init flag
        Me.IsInitialised = True
    End Sub
#End Region
#Region "Refresh"
    Public Overrides Sub Refresh()
        Try
            ' The controls are skipped only when the screen is initialised, clean and SCREENDATA
            ' is valid. Before initialisation the first part is True, so the controls always
            ' reload. Once initialised with IsDirty True, the first part is also True and the
            ' controls reload.
            If Not (Me.IsInitialised AndAlso Not Me._dataBinder.IsDirty) OrElse Not SCREENDATA.IsValid Then
                '' Refresh the screen data and controls
                Me._dataBinder.RefreshControls()
            End If
            '' Show screen content
            Me.IsContentShowing = True
            '' Refresh any control states
            Me._businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Render)
            '' Refresh any active states
            Me._businessLogic.RefreshState()
            '' Set the default focus
            SelectInitialControl()
            '' Refresh the main menu items
            If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()
        Catch dataException As Common.Structures.ScreenDataException
            Me.SetAbortAndClose(dataException.ErrorType, dataException.Message, dataException.ParameterText, dataException.UserErrorMessage)
        Catch ex As Exception
            Me.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
        Finally
            ' The Finally block reports a critical error whichever step set the abort flag.
            If Me.IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
        End Try
    End Sub
#End Region
#Region "GetScreenView"
    ''' <summary>
    ''' Each call asks the view for a newly created layout panel.
    ''' </summary>
    Public Overrides Function GetScreenView() As LayoutPanel
        Return _view.CreateScreen()
    End Function
#End Region
#Region "KeyDown"
    Public Overrides Sub KeyDown(key As KeyEventArgs)
        _businessLogic.KeyDown(key)
    End Sub
#End Region
#Region "SelectInitialControl"
    ''' <summary>
    ''' A set InitialControl gets focus. Otherwise the first tab stop on the form is selected.
    ''' </summary>
    Public Overrides Sub SelectInitialControl()
        If Me.InitialControl IsNot Nothing Then
            Me.InitialControl.Focus()
            Me.InitialControl.Select()
        Else
            SelectFirstControl()
        End If
    End Sub
#End Region
#End Region
    Friend Sub SelectNextControl(currentControl As Windows.Forms.Control, isForward As Boolean)
        ' Stops only on tab-stop controls, includes controls inside child containers, and wraps
        ' from the last control to the first.
        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub
    Friend Sub SelectFirstControl()
        ' Starting from the form itself selects its first tab stop.
        Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub
End Class
End Namespace
