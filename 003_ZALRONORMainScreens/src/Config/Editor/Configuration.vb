' Sets up and drives a dialog screen that edits one configuration record through eight text boxes.
' Initialise builds the Fields, DataBinder, BusinessLogic, Controller and View helpers, and each
' of them holds this object as its shared context. ShowScreen then clears the cached screen data,
' calls Refresh to load values through the DataBinder, assigns the dialog's accept and cancel
' buttons and marks the screen initialised. Any exception in Initialise or Refresh becomes an
' abort-and-close state, which is reported to MainForm as a critical screen error.
Imports System.Runtime.CompilerServices

Imports ZALRONOR.Common.DAL.ConstantsEnums
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Structures

Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces

Namespace Config.Editor

   Public Class Configuration
      Inherits RalnoRo.WinForms.Base.Configuration

#Region " Fields "
      Private _view As View
      Private _dataBinder As DataBinder
      Private _businessLogic As BusinessLogic
      Private _controller As Controller

#End Region

#Region " Public Properties "
      ''' <summary>
      ''' False until ShowScreen has finished its first Refresh. While it is False,
      ''' DataBinder.RefreshControls clears every box and takes ConfigID from SpawnParameters, and
      ''' Refresh always reloads.
      ''' </summary>
      Public Property IsInitialised As Boolean = False
      Public Property SpawnParameters As SpawnParameters
#End Region

#Region " Assembly Properties "
      Friend Property IsCloseOnSave As Boolean = True
      Friend Property IsResetOnSave As Boolean = False
#End Region

#Region " Interface "
      ''' <summary>
      ''' Declared without a type, so it is Object and the SelectNextControl calls made through it
      ''' are late-bound against DialogForm.
      ''' </summary>
      Friend ReadOnly Property Screen
         Get
            Return DialogForm
         End Get
      End Property
#End Region

#Region " Accessors "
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
      ''' Casts the base class's _fields to this screen's Fields type; it is Nothing until
      ''' Initialise has run.
      ''' </summary>
      Friend ReadOnly Property Fields As Fields
         Get
            Return CType(_fields, Fields)
         End Get
      End Property

#End Region

#Region " Implement ScreenConfiguration Public Functions "

      Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)
         Me.SpawnParameters = spawnParameters
         ' Reset so that the Refresh reached from ShowScreen treats the screen as not yet loaded
         ' and takes ConfigID from SpawnParameters again.
         IsInitialised = False
         ClearAbortAndClose()
         DialogWidth = 1020
         DialogHeight = 632
         ScreenTitle = "Northgate Bodyshop Options"
         Try
            If _fields Is Nothing Then
               _fields = New Fields(Me)
            End If

            ' Each helper is built only when missing, so calling Initialise again reuses the same
            ' objects and the Controller's event handlers are attached once. Fields, DataBinder
            ' and BusinessLogic must exist before the Controller, because its constructor hooks
            ' control events to BusinessLogic methods through Fields.
            _dataBinder = If(_dataBinder, New DataBinder(Me))
            _businessLogic = If(_businessLogic, New BusinessLogic(Me))
            _controller = If(_controller, New Controller(Me))
            _view = If(_view, New View(Me))

         Catch sdEx As ScreenDataException
            SetAbortAndClose(sdEx.ErrorType, sdEx.Message, sdEx.ParameterText, sdEx.UserErrorMessage)

         Catch ex As Exception
            SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)

         Finally
            ' Runs after either catch, so any failure while building the helpers ends with the
            ' screen reported to MainForm as a critical error.
            If IsAbortAndClose Then
               MainForm.ScreenCriticalError(Me)
            End If
         End Try
      End Sub

      ''' <summary>
      ''' Applies the permission type of every editable text box, of its label and of the save
      ''' button; the cancel button is not included.
      ''' </summary>
      Public Overrides Sub ApplyInitialPermissions()

         With Fields
            .CCEmailAddressTextBox.ControlPermissions.ApplyPermissionType()
            .CCEmailAddressTextBox_Label.ControlPermissions.ApplyPermissionType()
            .CompanyAddressDetailsTextBox.ControlPermissions.ApplyPermissionType()
            .CompanyAddressDetailsTextBox_Label.ControlPermissions.ApplyPermissionType()
            .CompanyContactDetailsTextBox.ControlPermissions.ApplyPermissionType()
            .CompanyContactDetailsTextBox_Label.ControlPermissions.ApplyPermissionType()
            .CompanyFooterTextBox.ControlPermissions.ApplyPermissionType()
            .CompanyFooterTextBox_Label.ControlPermissions.ApplyPermissionType()
            .DefaultSignatureTextBox.ControlPermissions.ApplyPermissionType()
            .DefaultSignatureTextBox_Label.ControlPermissions.ApplyPermissionType()
            .JobFooterTextTextBox.ControlPermissions.ApplyPermissionType()
            .JobFooterTextTextBox_Label.ControlPermissions.ApplyPermissionType()
            .QuoteFooterTextTextBox.ControlPermissions.ApplyPermissionType()
            .QuoteFooterTextTextBox_Label.ControlPermissions.ApplyPermissionType()
            .TestEmailAddressTextBox.ControlPermissions.ApplyPermissionType()
            .TestEmailAddressTextBox_Label.ControlPermissions.ApplyPermissionType()
            .MainSaveButton.ControlPermissions.ApplyPermissionType()

         End With

      End Sub

      Public Overrides Sub ShowScreen()
         ' Event suppression brackets the clearing of the cached data. Refresh then sees
         ' IsInitialised still False and so always reloads the controls.
         Settings.WFSV.IsSuppressEvents = True
         SCREENDATA.CacheItem = Nothing
         Settings.WFSV.IsSuppressEvents = False
         Refresh() 'Populate Values

         ' Pressing Enter in the dialog triggers the save button and Escape triggers the cancel
         ' button, as standard WinForms accept and cancel buttons do.
         DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
         DialogForm.CancelButton = Fields.MainCancelButton.ButtonControl

         DataBinder.SetControlInitialValues()

         IsInitialised = True
      End Sub

      Public Overrides Sub Refresh()
         Try
            ' Reloading is skipped only when the screen is initialised, has no unsaved edits and
            ' SCREENDATA is still valid. For example, a Refresh with IsInitialised True and
            ' IsDirty True reloads the controls from the stored record and keeps the current
            ' ConfigID.
            If Not (IsInitialised AndAlso (Not _dataBinder.IsDirty)) OrElse Not SCREENDATA.IsValid Then
               _dataBinder.RefreshControls()
            End If
            IsContentShowing = True

            ' Permissions and state are refreshed on every call, whether or not a reload happened,
            ' after IsContentShowing is set.
            _businessLogic.Main_RefreshControlPermissions(UserInteractionType.Initialise)
            _businessLogic.RefreshState()

            SelectInitialControl()
            If RENNONOR.IsRefreshMenuCount Then
               MainForm.RefreshMenuItems()
            End If

         Catch sdEx As ScreenDataException
            SetAbortAndClose(sdEx.ErrorType, sdEx.Message, sdEx.ParameterText, sdEx.UserErrorMessage)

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
         ' Focuses the screen's chosen initial control if one is set, otherwise the first tab-stop
         ' control.
         If InitialControl IsNot Nothing Then
            InitialControl.Focus()
            InitialControl.[Select]()
         Else
            SelectFirstControl()
         End If
      End Sub

#End Region

#Region " Implement ScreenConfiguration Private Functions "

      ''' <summary>
      ''' Selects next control in tab order
      ''' </summary>
      ''' <param name="currentControl">Control to start from</param>
      ''' <param name="isForward">True = select next control, False = select previous control</param>
      Friend Sub SelectNextControl(currentControl As System.Windows.Forms.Control, isForward As Boolean)
         Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
      End Sub

      ''' <summary>
      ''' Selects first control in tab order
      ''' </summary>
      Friend Sub SelectFirstControl()
         ' Starting from the form itself with wrap on selects the first tab-stop control nested
         ' anywhere within it.
         Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
      End Sub

#End Region

   End Class

   ''' <summary>
   ''' Immutable pair of Add and Edit flags. The constructor writes the ReadOnly auto-properties
   ''' through their implicit _Add and _Edit backing fields.
   ''' </summary>
   Public Structure State
      Public ReadOnly Property Add As Boolean
      Public ReadOnly Property Edit As Boolean

      Public Sub New(Add As Boolean, Edit As Boolean)
         _Add = Add
         _Edit = Edit
      End Sub
   End Structure

End Namespace
