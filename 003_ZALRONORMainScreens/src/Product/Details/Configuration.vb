' Builds and drives the product details screen on top of the base Configuration. Initialise
' creates the fields, data binder, business logic, controller and view, each given this
' configuration, then selects the default tab and initialises the view. ShowScreen clears the
' cached data and the option grid, runs Refresh, sets the controls' initial values and only then
' marks the screen initialised. Refresh re-binds controls when needed and updates the selected
' tab's permissions, the subtitle, state, focus and tab count. Errors in Initialise or Refresh set
' abort-and-close, which is then reported to MainForm as a critical screen error.
Imports ZALRONOR.Common.Structures
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Enums
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Structures
Imports RalnoRo.WinForms.Tasks
Imports RalnoRo.WinForms.Utilities
Imports RalnoRo.WinForms.Layout

Namespace Product.Details

    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

        ''' <summary>
        ''' Each collaborator is created only while its field is Nothing, so one instance lives for
        ''' the life of this configuration and is reused when Initialise runs again.
        ''' </summary>
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller

        ''' <summary>
        ''' False from the start of Initialise until the end of ShowScreen; while it is False,
        ''' Refresh always calls RefreshControls.
        ''' </summary>
        Public Property IsInitialised As Boolean = False
        Public Property SpawnParameters As SpawnParameters

        ''' <summary>
        ''' Looks up the content panel by id on each access; it is the container that
        ''' SelectNextControl and SelectFirstControl move focus within.
        ''' </summary>
        Friend ReadOnly Property Screen()
            Get
                Return ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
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

        Public Overrides Sub Initialise(ByVal parameters As ISpawnParameters)

            Me.SpawnParameters = parameters
            IsInitialised = False
            ' Clears any earlier abort so that the Finally block below reacts only to an error
            ' raised during this run.
            ClearAbortAndClose()
            ScreenTitle = "Product Details"

            Try

                ' Order matters: the Controller constructor reads Fields and BusinessLogic to
                ' attach its handlers, so both must exist before the Controller is created. The
                ' View is created last.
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

                ' The default tab is chosen before the view is initialised.
                Fields.Tabs.SelectDefaultTab()
                _view.Initialise()

            Catch ex As ZALRONOR.Common.Structures.ScreenDataException
                ' A ScreenDataException supplies its own error type, parameter text and user
                ' message. Any other exception is recorded as ScreenUnhandledError with its stack
                ' trace.
                SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception
                SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)

            Finally

                ' Finally runs after either catch, so any abort set above is reported to MainForm
                ' before Initialise returns.
                If IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me)
                End If

            End Try

        End Sub

        Public Overrides Sub ApplyInitialPermissions()

            ' Each input control and its label, the action buttons, both tabs and both save
            ' buttons get their permission type applied once when the screen is set up.
            With Fields
                .DefaultStockLocationIDComboBox.ControlPermissions.ApplyPermissionType()
                .DefaultStockLocationIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .IsActiveCheckBox.ControlPermissions.ApplyPermissionType()
                .IsActiveCheckBox_Label.ControlPermissions.ApplyPermissionType()
                .IsConsumableCheckBox.ControlPermissions.ApplyPermissionType()
                .IsConsumableCheckBox_Label.ControlPermissions.ApplyPermissionType()
                .NotesTextBox.ControlPermissions.ApplyPermissionType()
                .NotesTextBox_Label.ControlPermissions.ApplyPermissionType()
                .ProductCodeTextBox.ControlPermissions.ApplyPermissionType()
                .ProductCodeTextBox_Label.ControlPermissions.ApplyPermissionType()
                .ProductNameTextBox.ControlPermissions.ApplyPermissionType()
                .ProductNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .ProductNoTextBox.ControlPermissions.ApplyPermissionType()
                .ProductNoTextBox_Label.ControlPermissions.ApplyPermissionType()
                .ProductTypeIDComboBox.ControlPermissions.ApplyPermissionType()
                .ProductTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .TargetQtyTextBox.ControlPermissions.ApplyPermissionType()
                .TargetQtyTextBox_Label.ControlPermissions.ApplyPermissionType()
                .AddProductButton.ControlPermissions.ApplyPermissionType()
                .DeleteButton.ControlPermissions.ApplyPermissionType()
                .ViewSupplierProductButton.ControlPermissions.ApplyPermissionType()
                .MainTab.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
                .ProductOptionTab.ControlPermissions.ApplyPermissionType()
                .ProductOptionSaveButton.ControlPermissions.ApplyPermissionType()
            End With

        End Sub

        Public Overrides Sub ShowScreen()

            ' Drawing stays suspended through the clearing below, and Refresh ends with
            ' ResumeDrawing.
            Fields.Tabs.SuspendDrawing()

            ' The flag is raised only while the cached items and the grid are cleared, and it is
            ' lowered again before Refresh runs.
            WFSV.IsSuppressEvents = True

            ' The cache items for the screen data, both combo boxes and the option grid data are
            ' reset to Nothing before the refresh.
            SCREENDATA.CacheItem = Nothing
            SCREENDATA.DefaultStockLocationIDComboBox_CACHEITEM = Nothing
            SCREENDATA.ProductTypeIDComboBox_CACHEITEM = Nothing
            ProductOptionGrid_DATA.CacheItem = Nothing

            Fields.ProductOptionGrid.Clear()

            WFSV.IsSuppressEvents = False

            ' IsInitialised is still False after Initialise, so this first Refresh always re-binds
            ' the controls. IsInitialised becomes True only after SetControlInitialValues.
            Refresh()

            DataBinder.SetControlInitialValues()

            IsInitialised = True

        End Sub

        Public Overrides Sub Refresh()

            Try

                Fields.Tabs.SuspendDrawing()

                ' Controls are re-bound on the first show, when the binder is dirty, or when the
                ' screen data is invalid. For example, if the screen is initialised, not dirty and
                ' valid, the controls are left as they are.
                If IsInitialised = False OrElse _dataBinder.IsDirty OrElse _
                   SCREENDATA.IsValid() = False Then
                    _dataBinder.RefreshControls()
                End If

                ' This is set True here, before the tab switch below reads it.
                IsContentShowing = True

                ' Only the selected tab is refreshed, matched by the name "Main" or
                ' "ProductOption". Any other value refreshes neither tab's permissions.
                Select Case Fields.Tabs.SelectedTab
                    Case "Main"
                        _businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Refresh)
                    Case "ProductOption"
                        If IsContentShowing Then _businessLogic.RefreshGrids_ProductOptionTab(Nothing, Nothing) 'Only refresh the grids if the tab is shown.
                        _businessLogic.ProductOption_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Refresh)
                End Select

                Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle()

                ' State is refreshed after permissions, then focus, tab count and, when the helper
                ' flag is set, the menu item counts.
                _businessLogic.RefreshState()

                SelectInitialControl()

                _businessLogic.ApplyTabCount()

                If ZALRONOR.Common.Helpers.RENNONOR.IsRefreshMenuCount Then
                    MainForm.RefreshMenuItems()
                End If

                Fields.Tabs.ResumeDrawing()

            Catch ex As ZALRONOR.Common.Structures.ScreenDataException
                SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception
                SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)

            Finally

                ' On abort, the dirty flag is cleared and the Main tab's permissions are refreshed
                ' whichever tab is selected, and then the error is reported.
                If IsAbortAndClose Then
                    DataBinder.IsDirty = False
                    BusinessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Refresh)
                    MainForm.ScreenCriticalError(Me)
                End If

            End Try

        End Sub

#Region "Class Methods"

        Public Overrides Function GetScreenView() As LayoutPanel
            Return _view.CreateScreen
        End Function

        Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub

        ''' <summary>
        ''' The Nothing checks make this a no-op if it is called before Initialise has created the
        ''' fields or the tabs.
        ''' </summary>
        Public Overrides Sub SelectNext()
            If Fields IsNot Nothing Then
                If Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectNext()
            End If
        End Sub

        Public Overrides Sub SelectPrevious()
            If Fields IsNot Nothing Then
                If Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectPrevious()
            End If
        End Sub

        ''' <summary>
        ''' When no InitialControl is set, focus falls back to the first tab stop in the content
        ''' panel.
        ''' </summary>
        Public Overrides Sub SelectInitialControl()
            If InitialControl IsNot Nothing Then
                InitialControl.Focus()
                InitialControl.Select()
            Else
                SelectFirstControl()
            End If
        End Sub

        ''' <summary>
        ''' Moves within the content panel through tab stops only, including nested children, and
        ''' wraps from the last control back to the first.
        ''' </summary>
        Friend Sub SelectNextControl(ByVal currentControl As System.Windows.Forms.Control, ByVal isForward As Boolean)

            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)

        End Sub

        Friend Sub SelectFirstControl()

            ' Passing the panel itself as the starting control selects its first tab stop.
            Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)

        End Sub

#End Region

    End Class

End Namespace
