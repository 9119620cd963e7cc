Option Explicit On
Option Infer Off
Option Strict Off

Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Enums
Imports RalnoRo.WinForms.Constants
Imports ZALRONOR.Common.Structures
Imports ZALRONOR.Common.Helpers

Namespace Stock_Add.Editor
''' <summary>
''' Owns the screen's parts (fields, binder, logic, controller, view) and its dialog settings.
''' </summary>
Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration
#Region "Screen Framework Members"

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

#End Region

    ''' <summary>
    ''' By default a successful save closes the dialog rather than resetting it.
    ''' </summary>
    Public Sub New()
        IsInitialised = False
        IsCloseOnSave = True
        IsResetOnSave = False
    End Sub

    ''' <summary>
    ''' Set False at the start of Initialise and True only at the end of ShowScreen, so Refresh can
    ''' tell the first load from later refreshes.
    ''' </summary>
    Public Property IsInitialised() As Boolean

    ''' <summary>
    ''' Holds the parameters passed to Initialise; they are stored before anything else there can
    ''' fail.
    ''' </summary>
    Public Property SpawnParameters() As SpawnParameters

    Friend Property IsCloseOnSave() As Boolean
    Friend Property IsResetOnSave() As Boolean

    ''' <summary>
    ''' The dialog form, typed as Object, so calls on it are late-bound.
    ''' </summary>
    Friend ReadOnly Property Screen As Object
        Get
            Return DialogForm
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
            Return _fields
        End Get
    End Property

    ''' <summary>
    ''' Resets the flags, sizes and titles the dialog, then builds any missing screen parts, each
    ''' handed this Configuration. Any exception becomes an abort-and-close request, and the Finally
    ''' block reports it as a critical error.
    ''' </summary>
    Public Overrides Sub Initialise(ByVal spawnParams As RalnoRo.WinForms.Interfaces.ISpawnParameters)
        Me.SpawnParameters = spawnParams
        IsInitialised = False
        ClearAbortAndClose()

        ' The dialog is 620 wide by 342 high.
        DialogWidth = 620
        DialogHeight = 342
        ScreenTitle = "Add Unlisted Stock"
        Try
            ' Each part is created once and reused if Initialise runs again.
            If _fields Is Nothing Then _fields = New Fields(Me)
            ' Parts are built in this order: fields, binder, logic, controller and finally the
            ' view that GetScreenView needs.
            If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
            If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
            If _controller Is Nothing Then _controller = New Controller(Me)
            If _view Is Nothing Then _view = New View(Me)
        Catch ex As ScreenDataException
            ' A ScreenDataException carries its own error type and user message, while any other
            ' exception is reported as unhandled, with its stack trace as the parameter text.
            SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
        Finally
            ' The check sits in Finally so the critical error is raised after either catch branch
            ' has set the abort state.
            If IsAbortAndClose Then
                MainForm.ScreenCriticalError(Me, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Stock_Add\Stock_Add.Editor\Configuration.vb", "Initialise")
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Each of the five data controls and its label, plus the save button, applies its permission
    ''' type; the cancel button is not included.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()
        With Fields
            .LocationIDComboBox.ControlPermissions.ApplyPermissionType()
            .LocationIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .ProductTypeIDComboBox.ControlPermissions.ApplyPermissionType()
            .ProductTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .StockLocationIDComboBox.ControlPermissions.ApplyPermissionType()
            .StockLocationIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .StockQtyTextBox.ControlPermissions.ApplyPermissionType()
            .StockQtyTextBox_Label.ControlPermissions.ApplyPermissionType()
            .ProductIDComboBox.ControlPermissions.ApplyPermissionType()
            .ProductIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .MainSaveButton.ControlPermissions.ApplyPermissionType()
        End With
    End Sub

    ''' <summary>
    ''' The order is: clear the caches, Refresh, wire the dialog keys, apply initial values, then
    ''' mark the screen initialised.
    ''' </summary>
    Public Overrides Sub ShowScreen()
        ' Cached lookup data is cleared with events suppressed so no change handler runs
        ' mid-clear.
        RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
        SCREENDATA.CacheItem = Nothing
        SCREENDATA.LocationIDComboBox_CACHEITEM = Nothing
        SCREENDATA.ProductTypeIDComboBox_CACHEITEM = Nothing
        SCREENDATA.StockLocationIDComboBox_CACHEITEM = Nothing
        SCREENDATA.ProductIDComboBox_CACHEITEM = Nothing
        RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
        ' IsInitialised is still False here, so this Refresh always repopulates the controls from
        ' the binder.
        Refresh()
        ' Enter triggers Save and Esc triggers Cancel.
        DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
        DialogForm.CancelButton = Fields.MainCancelButton.ButtonControl

        ' Initial values are applied after the first Refresh and before IsInitialised is set.
        DataBinder.SetControlInitialValues()


        ' From here on, Refresh reloads controls only when the binder is dirty or SCREENDATA is
        ' invalid.
        IsInitialised = True
    End Sub

    Public Overrides Sub Refresh()
        Try
            'Populate data-bound screen values.
            If Not (IsInitialised AndAlso Not _dataBinder.IsDirty) OrElse Not SCREENDATA.IsValid() Then _dataBinder.RefreshControls()
            ' Content is marked as showing even when the control reload was skipped.
            IsContentShowing = True

            'Refresh control permissions.
            _businessLogic.Main_RefreshControlPermissions(UserInteractionType.Refresh)

            'Refresh State
            _businessLogic.RefreshState()


            'Select the initial control.
            SelectInitialControl()

            ' Menu items are rebuilt only when this setting asks for it.
            If RENNONOR.IsRefreshMenuCount Then
                MainForm.RefreshMenuItems()
            End If

        Catch ex As ScreenDataException
            SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
        Finally
            If IsAbortAndClose Then
                MainForm.ScreenCriticalError(Me, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Stock_Add\Stock_Add.Editor\Configuration.vb", "Refresh")
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Relies on Initialise having created _view.
    ''' </summary>
    Public Overrides Function GetScreenView() As LayoutPanel
        Return _view.CreateScreen()
    End Function

    ''' <summary>
    ''' Key handling is delegated wholly to the business logic.
    ''' </summary>
    Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)
        _businessLogic.KeyDown(key)
    End Sub


    ''' <summary>
    ''' A preset InitialControl is focused and selected; otherwise the first tab stop gets focus.
    ''' </summary>
    Public Overrides Sub SelectInitialControl()
        If MyBase.InitialControl Is Nothing Then
            SelectFirstControl()
        Else
            InitialControl.Focus()
            InitialControl.Select()
        End If
    End Sub

    ''' <summary>
    ''' Screen is late-bound, so these named arguments are resolved at run time against the form's
    ''' SelectNextControl.
    ''' </summary>
    Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
        ' Wrap is on, so F7/F8 cycle through tab stops without stopping at the ends.
        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    Friend Sub SelectFirstControl()
        ' Starting the search from the form itself, moving forward, selects the first tab stop in
        ' tab order.
        Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

End Class
End Namespace
