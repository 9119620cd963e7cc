' Assembles and runs the quote-to-job dialog. It owns the fields, data binder, business logic,
' controller and view, creates them on first initialisation, and exposes them to one another.
' ShowScreen clears cached screen data, refreshes, wires Enter and Esc to the save and cancel
' buttons, sets initial values, and then marks the screen initialised. Refresh reloads controls
' when needed, recomputes permissions, subtitle and state, and selects the first control.
' Exceptions go through the abort flag, as in the business logic.
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.DataObjects.QuoteWithNames
Imports ZALRONOR.Common.Helpers.RENNONOR
Imports ZALRONOR.Common.Helpers.RENNONOR.DataLayer
Imports ZALRONOR.Common.Structures
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Exceptions
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings

Namespace QuoteToJob.Editor

Public Class Configuration
	Inherits RalnoRo.WinForms.Base.Configuration
	

	'Declare Configuration Components
	Private _view As View
	Private _dataBinder As DataBinder
	Private _businessLogic As BusinessLogic
	Private _controller As Controller
    
    Public Property	IsInitialised() As Boolean
    Public Property	SpawnParameters() As SpawnParameters
    
    ''' <summary>
    ''' These two flags decide what MainSaveButton_Click does after a successful save. The defaults
    ''' set in the constructor make the dialog close.
    ''' </summary>
    Friend Property IsCloseOnSave As Boolean
    Friend Property IsResetOnSave As Boolean

    Public Sub New()
        IsInitialised = False
        IsCloseOnSave = True
        IsResetOnSave = False
    End Sub

    ''' <summary>
    ''' Because this is typed as Object, ActiveControl and SelectNextControl on it are resolved at
    ''' run time against the dialog form.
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
            ' The base class stores the fields untyped, and this cast relies on Initialise having
            ' created a Fields instance.
            Return CType(_fields, Fields)
        End Get
    End Property

	Public Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

		Me.SpawnParameters = spawnParameters
		IsInitialised = False
		MyBase.ClearAbortAndClose()
		
		DialogWidth = 620            ' pixels
		DialogHeight = 255            ' pixels
		
		
		ScreenTitle = "Accept Quote and Add Job(s)"
        Try

			' Components are created only when missing, so repeated Initialise calls keep the
			' existing instances. Order matters: the Controller constructor reads Fields and
			' BusinessLogic to attach handlers, so both must exist before it.
			If _fields Is Nothing Then _fields = New Fields(Me)
			If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
            If _businessLogic Is Nothing Then   _businessLogic = New BusinessLogic(Me)
            If _controller Is Nothing Then _controller = New Controller(Me)
            If _view Is Nothing Then _view = New View(Me)



		Catch ex as ScreenDataException
			SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)	
		Catch ex as Exception
			SetAbortAndClose( ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace )
		Finally
			If IsAbortAndClose Then MainForm.ScreenCriticalError(me)
        End Try
    End Sub
	Public Overrides Sub ApplyInitialPermissions()

		With Fields
			.JobByUIDComboBox.ControlPermissions.ApplyPermissionType()
			.JobByUIDComboBox_Label.ControlPermissions.ApplyPermissionType()
			.StartDateDatePicker.ControlPermissions.ApplyPermissionType()
			.StartDateDatePicker_Label.ControlPermissions.ApplyPermissionType()

			.MainSaveButton.ControlPermissions.ApplyPermissionType()

		End With
	End Sub

	Public Overrides Sub ShowScreen()
		' Events are suppressed so that clearing the cached items does not fire change handlers.
		WFSV.IsSuppressEvents = True
        SCREENDATA.CacheItem = Nothing
        SCREENDATA.JobByUIDComboBox_CACHEITEM = Nothing
        WFSV.IsSuppressEvents = False
		
		' IsInitialised is still False at this point, so this Refresh always reloads the controls.
		Refresh()

		'Set Form Default and Cancel Buttons
		DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
		DialogForm.CancelButton = Fields.MainCancelButton.ButtonControl


		'Set Initial Properties/Values On Controls
		DataBinder.SetControlInitialValues()

		'Set that the screen has been initialised already
		IsInitialised = True

	End Sub


	Public Overrides Sub Refresh()
		
		Try
            'Refresh Screen Contents
            If Not (IsInitialised AndAlso Not _dataBinder.IsDirty) OrElse Not SCREENDATA.IsValid Then
				_dataBinder.RefreshControls()
			End If
			IsContentShowing = True

			'Set Control Permissions To Match Current Data State
			_businessLogic.Main_RefreshControlPermissions(UserInteractionType.RefreshControl)

			'Set Sub Title
			Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle()

			'Set Current En/Abled State and Behaviour For Screen
			_businessLogic.RefreshState()


            'Set Initial Control To Receive Focus
            SelectInitialControl()

            If ZALRONOR.Common.Helpers.RENNONOR.IsRefreshMenuCount = True Then
                MainForm.RefreshMenuItems()
            End If

        Catch ex as ScreenDataException
			SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)	
		Catch ex as Exception
    		SetAbortAndClose( ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace )
    	Finally
			If IsAbortAndClose Then MainForm.ScreenCriticalError(me)
        End Try

		
	End Sub
	
	Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel

		Return _view.CreateScreen()

	End Function
	
	Public Overrides Sub KeyDown(key As KeyEventArgs)
        _businessLogic.KeyDown(key)
    End Sub
	
	Public Overrides Sub SelectInitialControl()
	
		' With no initial control set, focus falls back to the first tab stop.
		If Not InitialControl Is Nothing Then
			InitialControl.Focus()
			InitialControl.Select()
        Else
			SelectFirstControl()
		End If        
	End Sub

	
	
	
	#Region "HELPER CODE"
	
		Friend Sub SelectNextControl(currentControl As System.Windows.Forms.Control, ByVal isForward As Boolean)
			' With wrap:=True, moving forward from the last tab stop returns to the first, and
			' moving backward from the first goes to the last.
			Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
		End Sub

		Friend Sub SelectFirstControl()
			' Starting the search from the form itself makes it land on the form's first tab stop.
			Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
		End Sub
	#End Region
	
End Class

End Namespace
