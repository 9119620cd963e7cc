' Sets up and drives the stock correction editor dialog. Initialise creates the Fields,
' DataBinder, BusinessLogic, Controller and View once, all holding this Configuration, and the
' other parts reach each other through its properties. ShowScreen performs the first Refresh,
' wires Enter and Escape to Save and Cancel, and sets IsInitialised last. Refresh reloads control
' values when needed, then recalculates permissions and state and sets the initial focus, sending
' any exception to SetAbortAndClose.
Option Explicit On
Option Infer Off

Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings

Imports ZALRONOR.Common
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Structures

Namespace Stock_Correction.Editor
    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller


#Region " Constructors "

        ''' <summary>
        ''' By default a successful save closes the dialog rather than reloading or resetting it.
        ''' </summary>
        Public Sub New()
            IsInitialised = False
            IsCloseOnSave = True
            IsResetOnSave = False
        End Sub

#End Region

#Region " Properties "

        Public Property IsInitialised As Boolean
        Public Property SpawnParameters As SpawnParameters
        Friend Property IsCloseOnSave As Boolean
        Friend Property IsResetOnSave As Boolean

        ''' <summary>
        ''' Typed as Object, so calls made through it, such as SelectNextControl and ActiveControl,
        ''' are resolved at run time against the dialog form.
        ''' </summary>
        Friend ReadOnly Property Screen() As Object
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

        ''' <summary>
        ''' Casts the base class's field holder to this screen's Fields type. It is Nothing until
        ''' Initialise has run.
        ''' </summary>
        Friend ReadOnly Property Fields() As Fields
            Get
                Return DirectCast(_fields, Fields)
            End Get
        End Property

#End Region

#Region " Methods "

        ''' <summary>
        ''' Each call clears the abort state and IsInitialised. Only missing parts are created, so
        ''' calling it again reuses the existing objects.
        ''' </summary>
        Public Overrides Sub Initialise(ByVal spawnParameters As ISpawnParameters)
            Me.SpawnParameters = DirectCast(spawnParameters, SpawnParameters)

            IsInitialised = False
            ClearAbortAndClose()
            DialogWidth = 620
            DialogHeight = 516
            ScreenTitle = "Stock Correction"


            Try
                If _fields Is Nothing Then _fields = New Fields(Me)
                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                ' Controller must come after Fields and BusinessLogic, because its constructor
                ' attaches their event handlers.
                If _controller Is Nothing Then _controller = New Controller(Me)
                If _view Is Nothing Then _view = New View(Me)

            Catch ex As ScreenDataException
                SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
            Finally
                If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
            End Try
        End Sub

        ''' <summary>
        ''' Applies the configured permissions to every field, its label and the Save button; the
        ''' Cancel button is not included here.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()
            With Fields

                ' Controls permissions :
                .LocationNameTextBox.ControlPermissions.ApplyPermissionType()
                .LocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .ProductNameTextBox.ControlPermissions.ApplyPermissionType()
                .ProductNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .ProductOptionNameTextBox.ControlPermissions.ApplyPermissionType()
                .ProductOptionNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .StockLocationNameTextBox.ControlPermissions.ApplyPermissionType()
                .StockLocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .StockQtyTextBox.ControlPermissions.ApplyPermissionType()
                .StockQtyTextBox_Label.ControlPermissions.ApplyPermissionType()
                .ActualQtyTextBox.ControlPermissions.ApplyPermissionType()
                .ActualQtyTextBox_Label.ControlPermissions.ApplyPermissionType()
                .NotesTextBox.ControlPermissions.ApplyPermissionType()
                .NotesTextBox_Label.ControlPermissions.ApplyPermissionType()

                .MainSaveButton.ControlPermissions.ApplyPermissionType()

            End With
        End Sub


        Public Overrides Sub ShowScreen()
            ' Filter for reset on save 
            WFSV.IsSuppressEvents = True

            SCREENDATA.CacheItem = Nothing

            WFSV.IsSuppressEvents = False

            ' IsInitialised is still False here, so Refresh loads all control values.
            Refresh()

            'Buttons 
            DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
            DialogForm.CancelButton = Fields.MainCancelButton.ButtonControl

            DataBinder.SetControlInitialValues()

            ' Set last, so later Refresh calls reload controls only when the data is dirty or
            ' SCREENDATA is not valid.
            IsInitialised = True
        End Sub

        Public Overrides Sub Refresh()
            Try
                ' Controls are reloaded when the screen is not initialised, has unsaved changes,
                ' or SCREENDATA reports invalid data. For example, after a save with
                ' IsResetOnSave, IsInitialised is False and the controls are refreshed.
                If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid() Then _dataBinder.RefreshControls()
                IsContentShowing = True

                ' Permissions are recalculated after the reload, so the Save button reflects the
                ' reloaded dirty flag and field values.
                _businessLogic.Main_RefreshControlPermissions(UserInteractionType.ScreenRefresh)
                _businessLogic.RefreshState()

                SelectInitialControl()

                If RENNONOR.IsRefreshMenuCount Then
                    MainForm.RefreshMenuItems()
                End If
            Catch ex As ScreenDataException
                SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
            Finally
                If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
            End Try
        End Sub

        Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
            Return _view.CreateScreen()
        End Function

        Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub


        ''' <summary>
        ''' Focuses InitialControl if one is set, otherwise the first tab stop on the dialog.
        ''' </summary>
        Public Overrides Sub SelectInitialControl()
            If InitialControl IsNot Nothing Then
                InitialControl.Focus()
                InitialControl.Select()
            Else
                SelectFirstControl()
            End If
        End Sub

        Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
            ' Wrap is on, so moving forward from the last tab stop returns to the first, and
            ' moving back from the first goes to the last.
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

        Friend Sub SelectFirstControl()
            ' Starting from the dialog itself selects its first tab stop, including controls
            ' inside nested containers.
            Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

#End Region

    End Class

End Namespace
