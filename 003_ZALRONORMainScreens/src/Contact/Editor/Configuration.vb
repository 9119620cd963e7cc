' Runs a contact editor dialog. Initialise sets the dialog size and title, then creates the
' Fields, DataBinder, BusinessLogic, Controller and View helpers, each built around this
' configuration. ShowScreen clears cached screen data and refreshes, then links the save and
' cancel buttons to Enter and Escape, loads initial control values and marks the screen
' initialised. Refresh rebinds controls only when needed, then reapplies read permissions, the
' subtitle, state and focus. Failures in Initialise or Refresh become an abort-and-close that is
' reported to the main form.
Imports ZALRONOR.Common
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Structures
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Grids
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Layout.Panels


Namespace Contact.Editor
    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

        ''' <summary>
        ''' These helpers are created only when still Nothing, so calling Initialise again reuses
        ''' the existing instances.
        ''' </summary>
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller

        ''' <summary>
        ''' Stays False from the start of Initialise until the end of ShowScreen, which makes the
        ''' first Refresh always rebind the controls.
        ''' </summary>
        Public Property IsInitialised As Boolean = False
        Public Property SpawnParameters As SpawnParameters
        Friend Property IsCloseOnSave As Boolean = True
        Friend Property IsResetOnSave As Boolean = False

        ''' <summary>
        ''' The property has no As clause, so it is typed Object and calls made on it, such as
        ''' SelectNextControl, are late-bound.
        ''' </summary>
        Friend ReadOnly Property Screen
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
        ''' Casts the base class's _fields to this screen's Fields type, so it is Nothing until
        ''' Initialise has created it.
        ''' </summary>
        Friend ReadOnly Property Fields As Fields
            Get
                Return CType(_fields, Fields)
            End Get
        End Property

        Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)
            Me.SpawnParameters = CType(spawnParameters, SpawnParameters)
            ' The flag and the abort state are reset first, so an earlier failed run does not
            ' carry over into this one.
            IsInitialised = False
            ClearAbortAndClose()
            DialogWidth = 570
            DialogHeight = 690
            ScreenTitle = "Contact"
            Try
                ' The order matters because the Controller constructor reads Fields and
                ' BusinessLogic from this configuration. The Is Nothing guards also keep a
                ' repeated Initialise from building a second Controller and adding every event
                ' handler twice.
                If _fields Is Nothing Then _fields = New Fields(Me)
                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                If _controller Is Nothing Then _controller = New Controller(Me)
                If _view Is Nothing Then _view = New View(Me)
            Catch ex As ScreenDataException
                ' A ScreenDataException carries its own error type, parameter text and user
                ' message, while any other exception is recorded as an unhandled screen error with
                ' its stack trace.
                SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As System.Exception
                SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
            Finally
                ' Finally runs after either catch, so the main form is told once, and only when an
                ' abort was set.
                If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
            End Try
        End Sub

        ''' <summary>
        ''' Each listed control and label applies its own configured permission type, in the order
        ''' written.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()
            With Fields
                .DepartmentTextBox.ControlPermissions.ApplyPermissionType()

                .DepartmentTextBox_Label.ControlPermissions.ApplyPermissionType()

                .EmailAddressTextBox.ControlPermissions.ApplyPermissionType()

                .EmailAddressTextBox_Label.ControlPermissions.ApplyPermissionType()

                .FaxNoTextBox.ControlPermissions.ApplyPermissionType()

                .FaxNoTextBox_Label.ControlPermissions.ApplyPermissionType()

                .FirstNameTextBox.ControlPermissions.ApplyPermissionType()

                .HomePhoneTextBox.ControlPermissions.ApplyPermissionType()

                .HomePhoneTextBox_Label.ControlPermissions.ApplyPermissionType()

                .IsActiveCheckBox.ControlPermissions.ApplyPermissionType()

                .IsActiveCheckBox_Label.ControlPermissions.ApplyPermissionType()

                .IsKeyContactCheckBox.ControlPermissions.ApplyPermissionType()

                .IsKeyContactCheckBox_Label.ControlPermissions.ApplyPermissionType()

                .IsPurchaseOrderContactCheckBox.ControlPermissions.ApplyPermissionType()

                .IsPurchaseOrderContactCheckBox_Label.ControlPermissions.ApplyPermissionType()

                .LastNameTextBox.ControlPermissions.ApplyPermissionType()

                .MobilePhoneTextBox.ControlPermissions.ApplyPermissionType()

                .MobilePhoneTextBox_Label.ControlPermissions.ApplyPermissionType()

                .NotesTextBox.ControlPermissions.ApplyPermissionType()

                .NotesTextBox_Label.ControlPermissions.ApplyPermissionType()

                .OfficePhoneTextBox.ControlPermissions.ApplyPermissionType()

                .OfficePhoneTextBox_Label.ControlPermissions.ApplyPermissionType()

                .PositionTextBox.ControlPermissions.ApplyPermissionType()

                .PositionTextBox_Label.ControlPermissions.ApplyPermissionType()

                .TitleIDComboBox.ControlPermissions.ApplyPermissionType()

                .TitleIDComboBox_Label.ControlPermissions.ApplyPermissionType()

                .ShortAddressTextBox.ControlPermissions.ApplyPermissionType()

                .ShortAddressTextBox_Label.ControlPermissions.ApplyPermissionType()

                .Main_EditAddressButton.ControlPermissions.ApplyPermissionType()

                .MainSaveButton.ControlPermissions.ApplyPermissionType()

                .MainDeleteButton.ControlPermissions.ApplyPermissionType()

            End With
        End Sub

        Public Overrides Sub ShowScreen()
            ' Events are suppressed while the two cached items are cleared so that no change
            ' handler reacts to the reset, and they are re-enabled before Refresh runs.
            WFSV.IsSuppressEvents = True
            SCREENDATA.CacheItem = Nothing
            SCREENDATA.TitleIDComboBox_CACHEITEM = Nothing
            WFSV.IsSuppressEvents = False
            ' IsInitialised is still False at this point, so this Refresh always calls
            ' RefreshControls.
            Refresh()
            ' With these set, Enter runs the save button and Escape runs the cancel button.
            DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
            DialogForm.CancelButton = Fields.MainCancelButton.ButtonControl
            DataBinder.SetControlInitialValues()
            ' Setting this last means later Refresh calls can skip rebinding when nothing is
            ' dirty.
            IsInitialised = True
        End Sub

        Public Overrides Sub Refresh()
            Try
                ' For example, on first show IsInitialised is False, so the controls are rebound.
                ' On a later refresh with a clean binder and valid screen data the condition is
                ' False, and the values on screen are kept.
                If (Not IsInitialised OrElse _dataBinder.IsDirty) OrElse Not SCREENDATA.IsValid Then _dataBinder.RefreshControls()
                IsContentShowing = True
                ' Control permissions are recomputed for a read interaction on every refresh,
                ' whether or not the controls were rebound.
                _businessLogic.Main_RefreshControlPermissions(UserInteractionType.Read)
                Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle
                _businessLogic.RefreshState()
                SelectInitialControl()
                ' The main form's menu items are rebuilt only when the RENNONOR flag asks for it.
                If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()
            Catch ex As ScreenDataException
                SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As System.Exception
                SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
            Finally
                ' The same abort handling as in Initialise applies to any failure during a
                ' refresh.
                If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
            End Try
        End Sub

        Public Overrides Function GetScreenView() As LayoutPanel
            Return _view.CreateScreen
        End Function

        ''' <summary>
        ''' Key handling is passed straight to BusinessLogic.
        ''' </summary>
        Public Overrides Sub KeyDown(key As KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub

        ''' <summary>
        ''' If no InitialControl is set, focus falls back to the first tab stop on the dialog.
        ''' </summary>
        Public Overrides Sub SelectInitialControl()
            If Not InitialControl Is Nothing Then
                InitialControl.Focus()
                InitialControl.Select()
            Else
                SelectFirstControl()
            End If
        End Sub

        Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
            ' Only tab-stop controls, including nested ones, are considered, and wrap lets the
            ' search move from the last control back to the first.
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

        Friend Sub SelectFirstControl()
            ' Starting the search from the form itself selects its first tab-stop control in tab
            ' order.
            Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

    End Class

    ''' <summary>
    ''' An immutable pair of flags that can only be set through the constructor.
    ''' </summary>
    Public Structure State
        Public ReadOnly Property Add As Boolean

        Public ReadOnly Property Edit As Boolean

        Public Sub New(Add As Boolean, Edit As Boolean)
            Me.Add = Add
            Me.Edit = Edit
        End Sub
    End Structure

    ''' <summary>
    ''' Connects control events to BusinessLogic handlers when it is constructed, so Fields and
    ''' BusinessLogic must already exist. Nothing here removes the handlers.
    ''' </summary>
    Public Class Controller

        Public Sub New(config As Configuration)
            With config
                ' The delete, save, cancel and edit-address buttons are wired through their Click
                ' events.
                AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                AddHandler .Fields.Main_EditAddressButton.Click, AddressOf .BusinessLogic.MAIN_EDITADDRESSBUTTON_Click
                AddHandler .Fields.DepartmentTextBox.TextChanged, AddressOf .BusinessLogic.DepartmentTextBox_TextChanged
                AddHandler .Fields.EmailAddressTextBox.TextChanged, AddressOf .BusinessLogic.EmailAddressTextBox_TextChanged
                AddHandler .Fields.FaxNoTextBox.TextChanged, AddressOf .BusinessLogic.FaxNoTextBox_TextChanged
                AddHandler .Fields.FirstNameTextBox.TextChanged, AddressOf .BusinessLogic.FirstNameTextBox_TextChanged
                AddHandler .Fields.HomePhoneTextBox.TextChanged, AddressOf .BusinessLogic.HomePhoneTextBox_TextChanged
                ' Check boxes report changes through ToggleStateChanged, while text boxes use
                ' TextChanged.
                AddHandler .Fields.IsActiveCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsActiveCheckBox_ToggleStateChanged
                AddHandler .Fields.IsKeyContactCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsKeyContactCheckBox_ToggleStateChanged
                AddHandler .Fields.IsPurchaseOrderContactCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsPurchaseOrderContactCheckBox_ToggleStateChanged
                AddHandler .Fields.LastNameTextBox.TextChanged, AddressOf .BusinessLogic.LastNameTextBox_TextChanged
                AddHandler .Fields.MobilePhoneTextBox.TextChanged, AddressOf .BusinessLogic.MobilePhoneTextBox_TextChanged
                AddHandler .Fields.NotesTextBox.TextChanged, AddressOf .BusinessLogic.NotesTextBox_TextChanged
                AddHandler .Fields.OfficePhoneTextBox.TextChanged, AddressOf .BusinessLogic.OfficePhoneTextBox_TextChanged
                AddHandler .Fields.PositionTextBox.TextChanged, AddressOf .BusinessLogic.PositionTextBox_TextChanged
                ' The title combo box reports its changes through SelectedValueChanged.
                AddHandler .Fields.TitleIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TitleIDComboBox_SelectedValueChanged
            End With
        End Sub
    End Class
End Namespace
