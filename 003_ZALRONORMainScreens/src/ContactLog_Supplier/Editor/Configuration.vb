' Configures the supplier contact-log editor dialog. Initialise sets its size and title, then
' creates the Fields, DataBinder, BusinessLogic, Controller and View objects, each only when it is
' missing, in an order that lets Controller wire every control event to a BusinessLogic handler.
' ShowScreen clears the cached combo items with events suppressed, runs Refresh, binds Enter and
' Escape to the save and cancel buttons, and loads initial values; only after that is the screen
' marked initialised. Refresh reloads control values only when needed, then updates permissions,
' subtitle, state and focus. Initialise and Refresh both turn any exception into the
' abort-and-close path, which reports to the main form.
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms

#Region "   ContactLog_Supplier.Base.Configuration   "

Namespace ContactLog_Supplier.Editor

    ''' <summary>
    ''' Holds the screen's helper objects and drives its lifecycle. Initialise must run before the
    ''' other members, because the helpers and the Fields property are only set there.
    ''' </summary>
    Public Class Configuration

        Inherits RalnoRo.WinForms.Base.Configuration

        ''' <summary>
        ''' Created last in Initialise and used only by GetScreenView to build the layout.
        ''' </summary>
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        ''' <summary>
        ''' Kept so that Initialise does not build a second Controller. Its constructor's handler
        ''' subscriptions are what tie the controls to BusinessLogic.
        ''' </summary>
        Private _controller As Controller

        ''' <summary>
        ''' Stays False from Initialise until the end of ShowScreen. Refresh relies on this to force
        ''' a full control reload during the first refresh.
        ''' </summary>
        Public Property IsInitialised As Boolean = False
        Public Property SpawnParameters As SpawnParameters

        Friend Property IsCloseOnSave As Boolean = True
        Friend Property IsResetOnSave As Boolean = False

        ''' <summary>
        ''' Typed as Object, so the SelectNextControl calls below are resolved at run time against
        ''' the dialog form.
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

        ''' <summary>
        ''' Casts the base class's field set to this screen's Fields type. It is Nothing until
        ''' Initialise creates it.
        ''' </summary>
        Friend ReadOnly Property Fields As Fields
            Get
                Return DirectCast(_fields, Fields)
            End Get
        End Property

        Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)

            Me.SpawnParameters = DirectCast(spawnParameters, SpawnParameters)

            ' Reset first so that Refresh treats a repeated Initialise as a fresh screen until
            ' ShowScreen completes.
            IsInitialised = False
            ClearAbortAndClose()

            DialogWidth = 1020
            DialogHeight = 545

            ScreenTitle = "Contact Log (Supplier)"

            Try

                ' Each helper is built only when missing, so a repeated Initialise keeps the
                ' existing objects and their event subscriptions. The order matters: Controller
                ' reads Fields and BusinessLogic in its constructor, so both must exist before it.
                If Me._fields Is Nothing Then Me._fields = New Fields(Me)

                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                If _controller Is Nothing Then _controller = New Controller(Me)
                If _view Is Nothing Then _view = New View(Me)

            Catch ex As Common.Structures.ScreenDataException
                ' Screen data failures carry their own error type, parameter text and user
                ' message, and these are passed on to the abort.
                SetAbortAndClose(CInt(ex.ErrorType), ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception
                SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)

            Finally
                ' Runs after either catch, so any failure while building the helpers hands the
                ' screen to the main form's critical error handling.
                If IsAbortAndClose Then
                    My.Forms.MainForm.ScreenCriticalError(Me)
                End If

            End Try

        End Sub

        Public Overrides Sub ApplyInitialPermissions()

            ' Each control and its caption label apply their own permission type. The buttons have
            ' no label entries.
            With Me.Fields
                .ActionByUIDComboBox.ControlPermissions.ApplyPermissionType()
                .ActionByUIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .ActionDateDatePicker.ControlPermissions.ApplyPermissionType()
                .ActionDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
                .ActionPriorityIDComboBox.ControlPermissions.ApplyPermissionType()
                .ActionPriorityIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .AddedByUIDComboBox.ControlPermissions.ApplyPermissionType()
                .AddedByUIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .AddedDateTimeDateTimePicker.ControlPermissions.ApplyPermissionType()
                .AddedDateTimeDateTimePicker_Label.ControlPermissions.ApplyPermissionType()
                .CompletedByUIDComboBox.ControlPermissions.ApplyPermissionType()
                .CompletedByUIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .CompletedDateTimeDateTimePicker.ControlPermissions.ApplyPermissionType()
                .CompletedDateTimeDateTimePicker_Label.ControlPermissions.ApplyPermissionType()
                .NotesTextBox.ControlPermissions.ApplyPermissionType()
                .NotesTextBox_Label.ControlPermissions.ApplyPermissionType()
                .SubjectTextBox.ControlPermissions.ApplyPermissionType()
                .SubjectTextBox_Label.ControlPermissions.ApplyPermissionType()
                .ContactIDComboBox.ControlPermissions.ApplyPermissionType()
                .ContactIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .SupplierNameTextBox.ControlPermissions.ApplyPermissionType()
                .SupplierNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .Main_CompleteContactLogButton.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
                .MainDeleteButton.ControlPermissions.ApplyPermissionType()
            End With

        End Sub

        Public Overrides Sub ShowScreen()

            ' suppress events while the cached items are cleared
            WFSV.IsSuppressEvents = True

            SCREENDATA.CacheItem = Nothing

            SCREENDATA.ActionByUIDComboBox_CACHEITEM = Nothing
            SCREENDATA.ActionPriorityIDComboBox_CACHEITEM = Nothing
            SCREENDATA.AddedByUIDComboBox_CACHEITEM = Nothing
            SCREENDATA.CompletedByUIDComboBox_CACHEITEM = Nothing
            SCREENDATA.ContactIDComboBox_CACHEITEM = Nothing

            ' Events are switched back on before Refresh, so changes made by the refresh and by
            ' the initial values raise their handlers normally.
            WFSV.IsSuppressEvents = False
            ' turn back on
            Me.Refresh()

            ' In WinForms, pressing Enter clicks the AcceptButton and pressing Escape clicks the
            ' CancelButton.
            Me.DialogForm.AcceptButton = Me.Fields.MainSaveButton.ButtonControl
            Me.DialogForm.CancelButton = Me.Fields.MainCancelButton.ButtonControl

            ' Runs after Refresh, so the initial values land on freshly refreshed controls. It
            ' also runs before IsInitialised becomes True.
            Me.DataBinder.SetControlInitialValues()

            Me.IsInitialised = True

        End Sub

        ''' <summary>
        ''' Updates the user interface when data changes.
        ''' </summary> 
        Public Overrides Sub Refresh()

            Try

                ' Reloads the controls unless the screen is initialised, the binder is clean and
                ' the data is valid. For example, with IsInitialised True, IsDirty False and
                ' IsValid True, both halves are False and the reload is skipped. With IsDirty
                ' True, the first half is True and the reload runs. During ShowScreen,
                ' IsInitialised is still False, so the reload always runs.
                If Not (Me.IsInitialised AndAlso Not Me._dataBinder.IsDirty) OrElse
                   Not SCREENDATA.IsValid Then
                    _dataBinder.RefreshControls()
                End If

                Me.IsContentShowing = True
                ' Permissions are re-evaluated on every refresh, whether or not the controls were
                ' reloaded.
                _businessLogic.Main_RefreshControlPermissions(UserInteractionType.Refresh, Nothing)

                Me.Fields.HeaderPanelSubTitleLabel.Caption = Me.DataBinder.GetScreenSubTitle

                Me._businessLogic.RefreshState()

                SelectInitialControl()

                ' do we need a menu refresh (BETA Support)
                If ZALRONOR.Common.Helpers.RENNONOR.IsRefreshMenuCount Then
                    ' Rebuilds the main form's menu only when the shared helper flag asks for it.
                    My.Forms.MainForm.RefreshMenuItems()
                End If

            Catch ex As Common.Structures.ScreenDataException
                SetAbortAndClose(CInt(ex.ErrorType), ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception
                SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)

            Finally
                If IsAbortAndClose Then
                    My.Forms.MainForm.ScreenCriticalError(Me)
                End If
            End Try

        End Sub

        Public Overrides Function GetScreenView() As LayoutPanel
            ' Requires Initialise to have run first, since _view is only created there.
            Return _view.CreateScreen()
        End Function

        Public Overrides Sub KeyDown(key As KeyEventArgs)

            _businessLogic.KeyDown(key)

        End Sub

        ''' <summary>
        ''' Selects the initial control to receive focus, or the first tab-stop control when none is set.
        ''' </summary> 
        Public Overrides Sub SelectInitialControl()

            ' Falls back to the first tab-stop control when no initial control has been set.
            If Not Me.InitialControl Is Nothing Then

                Me.InitialControl.Focus()
                Me.InitialControl.Select()

            Else
                SelectFirstControl()
            End If

        End Sub

        Friend Sub SelectNextControl(currentControl As Windows.Forms.Control, isForward As Boolean)

            ' With wrap set, moving past the last tab stop returns to the first. With nested set,
            ' controls inside child containers are included.
            Screen.SelectNextControl(ctl:=currentControl,
                                     forward:=isForward,
                                     tabStopOnly:=True,
                                     nested:=True,
                                     wrap:=True)

        End Sub

        Friend Sub SelectFirstControl()

            ' Passing the form itself as the starting control makes the forward search begin at
            ' the top, so the first tab-stop control is selected.
            Screen.SelectNextControl(ctl:=Screen,
                                     forward:=True,
                                     tabStopOnly:=True,
                                     nested:=True,
                                     wrap:=True)

        End Sub

    End Class

#Region "   State   "

    ''' <summary>
    ''' An immutable pair of add and edit flags, set only through the constructor.
    ''' </summary>
    Public Structure State

        Public Sub New(Add As Boolean,
                       Edit As Boolean)

            Me.Add = Add
            Me.Edit = Edit

        End Sub

        Public ReadOnly Property Add As Boolean

        Public ReadOnly Property Edit As Boolean

    End Structure

#End Region

#Region "   Controller   "

    Public Class Controller

        ''' <summary>
        ''' Subscribes each button click and field change to its BusinessLogic handler.
        ''' config.Fields and config.BusinessLogic must already be set, or the member access on them
        ''' would throw. The Controller keeps no reference to config; the subscriptions themselves
        ''' hold the wiring.
        ''' </summary>
        Public Sub New(config As Configuration)

#Region "   SCREEN Event Calls   "

            With config
                AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                AddHandler .Fields.Main_CompleteContactLogButton.Click, AddressOf .BusinessLogic.Main_CompleteContactLogButton_Click

#Region "   Generic Fields   "

                AddHandler .Fields.ActionByUIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ActionByUIDComboBox_SelectedValueChanged
                AddHandler .Fields.ActionDateDatePicker.ValueChanged, AddressOf .BusinessLogic.ActionDateDatePicker_ValueChanged
                ' This date picker is the only field that gets a Validated handler in addition to
                ' its value-change handler.
                AddHandler .Fields.ActionDateDatePicker.Validated, AddressOf .BusinessLogic.ActionDateDatePicker_Validated
                AddHandler .Fields.ActionPriorityIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ActionPriorityIDComboBox_SelectedValueChanged
                AddHandler .Fields.AddedByUIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AddedByUIDComboBox_SelectedValueChanged
                AddHandler .Fields.AddedDateTimeDateTimePicker.ValueChanged, AddressOf .BusinessLogic.AddedDateTimeDateTimePicker_ValueChanged
                AddHandler .Fields.CompletedByUIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CompletedByUIDComboBox_SelectedValueChanged
                AddHandler .Fields.CompletedDateTimeDateTimePicker.ValueChanged, AddressOf .BusinessLogic.CompletedDateTimeDateTimePicker_ValueChanged
                AddHandler .Fields.NotesTextBox.TextChanged, AddressOf .BusinessLogic.NotesTextBox_TextChanged
                AddHandler .Fields.SubjectTextBox.TextChanged, AddressOf .BusinessLogic.SubjectTextBox_TextChanged
                AddHandler .Fields.ContactIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ContactIDComboBox_SelectedValueChanged

#End Region

            End With

#End Region

        End Sub

    End Class

#End Region


End Namespace

#End Region
