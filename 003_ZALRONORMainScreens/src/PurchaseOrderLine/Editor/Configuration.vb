' Sets up and runs a dialog screen for editing one purchase order line. Initialise builds the
' shared helper objects, each of which is handed this configuration, and sends any failure into
' the abort-and-close path. ShowScreen then clears the cached combo box items, runs Refresh and
' binds the controls' starting values. Refresh reloads controls only when needed, then reapplies
' permissions, the subtitle, the state and the focus. Controller connects button and field events
' to handlers in BusinessLogic, and State is a read-only set of six flags. Initialise must run
' before ShowScreen, because ShowScreen uses the helpers that Initialise creates.
Imports ZALRONOR.Common.Controls.ComboBoxes
Imports ZALRONOR.Common.Controls.TextBoxes
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Structures
Imports ZALRONOR.Main.Screens.PurchaseOrderLine.Editor
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Settings

Namespace PurchaseOrderLine.Editor

    ''' <summary>
    ''' Holds the screen's helper objects, which Initialise creates once, and exposes them to the
    ''' other helpers through the Friend properties below.
    ''' </summary>
    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
        Private _customMethods As CustomMethods

#Region "Main Window Astract Properties"
        ''' <summary>
        ''' Initialise sets this to False and ShowScreen sets it to True only at its very end. While
        ''' it is False, Refresh reloads every control.
        ''' </summary>
        Public Property IsInitialised As Boolean = False
        Public Property SpawnParameters As SpawnParameters
        Friend Property CustomMethodResult As ICustomMethodResult
        Friend Property IsCloseOnSave As Boolean = True
        Friend Property IsResetOnSave As Boolean = False
#End Region

#Region "Internals"
        ''' <summary>
        ''' Typed as Object, so calls made on it, such as SelectNextControl, are resolved at run
        ''' time rather than checked at compile time.
        ''' </summary>
        Friend ReadOnly Property Screen As Object
            Get
                Return DialogForm()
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
        ''' _fields is inherited from the base class and created in Initialise. This cast assumes it
        ''' holds this screen's Fields type.
        ''' </summary>
        Friend ReadOnly Property Fields As Fields
            Get
                Return CType(_fields, Fields)
            End Get
        End Property
        Friend ReadOnly Property CustomMethods As CustomMethods
            Get
                Return _customMethods
            End Get
        End Property

#End Region

        Public Overrides Sub Initialise(ByVal spawnParameters As ISpawnParameters)
            Me.SpawnParameters = CType(spawnParameters, SpawnParameters)
            Me.IsInitialised = False

            ' Clears any abort flag left from an earlier run, so the Finally check below reflects
            ' only this attempt.
            ClearAbortAndClose()
            DialogWidth = 620
            DialogHeight = 371

            ScreenTitle = "Purchase Order Line"

            Try
                'Must Do these instances so that CollectionProperties and other properties can be referenced on other form load functions.
                If _fields Is Nothing Then _fields = New Fields(Me)
                If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)

                ' The order matters. Controller's constructor reads config.Fields and
                ' config.BusinessLogic to attach its handlers, so both must exist before it runs.
                ' The Is Nothing checks mean a repeated Initialise reuses the same objects, so
                ' handlers are not attached a second time.
                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                If _controller Is Nothing Then _controller = New Controller(Me)
                If _view Is Nothing Then _view = New View(Me)

                _customMethods.Initialise()

            Catch sdEx As ScreenDataException
                ' Screen data errors keep their own error type and user message. Any other
                ' exception is reported as an unhandled screen error together with its stack
                ' trace.
                SetAbortAndClose(CType(sdEx.ErrorType, Integer), sdEx.Message, sdEx.ParameterText, sdEx.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
            Finally
                ' Runs whether or not an exception occurred, so an abort flag set anywhere during
                ' setup is passed on to the main form.
                If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
            End Try

        End Sub
        ''' <summary>
        ''' Applies the configured permission type to each editable field and its label, and to the
        ''' save and delete buttons.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()
            With Fields
                .BatchPriceTextBox.ControlPermissions.ApplyPermissionType()
                .BatchPriceTextBox_Label.ControlPermissions.ApplyPermissionType()
                .BatchQtyTextBox.ControlPermissions.ApplyPermissionType()
                .BatchQtyTextBox_Label.ControlPermissions.ApplyPermissionType()
                .ItemQtyTextBox.ControlPermissions.ApplyPermissionType()
                .ItemQtyTextBox_Label.ControlPermissions.ApplyPermissionType()
                .LinePriceTextBox.ControlPermissions.ApplyPermissionType()
                .LinePriceTextBox_Label.ControlPermissions.ApplyPermissionType()
                .ProductTypeIDComboBox.ControlPermissions.ApplyPermissionType()
                .ProductTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .PurchaseOrderLineNoTextTextBox.ControlPermissions.ApplyPermissionType()
                .PurchaseOrderLineNoTextTextBox_Label.ControlPermissions.ApplyPermissionType()
                .SupplierProductIDComboBox.ControlPermissions.ApplyPermissionType()
                .SupplierProductIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .ProductOptionIDComboBox.ControlPermissions.ApplyPermissionType()
                .ProductOptionIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
                .MainDeleteButton.ControlPermissions.ApplyPermissionType()
            End With
        End Sub
        Public Overrides Sub ShowScreen()
            ' Event suppression is on only while the cached items are cleared and is switched off
            ' before Refresh runs.
            WFSV.IsSuppressEvents = True
            SCREENDATA.CacheItem = Nothing

            SCREENDATA.ProductTypeIDComboBox_CACHEITEM = Nothing
            SCREENDATA.SupplierProductIDComboBox_CACHEITEM = Nothing
            SCREENDATA.ProductOptionIDComboBox_CACHEITEM = Nothing
            WFSV.IsSuppressEvents = False

            ' After Initialise, IsInitialised is still False at this point, so this Refresh always
            ' reloads the controls. A reopened screen with a clean binder and valid data still
            ' gets a full reload.
            Refresh()

            ' Under standard WinForms behaviour, Enter in the dialog presses Save and Escape
            ' presses Cancel.
            DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
            DialogForm.CancelButton = Fields.MainCancelButton.ButtonControl

            DataBinder.SetControlInitialValues()
            ' Set only after the initial values are bound, so the first Refresh above counts as
            ' uninitialised.
            IsInitialised = True
        End Sub
        Public Overrides Sub Refresh()

            Try

                ' Controls are reloaded when any of three conditions holds: not yet initialised,
                ' binder dirty, or screen data invalid. For example, an initialised, clean and
                ' valid screen gives False OrElse False OrElse False, so the reload is skipped,
                ' but permissions, subtitle, state and focus below are still refreshed.
                If (Not IsInitialised OrElse _dataBinder.IsDirty) OrElse (Not SCREENDATA.IsValid) Then
                    _dataBinder.RefreshControls()
                End If
                IsContentShowing = True

                'Main
                _businessLogic.Main_RefreshControlPermissions(UserInteractionType.View, Nothing)

                Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle

                _businessLogic.RefreshState()
                SelectInitialControl()

                If RENNONOR.IsRefreshMenuCount Then Main.MainForm.RefreshMenuItems()

            Catch sdEx As ScreenDataException
                SetAbortAndClose(CType(sdEx.ErrorType, Integer), sdEx.Message, sdEx.ParameterText, sdEx.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
            Finally
                ' As in Initialise, a failure anywhere in the refresh is passed to the main form
                ' through the abort flag.
                If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
            End Try

        End Sub
        Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
            Return _view.CreateScreen()
        End Function
        Public Overrides Sub KeyDown(key As KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub
        Public Overrides Sub SelectInitialControl()

            ' Uses InitialControl when one is set and otherwise falls back to the first tab stop.
            If InitialControl IsNot Nothing Then
                InitialControl.Focus()
                InitialControl.Select()
            Else
                SelectFirstControl()
            End If
        End Sub
        Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
            ' With wrap:=True, moving forward from the last tab stop goes back to the first, and
            ' moving backward from the first goes to the last. Only tab-stop controls, including
            ' nested ones, are considered.
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub
        Friend Sub SelectFirstControl()
            ' Starting the search from the screen itself makes the forward search land on its
            ' first tab stop among the nested controls.
            Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub
    End Class

    ''' <summary>
    ''' The six flags can be set only through the constructor. Sub New assigns the
    ''' underscore-prefixed backing fields that VB creates for each auto-property.
    ''' </summary>
    Public Structure State
        Public ReadOnly Property Add As Boolean
        Public ReadOnly Property Edit As Boolean
        Public ReadOnly Property HasNoProductOption As Boolean
        Public ReadOnly Property IsCancelled As Boolean
        Public ReadOnly Property IsConfirmed As Boolean
        Public ReadOnly Property IsPending As Boolean
        Sub New(Add As Boolean, Edit As Boolean, HasNoProductOption As Boolean, IsCancelled As Boolean, IsConfirmed As Boolean, IsPending As Boolean)
            _Add = Add
            _Edit = Edit
            _HasNoProductOption = HasNoProductOption
            _IsCancelled = IsCancelled
            _IsConfirmed = IsConfirmed
            _IsPending = IsPending
        End Sub
    End Structure

    ''' <summary>
    ''' Subscribes BusinessLogic handlers to the screen's controls. Controller keeps no reference of
    ''' its own, and each delegate is bound to the config's single BusinessLogic instance. Among the
    ''' text boxes, only batch price and batch quantity get TextChanged and Validated handlers.
    ''' </summary>
    Public Class Controller
        Sub New(config As Configuration)
            With config

                AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

                AddHandler .Fields.BatchPriceTextBox.TextChanged, AddressOf .BusinessLogic.BatchPriceTextBox_TextChanged
                AddHandler .Fields.BatchPriceTextBox.Validated, AddressOf .BusinessLogic.BatchPriceTextBox_Validated
                AddHandler .Fields.BatchQtyTextBox.TextChanged, AddressOf .BusinessLogic.BatchQtyTextBox_TextChanged
                AddHandler .Fields.BatchQtyTextBox.Validated, AddressOf .BusinessLogic.BatchQtyTextBox_Validated
                AddHandler .Fields.ProductTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProductTypeIDComboBox_SelectedValueChanged
                AddHandler .Fields.SupplierProductIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.SupplierProductIDComboBox_SelectedValueChanged
                AddHandler .Fields.ProductOptionIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProductOptionIDComboBox_SelectedValueChanged
            End With
        End Sub
    End Class

End Namespace
