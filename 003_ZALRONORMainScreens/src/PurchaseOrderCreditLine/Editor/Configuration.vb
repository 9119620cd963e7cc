' Sets up and drives the dialog for editing a purchase order credit line. Initialise creates the
' helper objects, each given this configuration, and turns any failure into an abort-and-close
' that the main form reports as a critical error. ShowScreen clears the cached items with events
' suppressed, calls Refresh, sets the accept and cancel buttons, then sets the initial control
' values and marks the screen initialised. Refresh rebinds controls when needed, reapplies
' permissions, subtitle and state, then moves focus. State holds read-only flags that only its
' constructor sets.
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Structures
Imports RalnoRo.WinForms.Settings

Namespace PurchaseOrderCreditLine.Editor

Partial Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration


#Region "Private fields"

    ''' <summary>
    ''' Helper instances are built once in Initialise and reached by the other helpers through the
    ''' Friend properties below.
    ''' </summary>
    Private _view              As View                     = Nothing
    Private _dataBinder        As DataBinder               = Nothing
    Private _businessLogic     As BusinessLogic            = Nothing
    Private _controller        As Controller               = Nothing
    Private _customMethods     As CustomMethods            = Nothing

#End Region


#Region "Screen configuration"


#Region "WinForms overridable and implemented methods"

    ''' <summary>
    ''' IsInitialised is reset to False so the next Refresh rebinds the controls whatever the
    ''' binder's dirty state.
    ''' </summary>
    Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

        ' This cast runs before the Try, so a wrong parameter type throws to the caller instead of
        ' becoming an abort-and-close.
        Me.SpawnParameters = CType(spawnParameters, SpawnParameters)
        IsInitialised = False

        ' Clearing any earlier abort means the Finally check reflects only failures from this
        ' call.
        ClearAbortAndClose()
        DialogWidth = 620
        DialogHeight = 574
        ScreenTitle = "Credit item"

        Try
            ' we ensure every object is initialised
            ' so that we can be sure that any drawing, events, calls ... do not need to check if objects are set and return nothing/null.

            If _fields Is Nothing          Then _fields = New PurchaseOrderCreditLine.Editor.Fields(Me)
            ' Each helper is created only when Nothing, so a repeated Initialise keeps the
            ' existing instances and their state.
            If _customMethods Is Nothing   Then _customMethods = New PurchaseOrderCreditLine.Editor.CustomMethods(Me)
            If _dataBinder Is Nothing      Then _dataBinder = New PurchaseOrderCreditLine.Editor.DataBinder(Me)
            If _businessLogic Is Nothing   Then _businessLogic = New PurchaseOrderCreditLine.Editor.BusinessLogic(Me)
            If _controller Is Nothing      Then _controller = New PurchaseOrderCreditLine.Editor.Controller(Me)
            If _view Is Nothing            Then _view = New PurchaseOrderCreditLine.Editor.View(Me)

            ' Runs after every helper exists, so custom initialisation can use any of them through
            ' this configuration.
            _customMethods.Initialise()

        Catch netEx As ScreenDataException
            ' A ScreenDataException passes on its own error type, parameter text and user message;
            ' any other exception is recorded as unexpected with its stack trace.
            SetAbortAndClose(netEx.ErrorType, netEx.Message, netEx.ParameterText, netEx.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(RalnoRo.WinForms.Constants.AbortAndCloseType.UnExpectedError, ex.Message, ex.StackTrace)
        Finally
            ' The main form is told of a critical error whichever catch branch set the abort flag.
            If IsAbortAndClose Then
                MainForm.ScreenCriticalError(Me)
            End If
        End Try

    End Sub

#End Region


#Region "Screen configuration"

    Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
        ' With wrap set, moving past the last tab stop returns to the first one, and backwards
        ' from the first goes to the last.
        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    Friend Sub SelectFirstControl()
        ' Starting from the form itself selects its first tab-stop control.
        Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    ' in the .Editor namespace

    Friend ReadOnly Property Screen()
        Get
            ' Declared without a type, so it returns Object and the SelectNextControl calls on it
            ' are late-bound.
            Return Me.DialogForm
        End Get
    End Property

    Friend ReadOnly Property BusinessLogic() As PurchaseOrderCreditLine.Editor.BusinessLogic
        Get
            Return _businessLogic
        End Get
    End Property

    Friend ReadOnly Property DataBinder() As PurchaseOrderCreditLine.Editor.DataBinder
        Get
            Return _dataBinder
        End Get
    End Property
    Friend ReadOnly Property Fields() As PurchaseOrderCreditLine.Editor.Fields
        Get
            Return _fields
        End Get
    End Property

    Friend ReadOnly Property CustomMethods() As PurchaseOrderCreditLine.Editor.CustomMethods
        Get
            Return _customMethods
        End Get
    End Property


#End Region


#Region "WinFormsOverridable methods"

    ''' <summary>
    ''' Applies the permission type of each listed control, including the labels and the selector
    ''' button, so they match their fields.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()
        With Fields
            .NotesTextBox.ControlPermissions.ApplyPermissionType
            .NotesTextBox_Label.ControlPermissions.ApplyPermissionType
            .CreditTypeIDComboBox.ControlPermissions.ApplyPermissionType
            .CreditTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType
            .OrderDateTimeTextBox.ControlPermissions.ApplyPermissionType
            .OrderDateTimeTextBox_Label.ControlPermissions.ApplyPermissionType
            .SupplierNameTextBox.ControlPermissions.ApplyPermissionType
            .SupplierNameTextBox_Label.ControlPermissions.ApplyPermissionType
            .PurchaseOrderLineIDSelector.ControlPermissions.ApplyPermissionType
            .PurchaseOrderLineIDSelector_Label.ControlPermissions.ApplyPermissionType
            .PurchaseOrderLineIDSelector_Button.ControlPermissions.ApplyPermissionType
            .CreditItemPriceTextBox.ControlPermissions.ApplyPermissionType
            .CreditItemPriceTextBox_Label.ControlPermissions.ApplyPermissionType
            .CreditItemQtyTextBox.ControlPermissions.ApplyPermissionType
            .CreditItemQtyTextBox_Label.ControlPermissions.ApplyPermissionType
            .CreditLinePriceTextBox.ControlPermissions.ApplyPermissionType
            .CreditLinePriceTextBox_Label.ControlPermissions.ApplyPermissionType
            .OrderLineSummaryTextBox.ControlPermissions.ApplyPermissionType
            .OrderLineSummaryTextBox_Label.ControlPermissions.ApplyPermissionType
            .ProductOptionIDComboBox.ControlPermissions.ApplyPermissionType
            .ProductOptionIDComboBox_Label.ControlPermissions.ApplyPermissionType
            .MainSaveButton.ControlPermissions.ApplyPermissionType
            .MainDeleteButton.ControlPermissions.ApplyPermissionType
        End With
    End Sub

    Public Overrides Sub ShowScreen()

        ' Events are suppressed so that clearing the cached items does not trigger change handlers
        ' before the screen is shown.
        WFSV.IsSuppressEvents = True
        SCREENDATA.CacheItem = Nothing
        SCREENDATA.CreditTypeIDComboBox_CACHEITEM = Nothing
		SCREENDATA.ProductOptionIDComboBox_CACHEITEM = Nothing

        WFSV.IsSuppressEvents = False

        ' should do this prior to beginning properly
        Refresh()

        ' must make after Refresh as the initial accept button may not exist for this screen state
        DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
        DialogForm.CancelButton = Fields.MainCancelButton.ButtonControl

        ' we have to SetControlInitialValues *after* Refresh() => otherwise controls might not exist.
        DataBinder.SetControlInitialValues

        ' only true if we can set the initial state okay
        IsInitialised = True

    End Sub

    Public Overrides Sub Refresh()

        Try
            ' we need to refresh the controls IF:
            '   1. if we haven't yet initialised 
            '   2. or one or more of the cache items is not valid
            If Not (IsInitialised AndAlso Not _dataBinder.IsDirty) OrElse Not SCREENDATA.IsValid() Then
                _dataBinder.RefreshControls()
            End If

            ' now update the cached dependent variables
            ' and send the change notification events
            ' then set the control states validation and visibility
            ' finally set the menu state

            IsContentShowing = True

            ' Master permissions 
            _businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Editor, Nothing)

            ' sets the screen title (either static or dynamic)
            Fields.HeaderPanelSubTitleLabel.Caption = me.DataBinder.GetScreenSubTitle

            ' sets the current global state IF NOT SET
            ' refreshes the menu - this includes new permissions and refreshes
            ' sets the button enable / disable states
            ' refreshes the screen - this includes new permissions and refreshes
            ' sets the button focus image 
            _businessLogic.RefreshState

			' Focus is moved after the state refresh, so it lands on a control in its current
			' enabled and visible state.
			SelectInitialControl

            ' The main menu is rebuilt only when this flag is set.
            If RENNONOR.IsRefreshMenuCount Then
                MainForm.RefreshMenuItems()
            End If

        Catch netEx As ScreenDataException
            ' we expect this one...
            SetAbortAndClose(netEx.ErrorType, netEx.Message, netEx.ParameterText, netEx.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(RalnoRo.WinForms.Constants.AbortAndCloseType.UnExpectedError, ex.Message, ex.StackTrace)
        Finally
            If IsAbortAndClose Then
                MainForm.ScreenCriticalError(Me)
            End If
        End Try

    End Sub

    Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
        ' The layout comes from the view helper created in Initialise.
        Return _view.CreateScreen()
    End Function

    Public Overrides Sub KeyDown(Key As System.Windows.Forms.KeyEventArgs)
        ' Key handling is passed straight to the business logic.
        _businessLogic.KeyDown(key)
    End Sub

	''' <summary>
	''' An assigned initial control gets both focus and selection; otherwise the first tab stop on
	''' the form is used.
	''' </summary>
	Public Overrides Sub SelectInitialControl
		If InitialControl IsNot Nothing Then
			InitialControl.Focus
			InitialControl.Select
		Else
			SelectFirstControl
		End If
	End Sub

#End Region


#End Region


#Region "Public Properties"

    ''' <summary>
    ''' Set True only at the end of ShowScreen, after the initial control values are applied;
    ''' Refresh uses it to decide whether to rebind.
    ''' </summary>
    Public Property IsInitialised As Boolean = False
    Public Property SpawnParameters As SpawnParameters

#End Region


#Region "Internal Properties"

    Friend Property CustomMethodResult() As ZALRONOR.Common.Structures.ICustomMethodResult
    ''' <summary>
    ''' Default is to close the dialog after a save and not reset it.
    ''' </summary>
    Friend Property IsCloseOnSave As Boolean = True
    Friend Property IsResetOnSave As Boolean = False

#End Region


End Class


''' <summary>
''' An immutable set of screen flags; a default State has every flag False.
''' </summary>
Public Structure State
    Public ReadOnly Property Add As Boolean
    Public ReadOnly Property CreditTypeID_NotStockRelated As Boolean
    Public ReadOnly Property Edit As Boolean
    Public ReadOnly Property IsCancelled As Boolean
    Public ReadOnly Property IsPending As Boolean
    Public ReadOnly Property IsStockRelated As Boolean

    Public Sub New(Add As Boolean, CreditTypeID_NotStockRelated As Boolean, Edit As Boolean, IsCancelled As Boolean, IsPending As Boolean, IsStockRelated As Boolean)
        ' The constructor writes the backing fields of the read-only auto-properties, which is the
        ' only way their values are set.
        _Add = Add
        _CreditTypeID_NotStockRelated = CreditTypeID_NotStockRelated
        _Edit = Edit
        _IsCancelled = IsCancelled
        _IsPending = IsPending
        _IsStockRelated = IsStockRelated
    End Sub
End Structure

End Namespace
