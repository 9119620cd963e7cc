' Assembles the purchase order processing screen on top of the RalnoRo WinForms base Configuration
' and owns the parts it is built from: Fields, CustomMethods, DataBinder, BusinessLogic,
' Controller and View. Initialise creates each part only if it is missing, so calling it again
' reuses them and resets only the spawn parameters, flags and abort state. ShowScreen then clears
' cached screen data, calls Refresh and wires the default buttons. Refresh rebinds controls when
' needed, runs PostInitialise on an uninitialised pass, and reapplies permissions, subtitle, state
' and focus. BusinessLogic reaches these parts through the Friend properties.
Imports RalnoRo.WinForms.Settings

Namespace PurchaseOrder_Process.Editor
Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _customMethods As CustomMethods

#Region "Properties"
    ''' <summary>
    ''' IsInitialised is False from Initialise until the end of ShowScreen, and again after a save
    ''' that asks for a reload. Refresh uses it to decide whether to rebind and to run
    ''' PostInitialise.
    ''' </summary>
    Public Property IsInitialised() As Boolean = False
    Public Property SpawnParameters As SpawnParameters
    Friend Property CustomMethodResult As ZALRONOR.Common.Structures.ICustomMethodResult
    ''' <summary>
    ''' These defaults make a successful save close the dialog with OK instead of reloading it.
    ''' </summary>
    Friend Property IsCloseOnSave As Boolean = True
    Friend Property IsResetOnSave As Boolean = False
#End Region

#Region "Internal Properties (Locals)"
    ''' <summary>
    ''' Typed as Object, so calls made through Screen, such as SelectNextControl and ActiveControl,
    ''' are resolved at run time against the dialog form.
    ''' </summary>
    Friend ReadOnly Property Screen() As Object
        Get
            Return Me.DialogForm
        End Get
    End Property
    Friend ReadOnly Property BusinessLogic() As BusinessLogic
        Get
            Return _businessLogic
        End Get
    End Property
    Friend ReadOnly Property DataBinder() As DataBinder
        Get
            Return _dataBinder
        End Get
    End Property
    Friend ReadOnly Property Fields() As Fields
        Get
            ' Returns Nothing until Initialise has created the screen's Fields instance.
            Return CType(_fields, Fields)
        End Get
    End Property
    Friend ReadOnly Property CustomMethods() As CustomMethods
        Get
            Return _customMethods
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Any failure while building the parts is turned into an abort and reported through
    ''' MainForm.ScreenCriticalError. In that case the parts created after the failing one remain
    ''' Nothing.
    ''' </summary>
    Public Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
        Me.SpawnParameters = CType(spawnParameters, SpawnParameters)
        Me.IsInitialised = False
        Me.ClearAbortAndClose()
        MyBase.DialogWidth = 620
        MyBase.DialogHeight = 342
        MyBase.ScreenTitle = "Purchase Order Processing"
        Try
            If _fields Is Nothing Then _fields = New Fields(Me)
            If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
            If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
            If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
            If _controller Is Nothing Then _controller = New Controller(Me)
            If _view Is Nothing Then _view = New View(Me)
            _customMethods.Initialise()
        Catch ex As Common.Structures.ScreenDataException
            Me.SetAbortAndClose(CType(ex.ErrorType, Integer), ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            Me.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
        Finally
            If Me.IsAbortAndClose Then MainForm.ScreenCriticalError(Me, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Applies the starting permissions of every editable control, label and the Save button.
    ''' Cancel is not among them.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()
        With Me.Fields
            .SupplierContactEmailTextBox.ControlPermissions.ApplyPermissionType()
            .SupplierContactEmailTextBox_Label.ControlPermissions.ApplyPermissionType()
            .Confirm_Purchase_OrderCheckBox.ControlPermissions.ApplyPermissionType()
            .Confirm_Purchase_OrderCheckBox_Label.ControlPermissions.ApplyPermissionType()
            .Send_Purchase_OrderCheckBox.ControlPermissions.ApplyPermissionType()
            .Send_Purchase_OrderCheckBox_Label.ControlPermissions.ApplyPermissionType()
            .CommTypeIDComboBox.ControlPermissions.ApplyPermissionType()
            .CommTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .MainSaveButton.ControlPermissions.ApplyPermissionType()
        End With
    End Sub

    Public Overrides Sub ShowScreen()
        WFSV.IsSuppressEvents = True

        'edit
        SCREENDATA.CacheItem = Nothing
        SCREENDATA.CommTypeIDComboBox_CACHEITEM = Nothing

        WFSV.IsSuppressEvents = False

        Me.Refresh()

        ' Enter now triggers Save and Esc triggers Cancel, through the standard WinForms
        ' AcceptButton and CancelButton behaviour.
        Me.DialogForm.AcceptButton = CType(Me.Fields.MainSaveButton.ButtonControl, Windows.Forms.IButtonControl)
        Me.DialogForm.CancelButton = Me.Fields.MainCancelButton.ButtonControl
        Me.Fields.MainSaveButton.Caption = "&Process"


        Me.DataBinder.SetControlInitialValues()

        ' IsInitialised is set to True only after the first Refresh and the initial values. Later
        ' refreshes therefore skip rebinding while the screen is clean and its data is valid.
        Me.IsInitialised = True

    End Sub

    Public Overrides Sub Refresh()
        Try

            ' The controls are rebound when the screen is not initialised, when it is dirty, or
            ' when the screen data is invalid. For example, after a save with IsInitialised False
            ' they are rebound. A clean, valid, initialised screen keeps its controls.
            If Not (Me.IsInitialised AndAlso Not Me.DataBinder.IsDirty) OrElse Not SCREENDATA.IsValid() Then Me.DataBinder.RefreshControls()
            Me.IsContentShowing = True

            'Post-Initialise
            If Not Me.IsInitialised Then
                ' PostInitialise runs only on uninitialised passes, which are the first show and a
                ' reload after saving.
                CustomMethodResult = Me.CustomMethods.PostInitialise()
                If (CustomMethodResult.HasUserErrorMessage) Then RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(CustomMethodResult.UserErrorMessage, False)
            End If

            'Apply Main permissions
            Me.BusinessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.AllEvents)

            'Set SubTitleLabel
            Me.Fields.HeaderPanelSubTitleLabel.Caption = Me.DataBinder.GetScreenSubTitle()

            ' RefreshState runs after the permission refresh, so its state rules are applied on
            ' top of the dirty-based button permissions.
            Me.BusinessLogic.RefreshState()

            'Set the first control on the screen.
            Me.SelectInitialControl()
            If ZALRONOR.Common.Helpers.RENNONOR.IsRefreshMenuCount = True Then
                MainForm.RefreshMenuItems()
            End If
        Catch ex As Common.Structures.ScreenDataException
            Me.SetAbortAndClose(CType(ex.ErrorType, Integer), ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            Me.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
        Finally
            If Me.IsAbortAndClose Then MainForm.ScreenCriticalError(Me, Nothing)
        End Try
    End Sub

    Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
        Return _view.CreateScreen()
    End Function

    Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)
        _businessLogic.KeyDown(key)
    End Sub

    Public Overrides Sub SelectInitialControl()
        If Me.InitialControl Is Nothing Then
            Me.SelectFirstControl()
        Else
            Me.InitialControl.Focus()
            Me.InitialControl.Select()
        End If
    End Sub

    Friend Sub SelectNextControl(ByVal currentControl As Windows.Forms.Control, ByVal isForward As Boolean)
        ' With wrap set to True, F8 on the last tab stop moves to the first one, and F7 on the
        ' first moves to the last.
        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub
    Friend Sub SelectFirstControl()
        ' Starting the walk from the form itself, going forward, lands on its first tab stop.
        Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

End Class
End Namespace
