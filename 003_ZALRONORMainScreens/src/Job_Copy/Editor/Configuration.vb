' Drives the Copy Job dialog. Initialise sets the dialog size and title and creates the fields,
' data binder, business logic, controller and view. Any exception is turned into an
' abort-and-close that is reported to MainForm. ShowScreen clears SCREENDATA's cached items and
' then calls Refresh. Refresh has the DataBinder reload the controls when needed, then reapplies
' permissions and state through BusinessLogic. IsInitialised stays False until ShowScreen
' finishes, so the first Refresh always does a full load that takes JobID from SpawnParameters.
Imports ZALRONOR.Common.Helpers
Imports RalnoRo.WinForms.Settings

Namespace Job_Copy.Editor

    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

#Region " Private fields "

        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller

#End Region

#Region " Public initialisation properties "

        ''' <summary>
        ''' False until ShowScreen ends. Refresh and DataBinder.RefreshControls read it to tell the
        ''' first load from later refreshes.
        ''' </summary>
        Public Property IsInitialised As Boolean = False

        Public Property SpawnParameters As SpawnParameters

        Friend Property IsCloseOnSave As Boolean = True
        Friend Property IsResetOnSave As Boolean = False

#End Region

#Region " Friend properties "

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
        ''' Shadows the inherited Fields member and returns _fields, which Initialise creates before
        ''' any other helper.
        ''' </summary>
        Friend Shadows ReadOnly Property Fields As Fields
            Get
                Return _fields
            End Get
        End Property

#End Region

#Region " Public inherited methods "

        ''' <summary>
        ''' Each call resets IsInitialised and the abort flag. The helpers are created only when
        ''' still Nothing, so calling this again keeps the existing instances.
        ''' </summary>
        Public Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
            Me.SpawnParameters = spawnParameters
            IsInitialised = False
            ' Clears any earlier abort so the check in Finally reflects only this run.
            ClearAbortAndClose()

            DialogWidth = 620
            DialogHeight = 284
            ScreenTitle = "Copy Job"

            Try
                If _fields Is Nothing Then _fields = New Fields(Me)
                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                If _controller Is Nothing Then _controller = New Controller(Me)
                If _view Is Nothing Then _view = New View(Me)
            Catch SDEx As Common.Structures.ScreenDataException
                SetAbortAndClose(SDEx.ErrorType, SDEx.Message, SDEx.ParameterText, SDEx.UserErrorMessage)
            Catch CSEx As Exception
                SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, CSEx.Message, CSEx.StackTrace)
            Finally
                ' Runs whether or not construction threw, but reports to MainForm only when an
                ' abort was set.
                If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
            End Try
        End Sub

        Public Overrides Sub ApplyInitialPermissions()
            With Fields

                .ClientIDComboBox.ControlPermissions.ApplyPermissionType()
                .ClientIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .JobByUIDComboBox.ControlPermissions.ApplyPermissionType()
                .JobByUIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .ClientContactIDComboBox.ControlPermissions.ApplyPermissionType()
                .ClientContactIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()

            End With
        End Sub

        ''' <summary>
        ''' Events are suppressed while the cached results are cleared, so control handlers do not
        ''' react to the reset. IsInitialised is still False here, so the Refresh call does the full
        ''' first load.
        ''' </summary>
        Public Overrides Sub ShowScreen()
            WFSV.IsSuppressEvents = True
            SCREENDATA.CacheItem = Nothing
            SCREENDATA.ClientIDComboBox_CACHEITEM = Nothing
            SCREENDATA.JobByUIDComboBox_CACHEITEM = Nothing
            SCREENDATA.ClientContactIDComboBox_CACHEITEM = Nothing
            WFSV.IsSuppressEvents = False

            Me.Refresh()

            ' Enter triggers Save and Esc triggers Cancel on the dialog.
            DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
            DialogForm.CancelButton = Fields.MainCancelButton.ButtonControl

            Me.DataBinder.SetControlInitialValues()
            ' Set last, so every Refresh from now on counts as a later refresh.
            IsInitialised = True
        End Sub

        Public Overrides Sub Refresh()
            Try
                ' Reloads controls only on the first load, after unsaved edits, or when SCREENDATA
                ' is not valid. Otherwise the current values stay and only permissions and state
                ' are reapplied.
                If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then
                    _dataBinder.RefreshControls()
                End If

                IsContentShowing = True

                _businessLogic.Main_RefreshControlPermissions()
                _businessLogic.RefreshState()

                SelectInitialControl()
                If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()
            Catch SDEx As Common.Structures.ScreenDataException
                SetAbortAndClose(SDEx.ErrorType, SDEx.Message, SDEx.ParameterText, SDEx.UserErrorMessage)
            Catch CSEx As Exception
                SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, CSEx.Message, CSEx.StackTrace)
            Finally
                If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
            End Try
        End Sub

        Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
            Return _view.CreateScreen()
        End Function

        Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub

        ''' <summary>
        ''' When no InitialControl is set, focus falls back to the first control in tab order.
        ''' </summary>
        Public Overrides Sub SelectInitialControl()
            If InitialControl IsNot Nothing Then
                InitialControl.Focus()
                InitialControl.Select()
            Else
                SelectFirstControl()
            End If
        End Sub

#End Region

#Region " Friend select methods "

        Friend Sub SelectNextControl(ByVal currentControl As System.Windows.Forms.Control, _
                                     ByVal isForward As Boolean)
            ' Uses the WinForms arguments forward, tabStopOnly, nested and wrap, so moving past
            ' the last tab stop wraps around to the first.
            Screen.SelectNextControl(currentControl, isForward, True, True, True)
        End Sub

        Friend Sub SelectFirstControl()
            ' Starting from the form itself makes the search land on its first tab stop.
            Screen.SelectNextControl(Screen, True, True, True, True)
        End Sub

#End Region

    End Class

End Namespace
