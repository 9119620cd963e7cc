' Hosts the purchase order line delivery confirmation dialog. Initialise builds the Fields,
' DataBinder, BusinessLogic, Controller and View, and hands each one this instance. ShowScreen
' then clears the cached screen data, runs Refresh and wires the dialog's Enter and Escape
' buttons. Refresh asks the DataBinder to reload only when the screen is not yet initialised, has
' unsaved edits or holds invalid data, and then hands permission and state updates to
' BusinessLogic. IsInitialised stays False through the first Refresh, which lets DataBinder reset
' every field and take the line ID from SpawnParameters. Errors in either phase become an abort
' that is reported to MainForm.
#If Not QuoteApp Then

Imports ZALRONOR.Common
Imports ZALRONOR.Common.Constants.DataGridColumns
Imports ZALRONOR.Common.DAL
Imports ZALRONOR.Common.Enums
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Settings
Imports ZALRONOR.Common.Structures
Imports ZALRONOR.Main.Common
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Settings
Imports System
Imports Telerik.WinControls.UI


Namespace PurchaseOrderLine_Delivery.Editor


Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

#Region "Conceptions"

    #Region "Public"
    ''' <summary>
    ''' Stays False until ShowScreen finishes; DataBinder reads it to tell the first load from later
    ''' refreshes.
    ''' </summary>
    Public Property IsInitialised As Boolean = False
    Public Property SpawnParameters As SpawnParameters
    #End Region

    #Region "Internal"
    Friend Property IsCloseOnSave As Boolean = True
    Friend Property IsResetOnSave As Boolean = False
    Friend ReadOnly Property Screen
        Get
            Return DialogForm
        End Get
    End Property
    #End Region

#End Region

#Region "Components"

    #Region "Private"
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    #End Region

    #Region "Internal"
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

#End Region

#Region "Configuration Overrides"

    ''' <summary>
    ''' Resetting IsInitialised makes the next load clear every field again. Components from an
    ''' earlier call are kept because each is built only while still Nothing, so Controller never
    ''' attaches its handlers a second time.
    ''' </summary>
    Public Overrides Sub Initialise(ByVal spawnParameters As ISpawnParameters)
        Me.SpawnParameters = spawnParameters

        IsInitialised = False
        ClearAbortAndClose()
        DialogWidth = 620
        DialogHeight = 661
        ScreenTitle = "Confirm Order Item delivery"

        Try
            ' Order matters: Controller reads Fields and BusinessLogic in its constructor to
            ' attach handlers, so both must exist before it.
            If _fields Is Nothing Then _fields = New Fields(Me)
            If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
            If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
            If _controller Is Nothing Then _controller = New Controller(Me)
            If _view Is Nothing Then _view = New View(Me)

        Catch ex As ScreenDataException
            SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
        Finally
            ' Runs after either catch, so a ScreenDataException or any other failure ends in
            ' MainForm.ScreenCriticalError.
            If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
        End Try
    End Sub

    ''' <summary>
    ''' Each listed control and its label apply their own permission setting; MainCancelButton is
    ''' not in the list.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()
        With Fields
            .DeliveryQtyTextBox.ControlPermissions.ApplyPermissionType()
            .DeliveryQtyTextBox_Label.ControlPermissions.ApplyPermissionType()
            .DeliveryStockLocationIDComboBox.ControlPermissions.ApplyPermissionType()
            .DeliveryStockLocationIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .ItemQtyTextBox.ControlPermissions.ApplyPermissionType()
            .ItemQtyTextBox_Label.ControlPermissions.ApplyPermissionType()
            .NotesTextBox.ControlPermissions.ApplyPermissionType()
            .NotesTextBox_Label.ControlPermissions.ApplyPermissionType()
            .OutstandingQtyTextBox.ControlPermissions.ApplyPermissionType()
            .OutstandingQtyTextBox_Label.ControlPermissions.ApplyPermissionType()
            .ProductNameTextBox.ControlPermissions.ApplyPermissionType()
            .ProductNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .ProductOptionNameTextBox.ControlPermissions.ApplyPermissionType()
            .ProductOptionNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .PurchaseOrderLineNoTextTextBox.ControlPermissions.ApplyPermissionType()
            .PurchaseOrderLineNoTextTextBox_Label.ControlPermissions.ApplyPermissionType()
            .SupplierNameTextBox.ControlPermissions.ApplyPermissionType()
            .SupplierNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .FaultyQtyTextBox.ControlPermissions.ApplyPermissionType()
            .FaultyQtyTextBox_Label.ControlPermissions.ApplyPermissionType()
            .NonDeliveryQtyTextBox.ControlPermissions.ApplyPermissionType()
            .NonDeliveryQtyTextBox_Label.ControlPermissions.ApplyPermissionType()
            .RejectQtyTextBox.ControlPermissions.ApplyPermissionType()
            .RejectQtyTextBox_Label.ControlPermissions.ApplyPermissionType()
            .MainSaveButton.ControlPermissions.ApplyPermissionType()
        End With
    End Sub

    Public Overrides Sub ShowScreen()
        WFSV.IsSuppressEvents = True

        SCREENDATA.CacheItem = Nothing
        SCREENDATA.DeliveryStockLocationIDComboBox_CACHEITEM = Nothing

        WFSV.IsSuppressEvents = False

        ' IsInitialised is still False on the first call after Initialise, so this Refresh reloads
        ' the controls from the data layer.
        Refresh()

        ' Enter now clicks Confirm and Escape clicks Cancel, and both reach BusinessLogic through
        ' the handlers Controller attached.
        CType(DialogForm, Form).AcceptButton = Fields.MainSaveButton.ButtonControl
        CType(DialogForm, Form).CancelButton = Fields.MainCancelButton.ButtonControl
        Fields.MainSaveButton.Caption = "Confirm"

        Me.DataBinder.SetControlInitialValues()

        ' Set last, so later Refresh calls skip the reload while there are no unsaved edits and
        ' the screen data is valid.
        IsInitialised = True
    End Sub


    Public Overrides Sub Refresh()
        Try
            ' Reloads when the screen is not initialised, has unsaved edits, or SCREENDATA is not
            ' valid. For example, an initialised, unedited, valid screen keeps its current values.
            If Not (IsInitialised AndAlso Not _dataBinder.IsDirty) OrElse Not SCREENDATA.IsValid Then
                _dataBinder.RefreshControls()
            End If

            IsContentShowing = True
            _businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Refresh)
            _businessLogic.RefreshState()
            SelectInitialControl()

            If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

        Catch ex As ScreenDataException
            SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
        Finally
            If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
        End Try
    End Sub

    Public Overrides Function GetScreenView() As LayoutPanel
        Return _view.CreateScreen()
    End Function

    Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)
        _businessLogic.KeyDown(key)
    End Sub

    ''' <summary>
    ''' Falls back to the first tab stop on the dialog when no initial control has been set.
    ''' </summary>
    Public Overrides Sub SelectInitialControl()
        If Me.InitialControl IsNot Nothing Then
            Me.InitialControl.Focus()
            Me.InitialControl.Select()
        Else
            SelectFirstControl()
        End If
    End Sub

    ''' <summary>
    ''' Moves focus among tab stops inside nested containers, wrapping from the last control to the
    ''' first and back.
    ''' </summary>
    Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    Friend Sub SelectFirstControl()
        Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

#End Region

End Class

''' <summary>
''' Immutable pair of Add and Edit flags, set only through the constructor into the properties'
''' backing fields.
''' </summary>
Public Structure State
    Public ReadOnly Property Add As Boolean
    Public ReadOnly Property Edit As Boolean

    Public Sub New(ByVal Add As Boolean, ByVal Edit As Boolean)
        _Add = Add
        _Edit = Edit
    End Sub
End Structure

End Namespace

#End If
