' Hosts the job product kit item editor dialog: Initialise sets the dialog's size and title, then
' creates the Fields, DataBinder, BusinessLogic, Controller and View helpers, each given this
' object as its parent. ShowScreen then clears both screen data cache slots and calls Refresh.
' Refresh reloads the controls through the DataBinder and updates permissions, the subtitle and
' state through BusinessLogic. IsInitialised stays False until the end of ShowScreen, so the first
' Refresh always reloads and resets every field. Failures in Initialise and Refresh set the base
' abort-and-close flag and are reported to MainForm as a critical screen error.
Namespace JobProductItem.Editor
    Public Class Configuration : Inherits RalnoRo.WinForms.Base.Configuration

#Region "Members"
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller

#End Region

#Region "Constructors"
        Public Sub New()
            MyBase.New()
            ' The defaults close the dialog after a save rather than resetting it.
            IsInitialised = False
            IsCloseOnSave = True
            IsResetOnSave = False
        End Sub

#End Region

#Region "Properties"
        Public Property IsInitialised As Boolean
        Public Property SpawnParameters As SpawnParameters
        Friend Property IsCloseOnSave As Boolean
        Friend Property IsResetOnSave As Boolean

        ''' <summary>
        ''' The base DialogForm is returned as Object, so the SelectNextControl calls below are late
        ''' bound.
        ''' </summary>
        Friend ReadOnly Property Screen As Object
            Get
                Return MyBase.DialogForm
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

#End Region

#Region "Base Class Overrides"
        Public Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
            Me.SpawnParameters = spawnParameters
            ' Clearing the flag here makes the Refresh inside ShowScreen reset all fields from the
            ' new spawn parameters.
            IsInitialised = False
            ' Any abort state left from earlier use is cleared, so the Finally block reacts only
            ' to failures in this call.
            MyBase.ClearAbortAndClose()
            MyBase.DialogWidth = 620
            MyBase.DialogHeight = 255
            MyBase.ScreenTitle = "Job Product Kit Item"

            Try
                ' Each helper is created only when still Nothing, so a later Initialise reuses the
                ' existing instances instead of rebuilding them.
                If _fields Is Nothing Then _fields = New Fields(Me)
                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                If _controller Is Nothing Then _controller = New Controller(Me)
                If _view Is Nothing Then _view = New View(Me)
            Catch ex As ZALRONOR.Common.Structures.ScreenDataException
                MyBase.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                MyBase.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
            Finally
                ' The Finally block runs after success or either catch, but reports only when one
                ' of the catches set the abort flag.
                If MyBase.IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
            End Try
        End Sub

        Public Overrides Sub ApplyInitialPermissions()
            With Me.Fields
                .ItemQtyTextBox.ControlPermissions.ApplyPermissionType()
                .ItemQtyTextBox_Label.ControlPermissions.ApplyPermissionType()
                .ProductOptionIDComboBox.ControlPermissions.ApplyPermissionType()
                .ProductOptionIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
                .MainDeleteButton.ControlPermissions.ApplyPermissionType()
            End With
        End Sub

        Public Overrides Sub ShowScreen()
            ' The shared suppress-events flag is raised while both cache slots are cleared and
            ' dropped straight after.
            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
            SCREENDATA.CacheItem = Nothing
            SCREENDATA.ProductOptionIDComboBox_CACHEITEM = Nothing
            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
            ' This Refresh runs while IsInitialised is still False, so the controls are always
            ' reloaded; the flag becomes True only after SetControlInitialValues.
            Me.Refresh()
            ' Enter then triggers Save and Escape triggers Cancel on the dialog.
            Me.DialogForm.AcceptButton = Me.Fields.MainSaveButton.ButtonControl
            Me.DialogForm.CancelButton = Me.Fields.MainCancelButton.ButtonControl
            _dataBinder.SetControlInitialValues()
            IsInitialised = True
        End Sub

        Public Overrides Sub Refresh()
            Try
                ' Controls are reloaded unless all three hold: initialised, dirty and valid. For
                ' example, an initialised screen with IsDirty True and valid data keeps the user's
                ' edits, but once IsDirty is False it reloads from the data layer.
                If (Not IsInitialised) OrElse (Not _dataBinder.IsDirty) OrElse (Not SCREENDATA.IsValid) Then
                    _dataBinder.RefreshControls()
                End If
                MyBase.IsContentShowing = True
                _businessLogic.Main_RefreshControlPermissions()
                Me.Fields.HeaderPanelSubTitleLabel.Caption = Me.DataBinder.GetScreenSubTitle()
                _businessLogic.RefreshState()
                SelectInitialControl()
                ' The main form's menu items are refreshed only when the shared refresh-count flag
                ' is set.
                If ZALRONOR.Common.Helpers.RENNONOR.IsRefreshMenuCount Then
                    MainForm.RefreshMenuItems()
                End If
            Catch ex As ZALRONOR.Common.Structures.ScreenDataException
                MyBase.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                MyBase.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
            Finally
                If MyBase.IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
            End Try
        End Sub

        Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
            Return _view.CreateScreen()
        End Function

        Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub

        Public Overrides Sub SelectInitialControl()
            ' A configured InitialControl gets focus; otherwise the first tab-stop control on the
            ' dialog does.
            If MyBase.InitialControl IsNot Nothing Then
                MyBase.InitialControl.Focus()
                MyBase.InitialControl.Select()
            Else
                SelectFirstControl()
            End If
        End Sub

        Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
            ' Arguments are forward flag, tab stops only, nested controls and wrap, so selection
            ' wraps around at either end.
            Screen.SelectNextControl(currentControl, isForward, True, True, True)
        End Sub

        Friend Sub SelectFirstControl()
            ' Starting from the dialog itself and moving forward selects its first tab-stop
            ' control.
            Screen.SelectNextControl(Screen, True, True, True, True)
        End Sub

#End Region

    End Class

End Namespace
