' Runs a supplier details screen with tabs for main details, contacts and contact logs. Initialise
' creates the screen's Fields, DataBinder, BusinessLogic, Controller and View objects, each built
' with this Configuration, and the Controller then subscribes BusinessLogic handlers to control
' events. ShowScreen clears cached line sets, filters and grids while events are suppressed, then
' calls Refresh. Refresh rebinds controls when needed and refreshes only the selected tab's
' filters, grids and permissions. Any error in Initialise or Refresh becomes an abort-and-close
' state that is reported to the main form.
Namespace Supplier.Details

  Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

#Region "Attributes"
    ''' <summary>
    ''' These are created only when still Nothing, so a later Initialise call reuses the existing
    ''' instances instead of rebuilding them.
    ''' </summary>
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
#End Region

    ''' <summary>
    ''' Reset to False by Initialise and set to True only at the end of ShowScreen. While it is
    ''' False, Refresh always rebinds the controls.
    ''' </summary>
    Property IsInitialised As Boolean = False
    ''' <summary>
    ''' True only while Refresh rebuilds the ContactLog tab filters.
    ''' </summary>
    Property IsScreenTabFilterRefreshInProgress As Boolean = False
    ''' <summary>
    ''' Until the ContactLog tab has been refreshed once, Refresh rebuilds its filters even when the
    ''' filter data is valid.
    ''' </summary>
    Property ContactLogTab_IsInitialised As Boolean = False
    Property SpawnParameters As SpawnParameters

#Region "Properties"
    ''' <summary>
    ''' Looks up the content panel by its constant id. The property has no declared type, so calls
    ''' on it such as SelectNextControl are resolved at run time.
    ''' </summary>
    Friend ReadOnly Property Screen
      Get
        Return Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing)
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
    ''' Casts the base _fields to this screen's Fields type. It is Nothing until Initialise has
    ''' created _fields.
    ''' </summary>
    Friend Shadows ReadOnly Property Fields As Screens.Supplier.Details.Fields
      Get
        Return CType(_fields, Screens.Supplier.Details.Fields)
      End Get
    End Property
#End Region

#Region "Configuration Implementation"
    ''' <summary>
    ''' Resets the per-load flags and the abort state, then builds the helper objects and the view.
    ''' Any exception is turned into an abort-and-close rather than being allowed to escape.
    ''' </summary>
    Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

      ' ------- Screen loading code here -------
      Me.SpawnParameters = spawnParameters
      IsInitialised = False
      ContactLogTab_IsInitialised = False

      ' ------- Screen initialisation code here -------
      '       Clear any error
      Me.ClearAbortAndClose()

      Me.ScreenTitle = "Supplier Details"
      Try
        'Create instances..
        If _fields Is Nothing Then _fields = New Screens.Supplier.Details.Fields(Me)
        If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
        If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
        If _controller Is Nothing Then _controller = New Controller(Me)
        If _view Is Nothing Then _view = New View(Me)

        'Setup default tab
        Me.Fields.Tabs.SelectDefaultTab(True)

        'Initialise view.
        _view.Initialise()

      Catch ex As ZALRONOR.Common.Structures.ScreenDataException
        ' Screen data errors pass through their own error type, parameter text and user message.
        ' Any other exception is recorded as an unhandled screen error together with its stack
        ' trace.
        SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
      Finally
        ' Runs on both the success and failure paths, and reports to the main form only when
        ' abort-and-close is set at this point.
        If Me.IsAbortAndClose Then Main.MainForm.ScreenCriticalError(Me, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Supplier\Supplier.Details\Configuration.vb", "Initialise")
      End Try
    End Sub

    ''' <summary>
    ''' Applies the stored permission type to each field and its label, to the action buttons, and
    ''' to each tab with its save button or filter. A new control needs its own line here.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()

      ' SCREEN LOAD PERMISSIONS
      With Me.Fields

        'Field Control Permissions

        .IsActiveCheckBox.ControlPermissions.ApplyPermissionType()
        .IsActiveCheckBox_Label.ControlPermissions.ApplyPermissionType()

        .KeyContactEmailTextBox.ControlPermissions.ApplyPermissionType()
        .KeyContactEmailTextBox_Label.ControlPermissions.ApplyPermissionType()

        .KeyContactNameTextBox.ControlPermissions.ApplyPermissionType()
        .KeyContactNameTextBox_Label.ControlPermissions.ApplyPermissionType()

        .KeyContactPhoneTextBox.ControlPermissions.ApplyPermissionType()
        .KeyContactPhoneTextBox_Label.ControlPermissions.ApplyPermissionType()

        .MainFaxTextBox.ControlPermissions.ApplyPermissionType()
        .MainFaxTextBox_Label.ControlPermissions.ApplyPermissionType()

        .MainPhoneTextBox.ControlPermissions.ApplyPermissionType()
        .MainPhoneTextBox_Label.ControlPermissions.ApplyPermissionType()

        .NotesTextBox.ControlPermissions.ApplyPermissionType()
        .NotesTextBox_Label.ControlPermissions.ApplyPermissionType()

        .SageAccountRefTextBox.ControlPermissions.ApplyPermissionType()
        .SageAccountRefTextBox_Label.ControlPermissions.ApplyPermissionType()

        .SupplierNameTextBox.ControlPermissions.ApplyPermissionType()
        .SupplierNameTextBox_Label.ControlPermissions.ApplyPermissionType()

        .SupplierTypeIDComboBox.ControlPermissions.ApplyPermissionType()
        .SupplierTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()

        .VATNoTextBox.ControlPermissions.ApplyPermissionType()
        .VATNoTextBox_Label.ControlPermissions.ApplyPermissionType()

        .Address1TextBox.ControlPermissions.ApplyPermissionType()
        .Address1TextBox_Label.ControlPermissions.ApplyPermissionType()

        ' Address2 and Address3 have no label calls; only Address1 has one.
        .Address2TextBox.ControlPermissions.ApplyPermissionType()

        .Address3TextBox.ControlPermissions.ApplyPermissionType()

        .CountyTextBox.ControlPermissions.ApplyPermissionType()
        .CountyTextBox_Label.ControlPermissions.ApplyPermissionType()

        .PostcodeTextBox.ControlPermissions.ApplyPermissionType()
        .PostcodeTextBox_Label.ControlPermissions.ApplyPermissionType()

        .TownTextBox.ControlPermissions.ApplyPermissionType()
        .TownTextBox_Label.ControlPermissions.ApplyPermissionType()

        .DeleteButton.ControlPermissions.ApplyPermissionType()

        .Main_EditAddressButton.ControlPermissions.ApplyPermissionType()

        .Contact_AddContactButton.ControlPermissions.ApplyPermissionType()

        .ContactLog_AddContactLog_SupplierButton.ControlPermissions.ApplyPermissionType()

        'Tab Control Permissions
        .MainTab.ControlPermissions.ApplyPermissionType()
        .MainSaveButton.ControlPermissions.ApplyPermissionType()

        .ContactTab.ControlPermissions.ApplyPermissionType()
        .ContactSaveButton.ControlPermissions.ApplyPermissionType()

        .ContactLogTab.ControlPermissions.ApplyPermissionType()
        .ContactLog_ContactIDFilterComboBox.ControlPermissions.ApplyPermissionType()

      End With
    End Sub

    ''' <summary>
    ''' Drawing is suspended here and resumed at the end of the Refresh call below.
    ''' </summary>
    Public Overrides Sub ShowScreen()
      Fields.Tabs.SuspendDrawing()
      ' The shared suppress flag stays on while caches and controls are cleared, and is switched
      ' off again before Refresh runs.
      RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True

      'Reset linesets if any..
      SCREENDATA.CacheItem = Nothing
      ' Clearing the contact log filter cache goes together with resetting the contact filter
      ' selection.
      TAB_CONTACTLOG_FILTER_DATA.ContactID_CACHEITEM = Nothing

      'filters.
      Me.Fields.ContactLog_ContactIDFilterComboBox.SelectedValue = Nothing

      'combo
      SCREENDATA.SupplierTypeIDComboBox_CACHEITEM = Nothing

      ' LINESET RESET
      ContactGrid_DATA.CacheItem = Nothing
      ' Each grid's cached data is dropped and its rows are cleared, so the tab must reload its
      ' data on its next refresh.
      Me.Fields.ContactGrid.Clear()

      ' LINESET RESET
      ContactLogGrid_DATA.CacheItem = Nothing
      Me.Fields.ContactLogGrid.Clear()

      ' Order: events back on, then Refresh, then initial values, then the initialised mark.
      ' IsInitialised is still False during this Refresh, so the controls are always rebound on
      ' show.
      RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False

      'Refresh screen
      Me.Refresh()

      'Initial Values.
      Me.DataBinder.SetControlInitialValues()

      'Mark screen as initialised..
      Me.IsInitialised = True
    End Sub

    ''' <summary>
    ''' Refreshes the shared controls, then only the selected tab, then the subtitle, state, focus,
    ''' tab counts and menu. Errors follow the same abort path as Initialise.
    ''' </summary>
    Public Overrides Sub Refresh()
      Try
        With Me.Fields
          ' Controls are rebound if the screen is not yet initialised, the binder is dirty or the
          ' screen data is invalid. For example, on the first Refresh from ShowScreen, rebinding
          ' happens even when the binder is not dirty.
          .Tabs.SuspendDrawing()

          '----------------------------- REFRESH CONTROLS PHASE -----------------------------


          'Only refresh if not initialised or databinder is marked as dirty.
          If (Not Me.IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid) Then _dataBinder.RefreshControls()


          '------------ 2015-07-17 Multi-tab refresh in effect, with consideration to visible tabs ------------

          Me.IsContentShowing = True

          'REFRESH DATA LINESETS
          Select Case .Tabs.SelectedTab
            ' The Main tab reloads no grids and refreshes only its permissions.
            Case "Main"
              Me._businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.RefreshData, Nothing)

            Case "Contact"
              ' IsContentShowing was set to True just before this Select Case, so the Contact
              ' grids are reloaded on every refresh of this tab.
              If Me.IsContentShowing Then Me._businessLogic.RefreshGrids_ContactTab(Nothing, Nothing)
              Me._businessLogic.Contact_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.RefreshData, Nothing)

            Case "ContactLog"
              ' The flag is raised while the filters are rebuilt. They are rebuilt on the first
              ' visit to this tab or whenever the filter data is invalid; otherwise the current
              ' filter choice is kept.
              Me.IsScreenTabFilterRefreshInProgress = True
              If ((Not Me.ContactLogTab_IsInitialised) OrElse (Not TAB_CONTACTLOG_FILTER_DATA.IsValid(Me.Fields))) Then Me._dataBinder.RefreshTabFilters_ContactLogTab()
              Me.IsScreenTabFilterRefreshInProgress = False
              If Me.IsContentShowing Then Me._businessLogic.RefreshGrids_ContactLogTab(Nothing, Nothing)
              ' Set only after the filters and grid have been refreshed without an exception.
              Me.ContactLogTab_IsInitialised = True

          End Select

          '---------------------------------------------------------------------------------------



          'SETUP SCREEN AND TAB TITLE
          .HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle
          ' The subtitle comes from the binder before the state, focus and tab counts are
          ' refreshed.
          Me._businessLogic.RefreshState()

          'Focus first available control in screen which is visible
          SelectInitialControl()

          'Apply screen tab counts.
          _businessLogic.ApplyTabCount()

          'Refresh menu bar
          If ZALRONOR.Common.Helpers.RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

          ' Drawing is resumed here only at the end of the successful path inside the Try.
          .Tabs.ResumeDrawing()
        End With
      Catch ex As ZALRONOR.Common.Structures.ScreenDataException
        ' Same error mapping as in Initialise.
        SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
      Finally
        ' On abort, the binder is marked clean and the Main tab permissions are refreshed before
        ' the main form is told of the error.
        If Me.IsAbortAndClose Then
          Me.DataBinder.IsDirty = False
          Me.BusinessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.RefreshData, Nothing)
          Main.MainForm.ScreenCriticalError(Me, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Supplier\Supplier.Details\Configuration.vb", "Refresh")
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Creates the screen's top layout panel through the View built in Initialise.
    ''' </summary>
    Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
      ' Create screen top panel
      Return _view.CreateScreen()
    End Function

    Public Overrides Sub KeyDown(key As KeyEventArgs)
      ' All key handling is passed to BusinessLogic.
      _businessLogic.KeyDown(key)
    End Sub

    Public Overrides Sub SelectNext()
      ' Does nothing if Fields or its Tabs have not been created yet.
      If Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing Then Me.Fields.Tabs.SelectNext()
    End Sub

    Public Overrides Sub SelectPrevious()
      If Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing Then Me.Fields.Tabs.SelectPrevious()
    End Sub

    ''' <summary>
    ''' A set InitialControl is given focus and selected; otherwise the first control in the content
    ''' panel is chosen.
    ''' </summary>
    Public Overrides Sub SelectInitialControl()
      If Me.InitialControl IsNot Nothing Then
        'Specified initial control has been set..
        Me.InitialControl.Focus()
        Me.InitialControl.Select()
      Else
        SelectFirstControl()
      End If
    End Sub

    Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
      ' Moves forward or backward from currentControl among tab-stop controls only, including
      ' nested children, and wraps around at the ends.
      Screen.SelectNextControl(currentControl, isForward, True, True, True)
    End Sub

    Friend Sub SelectFirstControl()
      ' Starting from the panel itself, moving forward selects the first tab-stop control inside
      ' it.
      Screen.SelectNextControl(Screen, True, True, True, True)
    End Sub
#End Region

  End Class

  ''' <summary>
  ''' An immutable pair of flags, both set by the constructor.
  ''' </summary>
  Public Structure State
    Sub New(Add As Boolean, Edit As Boolean)
      Me.Add = Add
      Me.Edit = Edit
    End Sub

    Public ReadOnly Property Add As Boolean
    Public ReadOnly Property Edit As Boolean
  End Structure

  ''' <summary>
  ''' Only attaches BusinessLogic methods to control events; it holds no state of its own.
  ''' </summary>
  Public Class Controller

#Region "Controller"
    Public Sub New(config As Configuration)
      With config

        'Setup events
        AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged
        AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
        ' Both the Main and Contact cancel buttons share a single handler.
        AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
        AddHandler .Fields.ContactSaveButton.Click, AddressOf .BusinessLogic.ContactSaveButton_Click
        AddHandler .Fields.ContactCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
        AddHandler .Fields.DeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
        AddHandler .Fields.Main_EditAddressButton.Click, AddressOf .BusinessLogic.MAIN_EDITADDRESSBUTTON_Click
        AddHandler .Fields.Contact_AddContactButton.Click, AddressOf .BusinessLogic.CONTACT_ADDCONTACTBUTTON_Click
        AddHandler .Fields.ContactLog_AddContactLog_SupplierButton.Click, AddressOf .BusinessLogic.CONTACTLOG_ADDCONTACTLOG_SUPPLIERBUTTON_Click
        ' The Contact grid has handlers for buttons, changes, leaving, cell edits and row clicks,
        ' while the ContactLog grid has only button and double-click handlers.
        AddHandler .Fields.ContactGrid.ButtonClick, AddressOf .BusinessLogic.ContactGrid_ButtonClick
        AddHandler .Fields.ContactGrid.GridChanged, AddressOf .BusinessLogic.ContactGrid_GridChanged
        AddHandler .Fields.ContactGrid.Leave, AddressOf .BusinessLogic.ContactGrid_Leave
        AddHandler .Fields.ContactGrid.CellValueChanged, AddressOf .BusinessLogic.ContactGrid_CellValueChanged
        AddHandler .Fields.ContactGrid.RowClick, AddressOf .BusinessLogic.ContactGrid_RowClick
        AddHandler .Fields.ContactGrid.RowDoubleClick, AddressOf .BusinessLogic.ContactGrid_RowDoubleClick
        AddHandler .Fields.ContactLogGrid.ButtonClick, AddressOf .BusinessLogic.ContactLogGrid_ButtonClick
        AddHandler .Fields.ContactLogGrid.RowDoubleClick, AddressOf .BusinessLogic.ContactLogGrid_RowDoubleClick
        AddHandler .Fields.ContactLog_ContactIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ContactLog_ContactIDFilterComboBox_SelectedValueChanged

        ' Change handlers are attached to these main fields only; the key contact and address
        ' boxes get no change handler here.
        AddHandler .Fields.IsActiveCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsActiveCheckBox_ToggleStateChanged
        AddHandler .Fields.MainFaxTextBox.TextChanged, AddressOf .BusinessLogic.MainFaxTextBox_TextChanged
        AddHandler .Fields.MainPhoneTextBox.TextChanged, AddressOf .BusinessLogic.MainPhoneTextBox_TextChanged
        AddHandler .Fields.NotesTextBox.TextChanged, AddressOf .BusinessLogic.NotesTextBox_TextChanged
        AddHandler .Fields.SageAccountRefTextBox.TextChanged, AddressOf .BusinessLogic.SageAccountRefTextBox_TextChanged
        AddHandler .Fields.SupplierNameTextBox.TextChanged, AddressOf .BusinessLogic.SupplierNameTextBox_TextChanged
        AddHandler .Fields.SupplierTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.SupplierTypeIDComboBox_SelectedValueChanged
        AddHandler .Fields.VATNoTextBox.TextChanged, AddressOf .BusinessLogic.VATNoTextBox_TextChanged

      End With
    End Sub
#End Region

  End Class

End Namespace
