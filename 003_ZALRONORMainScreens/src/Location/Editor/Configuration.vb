' Sets up and drives the location editor dialog. Initialise builds the Fields, DataBinder,
' BusinessLogic, Controller and View and sizes the dialog. ShowScreen clears cached data and calls
' Refresh, which rebinds the controls from the database when needed and then applies permissions
' and state. The other parts reach shared state through this object's Fields, DataBinder and
' BusinessLogic properties. Failures in Initialise and Refresh become an abort request that is
' reported to MainForm as a critical screen error.
Imports ZALRONOR.Common
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Silos
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Structures

Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Events
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Settings

Namespace Location.Editor
Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

#Region "Declarations"

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
#End Region

#Region "Properties"

    Public Sub New()
    End Sub

    ''' <summary>
    ''' While False, Refresh always rebinds and DataBinder.RefreshControls blanks every control and
    ''' takes LocationID from SpawnParameters; ShowScreen sets it True only after its first Refresh
    ''' has finished.
    ''' </summary>
    Public Property IsInitialised As Boolean = False

    Public Property SpawnParameters As SpawnParameters

#End Region


#Region "Properties"

    Friend Property IsCloseOnSave As Boolean = True
    Friend Property IsResetOnSave As Boolean = False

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

    ''' <summary>
    ''' _fields is held by the base class under a general type; this cast hands the other parts the
    ''' screen's own Fields.
    ''' </summary>
    Friend ReadOnly Property Fields As Fields
        Get
            Return CType(_fields, Fields)
        End Get
    End Property

#End Region


#Region "Methods / Functions"


    Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)

        Me.SpawnParameters = CType(spawnParameters, SpawnParameters)
        ' This function should set up any initial entities/data that is required for the Screen Controls and or the screen to function

        IsInitialised = False
        ' Clearing first means an abort left over from an earlier run cannot trigger the
        ' critical-error report in the Finally block below.
        ClearAbortAndClose()
        DialogWidth = 620
        DialogHeight = 661
        ScreenTitle = "Depot"

        Try

            ' Order matters: Controller's constructor reads Fields and BusinessLogic from this
            ' object to attach its handlers, so both must exist first. Each part is created only
            ' when missing, so a second Initialise reuses them and does not attach the handlers
            ' twice.
            If _fields Is Nothing Then
                _fields = New Fields(Me)
            End If
            If _dataBinder Is Nothing Then
                _dataBinder = New DataBinder(Me)
            End If
            If _businessLogic Is Nothing Then
                _businessLogic = New BusinessLogic(Me)
            End If
            If _controller Is Nothing Then
                _controller = New Controller(Me)
            End If
            If _view Is Nothing Then
                _view = New View(Me)

            End If

        Catch ex As ScreenDataException
            SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            ' Any other exception becomes ScreenUnhandledError, with its stack trace as the detail
            ' text.
            SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
        Finally
            If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
        End Try
    End Sub

    Public Overrides Sub ApplyInitialPermissions()
        ' Every control the Controller wires except MainCancelButton gets its permission type
        ' applied here, along with the address fields and their labels; a control added to Fields
        ' needs its own line here to get its permissions.
        With Fields

            'Main

            .IsActiveCheckBox.ControlPermissions.ApplyPermissionType()
            .IsActiveCheckBox_Label.ControlPermissions.ApplyPermissionType()
            .LocationNameTextBox.ControlPermissions.ApplyPermissionType()
            .LocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .NotesTextBox.ControlPermissions.ApplyPermissionType()
            .NotesTextBox_Label.ControlPermissions.ApplyPermissionType()
            .PhoneNoTextBox.ControlPermissions.ApplyPermissionType()
            .PhoneNoTextBox_Label.ControlPermissions.ApplyPermissionType()

            .Address1TextBox.ControlPermissions.ApplyPermissionType()
            .Address1TextBox_Label.ControlPermissions.ApplyPermissionType()
            .Address2TextBox.ControlPermissions.ApplyPermissionType()
            .Address3TextBox.ControlPermissions.ApplyPermissionType()
            .CountyTextBox.ControlPermissions.ApplyPermissionType()
            .CountyTextBox_Label.ControlPermissions.ApplyPermissionType()
            .DefaultStockLocationIDComboBox.ControlPermissions.ApplyPermissionType()
            .DefaultStockLocationIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .PostcodeTextBox.ControlPermissions.ApplyPermissionType()
            .PostcodeTextBox_Label.ControlPermissions.ApplyPermissionType()
            .TownTextBox.ControlPermissions.ApplyPermissionType()
            .TownTextBox_Label.ControlPermissions.ApplyPermissionType()

            .Main_EditAddressButton.ControlPermissions.ApplyPermissionType()
            .Main_ExtPostcodeMapButton.ControlPermissions.ApplyPermissionType()
            .MainSaveButton.ControlPermissions.ApplyPermissionType()

        End With
    End Sub

    Public Overrides Sub ShowScreen()

        ' This code should be run when the screen is first made visible. Typically to set focus and it can also be used
        ' to initialise the data in the screen.
        WFSV.IsSuppressEvents = True
        ' Dropping the cached location row and stock-location list with events suppressed leaves
        ' nothing from an earlier showing; Refresh then reloads both because IsInitialised is
        ' still False at this point.
        SCREENDATA.CacheItem = Nothing

        SCREENDATA.DefaultStockLocationIDComboBox_CACHEITEM = Nothing

        WFSV.IsSuppressEvents = False

        Refresh()

        DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
        DialogForm.CancelButton = Fields.MainCancelButton.ButtonControl

        DataBinder.SetControlInitialValues()

        ' Set only after the first Refresh, so later Refresh calls reload from the database only
        ' when the binder is dirty or the cached data is no longer valid.
        IsInitialised = True

    End Sub

    Public Overrides Sub Refresh()
        Try

            ' Example: from ShowScreen, IsInitialised is False, so the controls are reset and
            ' reloaded. On a later Refresh with IsDirty False and valid SCREENDATA, the controls
            ' keep their current values and only permissions, subtitle and state are refreshed.
            If IsInitialised = False OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid() Then
                ' If the data in the screen is not valid then rebind from the DB
                _dataBinder.RefreshControls()
            End If

            IsContentShowing = True

            _businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.FirstCall)

            Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle

            _businessLogic.RefreshState()

            SelectInitialControl()

            If RENNONOR.IsRefreshMenuCount Then
                MainForm.RefreshMenuItems()
            End If

        Catch ex As ScreenDataException
            SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
        Finally
            If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
        End Try
    End Sub

    Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
        Return _view.CreateScreen
    End Function

    Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)
        _businessLogic.KeyDown(key)
    End Sub

    Public Overrides Sub SelectInitialControl()

        ' InitialControl takes focus when it is set; otherwise the first tab-stop control on the
        ' dialog is selected.
        If InitialControl IsNot Nothing Then
            InitialControl.Focus()
            InitialControl.Select()
        Else
            SelectFirstControl()
        End If

    End Sub

    Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)

            ' Screen is typed Object, so this call is resolved at run time against the dialog
            ' form; wrap makes tabbing past the last control return to the first.
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)

    End Sub

    Friend Sub SelectFirstControl()

        ' Using the form itself as the starting control makes the forward search land on its first
        ' tab-stop control, including controls inside nested containers.
        Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)

    End Sub

#End Region

End Class

End Namespace
