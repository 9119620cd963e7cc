' Sets up and drives the Scrap Stock dialog. Initialise creates the fields, data binder, business
' logic, controller and view once, and ShowScreen loads data and marks the screen initialised.
' Refresh rebinds controls when needed, recomputes permissions and state, and sets focus. The
' IsCloseOnSave and IsResetOnSave flags, read by the save handler, choose what follows a
' successful save. Errors are routed through SetAbortAndClose to the critical-error close.
Imports ZALRONOR.Common
Imports ZALRONOR.Common.Helpers
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Settings

Namespace Stock_Scrap.Editor
Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

#Region "Initialisation"
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

    Public Overrides Sub Initialise(ByVal spawnParameters As ISpawnParameters)
        ' The parameters are kept as this screen's SpawnParameters type, which the save handler
        ' later updates with the saved stock ID.
        Me.SpawnParameters = DirectCast(spawnParameters, SpawnParameters)
        IsInitialised = False
        ClearAbortAndClose()

        DialogWidth = 620
        DialogHeight = 487
        ScreenTitle = "Scrap Stock"

        Try
            ' Order matters here: Controller wires handlers through Fields and BusinessLogic, so
            ' both must exist before it. Each object is created only if absent, so a repeat
            ' Initialise reuses them and does not attach handlers twice.
            If _fields Is Nothing Then _fields = New Fields(Me)
            If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
            If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
            If _controller Is Nothing Then _controller = New Controller(Me)
            If _view Is Nothing Then _view = New View(Me)
        Catch exData As Structures.ScreenDataException
            SetAbortAndClose(CInt(exData.ErrorType), exData.Message, exData.ParameterText, exData.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
        Finally
            If (IsAbortAndClose) Then
                MainForm.ScreenCriticalError(Me, Nothing)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Applies the initial permissions to each control
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()
        With Fields
            .LocationNameTextBox.ControlPermissions.ApplyPermissionType()
            .LocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .NotesTextBox.ControlPermissions.ApplyPermissionType()
            .NotesTextBox_Label.ControlPermissions.ApplyPermissionType()
            .ProductNameTextBox.ControlPermissions.ApplyPermissionType()
            .ProductNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .ProductOptionNameTextBox.ControlPermissions.ApplyPermissionType()
            .ProductOptionNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .StockLocationNameTextBox.ControlPermissions.ApplyPermissionType()
            .StockLocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .StockQtyTextBox.ControlPermissions.ApplyPermissionType()
            .StockQtyTextBox_Label.ControlPermissions.ApplyPermissionType()
            .MainSaveButton.ControlPermissions.ApplyPermissionType()
        End With
    End Sub

#End Region

#Region "Show Screen"
    ''' <summary>
    ''' Show the screen
    ''' </summary>
    Public Overrides Sub ShowScreen()
        WFSV.IsSuppressEvents = True
        SCREENDATA.CacheItem = Nothing
        WFSV.IsSuppressEvents = False

        Refresh()
        ' Enter and Esc on the dialog now press the save and cancel buttons.
        DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
        DialogForm.CancelButton = Fields.MainCancelButton.ButtonControl
        DataBinder.SetControlInitialValues()
        ' Set only after the initial values are recorded.
        IsInitialised = True
    End Sub
#End Region

#Region "Main Refresh"
    Public Overrides Sub Refresh()
        Try
            ' Rebinding is skipped only when the screen is initialised, the binder is clean and
            ' SCREENDATA is valid. For example, a Refresh straight after Initialise sees
            ' IsInitialised False and always rebinds.
            If Not (IsInitialised AndAlso Not _dataBinder.IsDirty) OrElse
                          Not SCREENDATA.IsValid Then
                _dataBinder.RefreshControls()
            End If
            IsContentShowing = True

            ' Permissions are recomputed after binding, so the buttons reflect the freshly loaded
            ' dirty state.
            _businessLogic.Main_RefreshControlPermissions(UserInteractionType.Load)


            _businessLogic.RefreshState()
            SelectInitialControl()

            If RENNONOR.IsRefreshMenuCount Then
                MainForm.RefreshMenuItems()
            End If

        Catch exData As Structures.ScreenDataException
            SetAbortAndClose(CInt(exData.ErrorType), exData.Message, exData.ParameterText, exData.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
        Finally
            If (IsAbortAndClose) Then
                MainForm.ScreenCriticalError(Me, Nothing)
            End If
        End Try

    End Sub
#End Region

#Region "The LayoutPanel for the screen"
    ''' <summary>
    ''' Gets the View (layout panel) associated with this screen
    ''' </summary>
    Public Overrides Function GetScreenView() As LayoutPanel
        Return _view.CreateScreen()
    End Function

#End Region

#Region "Screen events and code related to the screen as a whole"
    Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)
        _businessLogic.KeyDown(key)

    End Sub

    Public Overrides Sub SelectInitialControl()
        ' Falls back to the dialog's first tab stop when no InitialControl is set.
        If InitialControl IsNot Nothing Then
            InitialControl.Focus()
            InitialControl.Select()
        Else
            SelectFirstControl()
        End If
    End Sub
#End Region


#Region "Properties (not fields)"
    ''' <summary>
    ''' The save handler clears this to force a full rebind on the next Refresh.
    ''' </summary>
    Public Property IsInitialised As Boolean = False
    Public Property SpawnParameters As SpawnParameters

    ' Enhanced parameters
    ''' <summary>
    ''' Enhance behaviours of existing screen (ie makes the screen have different behaviours depending on context)
    ''' </summary>
    Friend Property IsCloseOnSave As Boolean = True
    ''' <summary>
    ''' Checked after a successful save: IsCloseOnSave sets the OK result and IsResetOnSave reloads
    ''' the screen. With both False, the screen reloads the saved record.
    ''' </summary>
    Friend Property IsResetOnSave As Boolean = False
#End Region

#Region "Shortcuts"

    ''' <summary>
    ''' Typed as Object, so calls such as SelectNextControl on it are late-bound against the dialog
    ''' form.
    ''' </summary>
    Friend ReadOnly Property Screen As Object
        Get
            Return DialogForm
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
            Return DirectCast(_fields, Fields)
        End Get
    End Property

    ''' <summary>
    ''' Tab-stop navigation used by F7 and F8. Wrap makes moving past the last control return to the
    ''' first, and the reverse.
    ''' </summary>
    Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    Friend Sub SelectFirstControl()
        ' Passing the form itself as the starting control makes the search land on its first tab
        ' stop.
        Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

#End Region

End Class
End Namespace
