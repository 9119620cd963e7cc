Option Explicit On
Option Infer Off

Imports ZALRONOR.Common
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Structures
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Settings

Imports System.Windows.Forms

Namespace ContactLog_Client.Editor

  Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

#Region " Fields "

    Friend ReadOnly Property Screen
      Get
        Return DialogForm
      End Get
    End Property

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

    Public Property IsInitialised As Boolean = False
    Public Property SpawnParameters As SpawnParameters
    Friend Property IsCloseOnSave As Boolean = True
    Friend Property IsResetOnSave As Boolean = False
#End Region

#Region " Properties "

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
        Return CType(_fields, Fields)
      End Get
    End Property

#End Region

    Public Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

      ' set the spawn parameters
      Me.SpawnParameters = CType(spawnParameters, SpawnParameters)

      IsInitialised = False

      ClearAbortAndClose() ' need this else have problem with child screens closing the parent if there's a cache exception.

      ' Override the screen setup

      ' ## START GENERATED CODE ## - DO NOT EDIT ANY CODE BETWEEN THE START AND END COMMENTS

      DialogWidth = 1020
      DialogHeight = 545
      ScreenTitle = "Contact Log (Client)"

      ' ## END GENERATED CODE ##

      Try

        ' Create new Fields object if necessary.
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

        ' If view isn't null then reuses prior version.
        If _view Is Nothing Then
          _view = New View(Me)
        End If

      Catch ex As Structures.ScreenDataException

        SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception

        SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)

      Finally
        If IsAbortAndClose Then
          MainForm.ScreenCriticalError(Me)
        End If

      End Try

    End Sub

    Public Overrides Sub ApplyInitialPermissions()

      With Fields

        .ActionByUIDComboBox.ControlPermissions.ApplyPermissionType()
        .ActionByUIDComboBox_Label.ControlPermissions.ApplyPermissionType()
        .ActionDateDatePicker.ControlPermissions.ApplyPermissionType()
        .ActionDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
        .ActionPriorityIDComboBox.ControlPermissions.ApplyPermissionType()
        .ActionPriorityIDComboBox_Label.ControlPermissions.ApplyPermissionType()
        .AddedByUIDComboBox.ControlPermissions.ApplyPermissionType()
        .AddedByUIDComboBox_Label.ControlPermissions.ApplyPermissionType()
        .AddedDateTimeDateTimePicker.ControlPermissions.ApplyPermissionType()
        .AddedDateTimeDateTimePicker_Label.ControlPermissions.ApplyPermissionType()
        .CompletedByUIDComboBox.ControlPermissions.ApplyPermissionType()
        .CompletedByUIDComboBox_Label.ControlPermissions.ApplyPermissionType()
        .CompletedDateTimeDateTimePicker.ControlPermissions.ApplyPermissionType()
        .CompletedDateTimeDateTimePicker_Label.ControlPermissions.ApplyPermissionType()
        .NotesTextBox.ControlPermissions.ApplyPermissionType()
        .NotesTextBox_Label.ControlPermissions.ApplyPermissionType()
        .SubjectTextBox.ControlPermissions.ApplyPermissionType()
        .SubjectTextBox_Label.ControlPermissions.ApplyPermissionType()
        .ClientNameTextBox.ControlPermissions.ApplyPermissionType()
        .ClientNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .ContactIDComboBox.ControlPermissions.ApplyPermissionType()
        .ContactIDComboBox_Label.ControlPermissions.ApplyPermissionType()
        .Main_CompleteContactLogButton.ControlPermissions.ApplyPermissionType()
        .MainSaveButton.ControlPermissions.ApplyPermissionType()
        .MainDeleteButton.ControlPermissions.ApplyPermissionType()

      End With

    End Sub

#Region " Screen Methods "

    Public Overrides Sub ShowScreen()

      ' # Suppress events when removing items from static cache.
      WFSV.IsSuppressEvents = True
      ' # Clear static (shared) cached data to avoid errors with validation when using multiple instances of this screen within the same container.
      SCREENDATA.CacheItem = Nothing

      SCREENDATA.ActionByUIDComboBox_CACHEITEM = Nothing ' Person
      SCREENDATA.ActionPriorityIDComboBox_CACHEITEM = Nothing ' ContactPriority
      SCREENDATA.AddedByUIDComboBox_CACHEITEM = Nothing ' Person
      SCREENDATA.CompletedByUIDComboBox_CACHEITEM = Nothing ' Person
      SCREENDATA.ContactIDComboBox_CACHEITEM = Nothing ' Contact

      WFSV.IsSuppressEvents = False

      Refresh()

      ' Select save and cancel buttons on initial load only.
      DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
      DialogForm.CancelButton = Fields.MainCancelButton.ButtonControl

      DataBinder.SetControlInitialValues()

      IsInitialised = True

    End Sub

    Public Overrides Sub Refresh()

      Try
        ' ## START GENERATED CODE ## - DO NOT EDIT ANY CODE BETWEEN THE START AND END COMMENTS

        If Not (IsInitialised AndAlso Not _dataBinder.IsDirty) OrElse Not SCREENDATA.IsValid Then

          _dataBinder.RefreshControls()

        End If

        IsContentShowing = True

        _businessLogic.Main_RefreshControlPermissions(UserInteractionType.Normal, Nothing)
        Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle

        _businessLogic.RefreshState()
        SelectInitialControl()
        If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

        ' ## END GENERATED CODE ##
      Catch ex As Structures.ScreenDataException

        SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception

        SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)

      Finally
        If IsAbortAndClose Then
          MainForm.ScreenCriticalError(Me)
        End If

      End Try

    End Sub

    Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel

      Return _view.CreateScreen()

    End Function

    Public Overrides Sub KeyDown(key As KeyEventArgs)

      _businessLogic.KeyDown(key)

    End Sub

    Public Overrides Sub SelectInitialControl()

      If InitialControl IsNot Nothing Then
        InitialControl.Focus()
        InitialControl.Select()
      Else
        SelectFirstControl()

      End If

    End Sub

    Friend Sub SelectNextControl(ByVal currentControl As Control, isForward As Boolean)

      Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)

    End Sub

    Friend Sub SelectFirstControl()

      Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)

    End Sub

#End Region

  End Class

  Public Structure State

    Public ReadOnly Property Add As Boolean
    Public ReadOnly Property Edit As Boolean

    Sub New(ByVal Add As Boolean, ByVal Edit As Boolean)

      _Add = Add
      _Edit = Edit

    End Sub

  End Structure

  Public Class Controller

    Public Sub New(ByVal config As Configuration)

      With config

        ' Must use partial screen fields to access events.
        AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
        AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
        AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
        AddHandler .Fields.Main_CompleteContactLogButton.Click, AddressOf .BusinessLogic.Main_CompleteContactLogButton_Click

        AddHandler .Fields.ActionByUIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ActionByUIDComboBox_SelectedValueChanged
        AddHandler .Fields.ActionDateDatePicker.ValueChanged, AddressOf .BusinessLogic.ActionDateDatePicker_ValueChanged
        AddHandler .Fields.ActionDateDatePicker.Validated, AddressOf .BusinessLogic.ActionDateDatePicker_Validated
        AddHandler .Fields.ActionPriorityIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ActionPriorityIDComboBox_SelectedValueChanged
        AddHandler .Fields.AddedByUIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AddedByUIDComboBox_SelectedValueChanged
        AddHandler .Fields.AddedDateTimeDateTimePicker.ValueChanged, AddressOf .BusinessLogic.AddedDateTimeDateTimePicker_ValueChanged
        AddHandler .Fields.CompletedByUIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CompletedByUIDComboBox_SelectedValueChanged
        AddHandler .Fields.CompletedDateTimeDateTimePicker.ValueChanged, AddressOf .BusinessLogic.CompletedDateTimeDateTimePicker_ValueChanged
        AddHandler .Fields.NotesTextBox.TextChanged, AddressOf .BusinessLogic.NotesTextBox_TextChanged
        AddHandler .Fields.SubjectTextBox.TextChanged, AddressOf .BusinessLogic.SubjectTextBox_TextChanged
        AddHandler .Fields.ContactIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ContactIDComboBox_SelectedValueChanged

      End With

    End Sub

  End Class

End Namespace
