' Sets up and hosts the job product dialog. It creates Fields, DataBinder, BusinessLogic,
' Controller and View, which all point back to this object and reach each other through it. The
' order of use is Initialise, then ShowScreen, which clears cached combo data and calls Refresh.
' Refresh reloads controls only when needed, then recomputes permissions, subtitle and state.
' IsInitialised decides whether Refresh reloads, and any error becomes an abort-and-close reported
' through MainForm.ScreenCriticalError.
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.DAL

Namespace JobProduct.Editor
Public Class Configuration : Inherits RalnoRo.WinForms.Base.Configuration

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

    Public Property IsInitialised As Boolean = False
    Public Property SpawnParameters As SpawnParameters
    ''' <summary>
    ''' Defaults read by BusinessLogic.MainSaveButton_Click: close with OK after a save, and don't
    ''' reset.
    ''' </summary>
    Friend Property IsCloseOnSave As Boolean = True
    Friend Property IsResetOnSave As Boolean = False

    ''' <summary>
    ''' Typed as Object, so the SelectNextControl calls made through it are late-bound.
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
            Return CType(_fields, Fields)
        End Get
    End Property

    ''' <summary>
    ''' Each helper object is created only while its field is Nothing, so a repeat Initialise keeps
    ''' existing instances. The abort state and IsInitialised are still cleared each time.
    ''' </summary>
    Public Overrides Sub Initialise(ByVal spawnParameters As ISpawnParameters)
        Me.SpawnParameters = CType(spawnParameters, SpawnParameters)
        IsInitialised = False
        ClearAbortAndClose()
        DialogWidth = 620
        DialogHeight = 313
        ScreenTitle = "Add BOM Item or Kit"
        'Initialise the control classes
        Try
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

        Catch ex As ZALRONOR.Common.Structures.ScreenDataException
            SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As System.Exception
            SetAbortAndClose(RalnoRo.WinForms.Constants.ErrorType.Exception, ex.Message, ex.StackTrace)

        Finally
            If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
        End Try
    End Sub

    ''' <summary>
    ''' Applies the stored permission to each input, its label and Save; MainCancelButton is not in
    ''' this list.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()
        With Fields
            .ItemQtyTextBox.ControlPermissions.ApplyPermissionType()
            .ItemQtyTextBox_Label.ControlPermissions.ApplyPermissionType()
            .ProductTypeIDComboBox.ControlPermissions.ApplyPermissionType()
            .ProductTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .ProductIDComboBox.ControlPermissions.ApplyPermissionType()
            .ProductIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .ProductOptionIDComboBox.ControlPermissions.ApplyPermissionType()
            .ProductOptionIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .MainSaveButton.ControlPermissions.ApplyPermissionType()
        End With
    End Sub

    ''' <summary>
    ''' Cached combo data is cleared with events suppressed. Refresh then reloads because Initialise
    ''' left IsInitialised False. Enter and Escape are bound to Save and Cancel, initial values are
    ''' set, and only then is IsInitialised set True.
    ''' </summary>
    Public Overrides Sub ShowScreen()
        WFSV.IsSuppressEvents = True
        SCREENDATA.CacheItem = Nothing
        SCREENDATA.ProductTypeIDComboBox_CACHEITEM = Nothing 'ComboBox
        SCREENDATA.ProductIDComboBox_CACHEITEM = Nothing 'ComboBox
        SCREENDATA.ProductOptionIDComboBox_CACHEITEM = Nothing 'ComboBox
        WFSV.IsSuppressEvents = False
        Me.Refresh()
        DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
        DialogForm.CancelButton = Fields.MainCancelButton.ButtonControl
        Me.DataBinder.SetControlInitialValues()
        Me.IsInitialised = True
    End Sub

    Public Overrides Sub Refresh()
        Try
            ' A reload happens when not yet initialised, when dirty, or when the screen data is
            ' not valid. For example, after a save with IsResetOnSave, IsInitialised is False, so
            ' the controls reload.
            If IsInitialised = False OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid() Then
                _dataBinder.RefreshControls()
            End If
            IsContentShowing = True
            ' Permissions are computed before RefreshState so the state layer is applied on top of
            ' current dirty and validity results.
            _businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.ScreenInitialise)
            Fields.HeaderPanelSubTitleLabel.Caption = Me.DataBinder.GetScreenSubTitle()
            _businessLogic.RefreshState()
            SelectInitialControl()
            If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

        Catch ex As ZALRONOR.Common.Structures.ScreenDataException
            SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As System.Exception
            SetAbortAndClose(RalnoRo.WinForms.Constants.ErrorType.Exception, ex.Message, ex.StackTrace)

        Finally
            If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
        End Try
    End Sub

    Public Overrides Function GetScreenView() As LayoutPanel
        Return _view.CreateScreen()
    End Function

    Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)
        _businessLogic.KeyDown(key)
    End Sub

    ''' <summary>
    ''' Focuses the configured InitialControl if there is one, otherwise the first tab stop.
    ''' </summary>
    Public Overrides Sub SelectInitialControl()
        If InitialControl IsNot Nothing Then
            InitialControl.Focus()
            InitialControl.Select()
        Else
            SelectFirstControl()
        End If
    End Sub

    Friend Sub SelectNextControl(ByVal currentControl As System.Windows.Forms.Control,
     ByVal isForward As Boolean)
        ' wrap:=True makes F8 on the last control return to the first, and F7 on the first go to
        ' the last.
        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    Friend Sub SelectFirstControl()
        ' Starting the search from the form itself selects its first tab-stop control, nested
        ' containers included.
        Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub


End Class
End Namespace
