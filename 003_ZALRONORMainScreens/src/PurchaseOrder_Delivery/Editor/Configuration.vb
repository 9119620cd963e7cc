' Owns the purchase order delivery dialog and links its parts. It builds the Fields, DataBinder,
' BusinessLogic, Controller and View, passing itself to each so they can reach one another.
' Initialise must run first, creating those parts and setting the dialog size and title.
' ShowScreen then loads data through Refresh, wires the Enter and Escape buttons and marks the
' screen initialised. Errors raised in Initialise or Refresh become an abort-and-close request
' reported to the main form.
Imports ZALRONOR.Common
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Structures
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Settings

Namespace PurchaseOrder_Delivery.Editor

	''' <summary>
	''' Holds initialisation functionality for <see cref="ZALRONOR.Main.Screens.PurchaseOrder_Delivery.Editor.Configuration"/>.
	''' </summary>
	Public Class Configuration
		Inherits RalnoRo.WinForms.Base.Configuration

		#Region "Declarations"

		Private _view As View
		Private _dataBinder As DataBinder
		Private _businessLogic As BusinessLogic
		Private _controller As Controller

		#End Region

		#Region "Properties"

		''' <summary>
		''' While this is False, the next Refresh clears the fields and reloads them from
		''' SpawnParameters. ShowScreen sets it True as its last step, and a save sets it back to
		''' False.
		''' </summary>
		Public Property IsInitialised As Boolean
		Public Property SpawnParameters As SpawnParameters
		''' <summary>
		''' Set in the constructor and read by MainSaveButton_Click after a successful save, to
		''' choose between closing the dialog, reloading the same order, or resetting.
		''' </summary>
		Friend Property IsCloseOnSave As Boolean
		Friend Property IsResetOnSave As Boolean

		''' <summary>
		''' This property has no declared type and returns the dialog form, which SelectNextControl
		''' and SelectFirstControl use as the container for focus moves.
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

		Friend ReadOnly Property Fields As Fields
			Get
				Return _fields
			End Get
		End Property

		#End Region

		#Region "Constructors"

		Public Sub New()
			Me.IsInitialised = False
			Me.IsCloseOnSave = True
			Me.IsResetOnSave = False
		End Sub

		#End Region

		#Region "Methods"

		Public Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
			Me.SpawnParameters = DirectCast(spawnParameters, SpawnParameters)
			Me.IsInitialised = False
			ClearAbortAndClose()
			DialogWidth = 620
			DialogHeight = 255
			ScreenTitle = "Confirm Order Delivery"
			Try
				' Each part is built only once, so a repeated Initialise reuses them. Controller's
				' constructor reads Fields and BusinessLogic, so both must exist before it runs.
				If _fields Is Nothing Then _fields = New Fields(Me)
				If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
				If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
				If _controller Is Nothing Then _controller = New Controller(Me)
				If _view Is Nothing Then _view = New View(Me)
			Catch ex As ScreenDataException
				Me.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch exception As Exception
				Me.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, exception.Message, exception.StackTrace)
			Finally
				If IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(Me)
			End Try
		End Sub

		Public Overrides Sub ApplyInitialPermissions()
			With Me.Fields
				.PurchaseOrderNoTextTextBox.ControlPermissions.ApplyPermissionType()
				.PurchaseOrderNoTextTextBox_Label.ControlPermissions.ApplyPermissionType()
				.SupplierNameTextBox.ControlPermissions.ApplyPermissionType()
				.SupplierNameTextBox_Label.ControlPermissions.ApplyPermissionType()
				.MainSaveButton.ControlPermissions.ApplyPermissionType()
			End With
		End Sub

		Public Overrides Sub ShowScreen()
			WFSV.IsSuppressEvents = True
			' The cache is cleared before Refresh, and IsInitialised is still False at that point,
			' so the controls are always reloaded from the data layer.
			SCREENDATA.CacheItem = Nothing
			WFSV.IsSuppressEvents = False
			Me.Refresh()
			' In WinForms, Enter triggers the accept button and Escape triggers the cancel button.
			Me.DialogForm.AcceptButton = Me.Fields.MainSaveButton.ButtonControl
			Me.DialogForm.CancelButton = Me.Fields.MainCancelButton.ButtonControl
			Me.Fields.MainSaveButton.Caption = "Confirm"
			Me.DataBinder.SetControlInitialValues()
			Me.IsInitialised = True
		End Sub

		Public Overrides Sub Refresh()
			Try
				' Controls reload unless the screen is initialised, has no unsaved edits and holds
				' valid SCREENDATA. For example, the first show always reloads, while an
				' initialised, clean screen with a valid cache skips the reload.
				If Not (Me.IsInitialised AndAlso Not _dataBinder.IsDirty) OrElse Not SCREENDATA.IsValid() Then _dataBinder.RefreshControls()
				Me.IsContentShowing = True
				_businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Refresh)
				' Permissions are recalculated before RefreshState, which then reapplies the save
				' button's permissions.
				_businessLogic.RefreshState()
				SelectInitialControl()
				If (RENNONOR.IsRefreshMenuCount) Then My.Forms.MainForm.RefreshMenuItems()
			Catch ex As ScreenDataException
				Me.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch exception As Exception
				Me.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, exception.Message, exception.StackTrace)
			Finally
				If IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(Me)
			End Try
		End Sub

		#Region "Screen Layout"

		Public Overrides Function GetScreenView() As LayoutPanel
			Return _view.CreateScreen()
		End Function

		Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)
			_businessLogic.KeyDown(key)
		End Sub

		Public Overrides Sub SelectInitialControl()
			' When no initial control is set, focus goes to the first tab stop on the dialog.
			If Me.InitialControl IsNot Nothing Then
				Me.InitialControl.Focus()
				Me.InitialControl.Select()
			Else
				SelectFirstControl()
			End If
		End Sub

		Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
			' Only tab stops are visited, nested containers are included, and the search wraps
			' from the last control to the first.
			Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
		End Sub

		Friend Sub SelectFirstControl()
			Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
		End Sub

		#End Region

		#End Region

	End Class

End Namespace
