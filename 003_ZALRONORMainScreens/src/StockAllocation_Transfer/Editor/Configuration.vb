' Owns the editor's parts and runs the screen lifecycle. Initialise stores the spawn parameters
' and creates Fields, DataBinder, BusinessLogic, Controller and View once each, in that order,
' because Controller's constructor wires events to Fields and BusinessLogic. ShowScreen clears the
' SCREENDATA cache, runs Refresh, sets the dialog's accept and cancel buttons and initial values,
' and then marks the screen initialised. Refresh rebinds controls when needed, then recomputes
' permissions, state and focus, and any error goes down the abort-and-close path.
Namespace StockAllocation_Transfer.Editor

	Public Class Configuration
		Inherits RalnoRo.WinForms.Base.Configuration

		Private _view As View
		Private _dataBinder As DataBinder
		Private _businessLogic As BusinessLogic
		Private _controller As Controller

		Public Sub New()
			MyBase.New()
		End Sub

#Region "Standard Properties"

		Public Property IsInitialised As Boolean = False
		Public Property SpawnParameters As SpawnParameters
		''' <summary>
		''' Read by MainSaveButton_Click after a successful save; the defaults close the dialog.
		''' </summary>
		Friend Property IsCloseOnSave As Boolean = True
		Friend Property IsResetOnSave As Boolean = False

		''' <summary>
		''' Typed as Object, so calls such as ActiveControl and SelectNextControl on it are
		''' late-bound at run time.
		''' </summary>
		Friend ReadOnly Property Screen As Object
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
		''' Shadows the base property and casts the base _fields to this screen's Fields type.
		''' </summary>
		Friend Shadows ReadOnly Property Fields As Fields
			Get
				Return CType(_fields, Fields)
			End Get
		End Property

		Public Overrides Sub Initialise(
		  ByVal spawnParams As RalnoRo.WinForms.Interfaces.ISpawnParameters
		)

			' Clearing IsInitialised makes the next Refresh rebind every control.
			Me.SpawnParameters = spawnParams
			Me.IsInitialised = False
			Me.ClearAbortAndClose()

			DialogWidth = 620
			DialogHeight = 313
			ScreenTitle = "Stock Allocation Transfer"

			Try
				' The Nothing checks keep a repeated Initialise from rebuilding parts, so the
				' Controller adds its handlers only once.
				If _fields Is Nothing Then _fields = New Fields(Me)
				If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
				If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
				If _controller Is Nothing Then _controller = New Controller(Me)
				If _view Is Nothing Then _view = New View(Me)

			Catch ex As ZALRONOR.Common.Structures.ScreenDataException
				SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
			Finally
				If IsAbortAndClose = True Then My.Forms.MainForm.ScreenCriticalError(Me)
			End Try

		End Sub

		''' <summary>
		''' Applies the stored permission of each listed control and its label, plus the Save
		''' button; Cancel is not in this list.
		''' </summary>
		Public Overrides Sub ApplyInitialPermissions()
			With Me.Fields
				.ItemQtyTextBox.ControlPermissions.ApplyPermissionType()
				.ItemQtyTextBox_Label.ControlPermissions.ApplyPermissionType()
				.JobFullNameTextBox.ControlPermissions.ApplyPermissionType()
				.JobFullNameTextBox_Label.ControlPermissions.ApplyPermissionType()
				.PurchaseOrderLineNoTextTextBox.ControlPermissions.ApplyPermissionType()
				.PurchaseOrderLineNoTextTextBox_Label.ControlPermissions.ApplyPermissionType()
				.ToJobIDComboBox.ControlPermissions.ApplyPermissionType()
				.ToJobIDComboBox_Label.ControlPermissions.ApplyPermissionType()

				.MainSaveButton.ControlPermissions.ApplyPermissionType()
			End With
		End Sub


		Public Overrides Sub ShowScreen()
			RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
			' Drops cached data from any earlier showing, with events suppressed while doing so.
			SCREENDATA.CacheItem = Nothing
			SCREENDATA.ToJobIDComboBox_CACHEITEM = Nothing
			RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False

			' IsInitialised is still False here, so the first Refresh always rebinds the controls.
			Refresh()
			Me.DialogForm.AcceptButton = Me.Fields.MainSaveButton.ButtonControl
			Me.DialogForm.CancelButton = Me.Fields.MainCancelButton.ButtonControl

			Me.Fields.MainSaveButton.Caption = "Confirm"

			DataBinder.SetControlInitialValues()
			' Set last, so that every refresh made while showing counts as uninitialised.
			Me.IsInitialised = True
		End Sub

		Public Overrides Sub Refresh()
			Try
				' Rebinds only when not initialised, dirty or holding invalid SCREENDATA; after a
				' save that reloads the row, IsInitialised is False, so the controls are rebound.
				If IsInitialised = False OrElse _dataBinder.IsDirty = True OrElse SCREENDATA.IsValid = False Then
					_dataBinder.RefreshControls()
				End If

				IsContentShowing = True
				_businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Initialisation)

				Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle()

				_businessLogic.RefreshState()
				SelectInitialControl()

				If ZALRONOR.Common.Helpers.RENNONOR.IsRefreshMenuCount = True Then
					My.Forms.MainForm.RefreshMenuItems()
				End If

			Catch ex As ZALRONOR.Common.Structures.ScreenDataException
				SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
			Finally
				If IsAbortAndClose = True Then My.Forms.MainForm.ScreenCriticalError(Me)
			End Try

		End Sub

		Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
			Return _view.CreateScreen()
		End Function

		Public Overrides Sub KeyDown(
		  ByVal key As KeyEventArgs
		)
			_businessLogic.KeyDown(key)
		End Sub

		''' <summary>
		''' Focuses InitialControl when one is set, otherwise the first tab stop on the dialog.
		''' </summary>
		Public Overrides Sub SelectInitialControl()
			If InitialControl IsNot Nothing Then
				InitialControl.Focus()
				InitialControl.Select()
			Else
				SelectFirstControl()
			End If
		End Sub

		Friend Sub SelectNextControl(
		  ByVal currentControl As Control,
		  ByVal isForward As Boolean
		)
			' wrap True makes F8 on the last tab stop return to the first, and F7 on the first go
			' to the last.
			Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
		End Sub

		Friend Sub SelectFirstControl()
			Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
		End Sub

#End Region

	End Class
End Namespace
