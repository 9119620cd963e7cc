' Hosts the client details screen: it builds its components once, runs setup for each spawn,
' applies permissions to the fields, and refreshes data and tab-specific content. Initialise
' lazily creates Fields, DataBinder, BusinessLogic, Controller and View, all bound to this object,
' then selects the default tab and initialises the view. ShowScreen clears cached data and both
' grids while events are suppressed, calls Refresh, then writes initial control values and marks
' the screen initialised. Refresh reloads data only when the screen is not yet initialised, is
' dirty or holds invalid data, then works on the selected tab. Failures in Initialise and Refresh
' go through SetAbortAndClose and end in a critical error reported to MainForm.
Imports ZALRONOR.Common
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Structures
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Layout.Tabs

Namespace Client.Details

    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

        ' Components
        Private _view As View
        ''' <summary>
        ''' Each component is created once in Initialise and kept across later spawns of the screen;
        ''' the properties below return Nothing until Initialise has run.
        ''' </summary>
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller

        'Statics
        Public Property IsInitialised As Boolean = False
        ''' <summary>
        ''' Set to True only around the ContactLog filter rebuild in Refresh, and back to False
        ''' straight after it.
        ''' </summary>
        Public Property IsScreenTabFilterRefreshInProgress As Boolean = False
        ''' <summary>
        ''' Reset on each Initialise and set after the ContactLog tab is first refreshed, so its
        ''' filters are rebuilt at least once per spawn.
        ''' </summary>
        Public Property ContactLogTab_IsInitialised As Boolean = False

        'Properties
        Public Property SpawnParameters As SpawnParameters


        ' Gets master panel control 
        Friend ReadOnly Property Screen As Object
            Get
                ' Looks up the content panel by its id each time; SelectNextControl and
                ' SelectFirstControl move focus within this panel.
                Return ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing)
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


        ''' <summary>
        ''' Resets the per-spawn flags first, so the next Refresh treats the screen as a first load
        ''' and the ContactLog filters are rebuilt.
        ''' </summary>
        Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
            Me.SpawnParameters = spawnParameters
            IsInitialised = False
            ContactLogTab_IsInitialised = False

            ' Clears any abort state left from an earlier run, so the check in the Finally block
            ' reflects only this call.
            ClearAbortAndClose()
            ' Sets title before initialise - this ensures the main form ESCAPES title.
            ScreenTitle = "Client Details"
            Try

                ' Only process this code once
                If _fields Is Nothing Then
                    ' Fields is built before the components and View comes last, because the
                    ' default tab selection and View.Initialise below expect all of them to exist.
                    _fields = New Fields(Me)
                End If

                ' Only initialise Components once (Lazy Initialisation)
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

                ' The default tab is selected before the view initialises, and Refresh later
                ' branches on whichever tab is selected.
                Fields.Tabs.SelectDefaultTab(True)

                ' Calling the initialise event 
                _view.Initialise()

            Catch ex As ScreenDataException
                ' A ScreenDataException keeps its own error type and user message; any other
                ' exception is recorded as an unhandled screen error, with its stack trace as the
                ' parameter text.
                SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
            Finally
                ' Runs whether or not an exception was caught, and reports a critical error to
                ' MainForm only when an abort was recorded.
                If IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me, Nothing)
                End If
            End Try
        End Sub


        ''' <summary>
        ''' Applies the configured permission type of each control: the main fields and their
        ''' labels, the address fields, the action buttons, and the three tabs with their save
        ''' button or filter combo box.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()
            With Fields
                'All Controls and Labels
                .AccountManagerUIDComboBox.ControlPermissions.ApplyPermissionType()
                .AccountManagerUIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .AccountRefTextBox.ControlPermissions.ApplyPermissionType()
                .AccountRefTextBox_Label.ControlPermissions.ApplyPermissionType()
                .ClientNameTextBox.ControlPermissions.ApplyPermissionType()
                .ClientNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .ClientShortNameTextBox.ControlPermissions.ApplyPermissionType()
                .ClientShortNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .ClientTypeIDComboBox.ControlPermissions.ApplyPermissionType()
                .ClientTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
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
                .VATNoTextBox.ControlPermissions.ApplyPermissionType()
                .VATNoTextBox_Label.ControlPermissions.ApplyPermissionType()

                .Address1TextBox.ControlPermissions.ApplyPermissionType()
                .Address1TextBox_Label.ControlPermissions.ApplyPermissionType()
                .Address2TextBox.ControlPermissions.ApplyPermissionType()
                .Address3TextBox.ControlPermissions.ApplyPermissionType()
                .CountyTextBox.ControlPermissions.ApplyPermissionType()
                .CountyTextBox_Label.ControlPermissions.ApplyPermissionType()
                .PostcodeTextBox.ControlPermissions.ApplyPermissionType()
                .PostcodeTextBox_Label.ControlPermissions.ApplyPermissionType()
                .TownTextBox.ControlPermissions.ApplyPermissionType()
                .TownTextBox_Label.ControlPermissions.ApplyPermissionType()

                'Buttons
                .DeleteButton.ControlPermissions.ApplyPermissionType()
                .Main_EditAddressButton.ControlPermissions.ApplyPermissionType()
                .Contact_AddContactButton.ControlPermissions.ApplyPermissionType()
                .ContactLog_AddContactLog_ClientButton.ControlPermissions.ApplyPermissionType()

                'Tab Permissions
                .MainTab.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()

                .ContactTab.ControlPermissions.ApplyPermissionType()
                .ContactSaveButton.ControlPermissions.ApplyPermissionType()

                .ContactLogTab.ControlPermissions.ApplyPermissionType()
                .ContactLog_ContactIDFilterComboBox.ControlPermissions.ApplyPermissionType()

            End With
        End Sub


        ''' <summary>
        ''' Prepares the screen for display: with events suppressed, it clears every cached data
        ''' item, the ContactLog filter selection and both grids, so nothing from an earlier display
        ''' remains.
        ''' </summary>
        Public Overrides Sub ShowScreen()
            Fields.Tabs.SuspendDrawing()
            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
            SCREENDATA.CacheItem = Nothing
            TAB_CONTACTLOG_FILTER_DATA.ContactID_CACHEITEM = Nothing
            Fields.ContactLog_ContactIDFilterComboBox.SelectedValue = Nothing
            SCREENDATA.AccountManagerUIDComboBox_CACHEITEM = Nothing
            SCREENDATA.ClientTypeIDComboBox_CACHEITEM = Nothing
            ContactGrid_DATA.CacheItem = Nothing
            Fields.ContactGrid.Clear()
            ContactLogGrid_DATA.CacheItem = Nothing
            Fields.ContactLogGrid.Clear()
            ' Suppression is lifted before Refresh, so the refresh and the initial values run with
            ' normal event handling.
            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
            ' On the first show after Initialise, IsInitialised is still False, so Refresh reloads
            ' the controls whatever the cache holds.
            Refresh()
            ' Set values 
            DataBinder.SetControlInitialValues()
            ' Set only after the initial values are written, so the Refresh above still counts as
            ' a first load.
            IsInitialised = True
        End Sub

        ''' <summary>
        ''' Rebuilds what the selected tab needs, then updates the subtitle, state, focus and tab
        ''' counts, and resumes drawing at the end of a run that succeeds.
        ''' </summary>
        Public Overrides Sub Refresh()
            Try
                Fields.Tabs.SuspendDrawing()
                ' Refresh data
                If IsInitialised = False OrElse _dataBinder.IsDirty OrElse SCREENDATA.IsValid() = False Then
                    _dataBinder.RefreshControls()
                Else
                    ' Do nothing, Its still valid
                End If

                IsContentShowing = True
                ' Data Binds
                Select Case Fields.Tabs.SelectedTab
                    Case "Main"
                        _businessLogic.Main_RefreshControlPermissions(UserInteractionType.NA, Nothing)
                    Case "Contact"
                        If IsContentShowing = True Then
                            ' Refresh the grids.  Do not refresh the rows.
                            _businessLogic.RefreshGrids_ContactTab(Nothing, Nothing)
                        End If
                        _businessLogic.Contact_RefreshControlPermissions(UserInteractionType.NA, Nothing)
                    Case "ContactLog"
                        ' Refresh the ContactLog tab filter combo boxes and any other control specific information
                        IsScreenTabFilterRefreshInProgress = True
                        ' Filters are rebuilt on the first ContactLog visit after Initialise, or
                        ' whenever the cached filter data no longer validates against Fields; on
                        ' later visits with valid filters, only the grids refresh.
                        If ContactLogTab_IsInitialised = False OrElse TAB_CONTACTLOG_FILTER_DATA.IsValid(Fields) = False Then
                            _dataBinder.RefreshTabFilters_ContactLogTab()
                        End If
                        IsScreenTabFilterRefreshInProgress = False
                        If IsContentShowing = True Then
                            ' Refresh the grids.  Do not refresh the rows.
                            _businessLogic.RefreshGrids_ContactLogTab(Nothing, Nothing)
                        End If
                        ContactLogTab_IsInitialised = True
                End Select
                ' These steps are common to every tab and run after the tab-specific work.
                Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle()
                _businessLogic.RefreshState()
                SelectInitialControl()
                _businessLogic.ApplyTabCount()

                If RENNONOR.IsRefreshMenuCount Then
                    MainForm.RefreshMenuItems()
                End If

                Fields.Tabs.ResumeDrawing()
            Catch ex As ScreenDataException
                SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
            Finally
                ' On abort, the dirty flag is cleared and the Main permissions are re-applied
                ' before MainForm handles the critical error.
                If IsAbortAndClose Then
                    DataBinder.IsDirty = False
                    BusinessLogic.Main_RefreshControlPermissions(UserInteractionType.NA, Nothing)
                    MainForm.ScreenCriticalError(Me, Nothing)
                End If
            End Try

        End Sub

        Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
            ' Builds the layout from the View created in Initialise, so Initialise must have run
            ' first.
            Return _view.CreateScreen()
        End Function


        Public Overrides Sub KeyDown(key As KeyEventArgs)
            ' All key handling is delegated to BusinessLogic.
            _businessLogic.KeyDown(key)
        End Sub


        Public Overrides Sub SelectNext()
            ' The guards make this a no-op when it is called before Fields or its tabs exist.
            If Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing Then
                Me.Fields.Tabs.SelectNext()
            End If
        End Sub


        Public Overrides Sub SelectPrevious()
            If Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing Then
                Me.Fields.Tabs.SelectPrevious()
            End If
        End Sub

        Public Overrides Sub SelectInitialControl()
            ' Uses the designated initial control when one is set; otherwise focus goes to the
            ' first tab-stop control in the content panel.
            If InitialControl IsNot Nothing Then
                InitialControl.Focus()
                InitialControl.Select()
            Else
                SelectFirstControl()
            End If
        End Sub

        ' Will select the control that is placed after the currentControl when moving
        ' vertically down the screen.  (using TabIndex to determine the vertical position)
        Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
            ' The search takes only tab-stop controls, descends into nested containers, and wraps
            ' past the last control back to the first.
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

        Friend Sub SelectFirstControl()
            ' Passing the panel itself as the start control makes the forward search land on its
            ' first tab-stop child.
            Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

    End Class

End Namespace
