' Handles user actions on the stock-move editor: keyboard shortcuts, value changes in the quantity
' box and destination combo box, saving and cancelling. Every action works through the
' Configuration given to the constructor, which exposes the fields, the data binder, the dialog
' form and the save options. Each of the two value-change handlers marks the data binder dirty and
' then recomputes button permissions, so the save button is enabled only once the data is dirty
' and both inputs are filled. Saving runs pre-save, save and then the post-save procedure, and
' then either closes the dialog or refreshes the screen through Configuration.
Imports ZALRONOR.Common
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers

Imports ZALRONOR.Common.Structures
Imports RENNONOR = ZALRONOR.Common.Helpers.RENNONOR
Imports WFSV = RalnoRo.WinForms.Settings.WFSV
Imports ZALRONOR.Common.Constants

Namespace Stock_Move.Editor

Public Class BusinessLogic

  Private ReadOnly	_cfg As Configuration
  
  Public Sub New(ByVal config As Configuration)
    _cfg = config
  End Sub

#Region " Keyboard Shortcuts "

  ''' <summary>
  ''' F7 and F8 move focus backward and forward through tab stops. F12 and F11 only highlight the
  ''' save and cancel buttons, while Alt+S and Alt+C act on them, and only when that button's
  ''' current permission is Enabled. Branches are tested in order, so the first match wins. The
  ''' handlers are called with Nothing for sender and event args, which they do not read.
  ''' </summary>
  Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
    With _cfg
      If  e.KeyCode = System.Windows.Forms.Keys.F7 Then
        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
      ElseIf  e.KeyCode = System.Windows.Forms.Keys.F8 Then
        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
      ElseIf  e.KeyCode = System.Windows.Forms.Keys.F12 Then 
          _cfg.Fields.MainSaveButton.Highlight
      ElseIf  e.Alt And e.KeyCode = System.Windows.Forms.Keys.S Then  
          If  .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType =  RalnoRo.WinForms.Security.PermissionType.Enabled Then
              .Fields.MainSaveButton.Select
              .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
            End If
      ElseIf  e.KeyCode = System.Windows.Forms.Keys.F11 Then 
          _cfg.Fields.MainCancelButton.Highlight
       
      ElseIf  e.Alt And e.KeyCode = System.Windows.Forms.Keys.C Then  
          If  .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType =  RalnoRo.WinForms.Security.PermissionType.Enabled Then
              .Fields.MainCancelButton.Select
              .BusinessLogic.CancelButton_Click(Nothing, Nothing)
          End If  	
      End If       
    End  With
  End Sub
  
#End Region	' Keyboard Shortcuts
  
#Region " Stock Qty "

  Public Sub StockQtyTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) 
    Try
      With _cfg.Fields
          ' Any text change counts as an edit, including clearing the box. Permissions are then
          ' recomputed so the save button follows the new value.
          _cfg.DataBinder.IsDirty = True         
          Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.ValueChanged)
      End with
    Catch ex As ScreenDataException
      ' Errors become an abort request on the configuration. The Finally block then shows the
      ' critical error screen whenever that flag is set.
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
       _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try 
  End Sub 
#End Region ' Stock Qty 

#Region " To Stock Location "

  Public Sub ToStockLocationIDComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) 
    Try
      With _cfg.Fields
          ' Same pattern as the quantity handler: choosing a destination location marks the data
          ' dirty and recomputes permissions.
          _cfg.DataBinder.IsDirty = True         
          Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.ValueChanged)
      End with
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
       _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try 
  End Sub 
#End Region ' Stock Location 

#Region " Main Refresh Control Permisssions "

  ''' <summary>
  ''' Sets the save and cancel buttons from the dirty flag and Main_IsValid. Example: after a
  ''' quantity is typed but before a destination is chosen, IsDirty is True and Main_IsValid is
  ''' False, so save stays Disabled. Picking a location then enables it.
  ''' </summary>
  Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType, Optional ByVal gridName As String = Nothing)
    ' This is a Static local, so it keeps its value between calls on the same instance and starts
    ' as False. The branch below runs only when the dirty flag has flipped since the previous
    ' call.
    Static isDirty_Changed As Boolean
    Dim applyControlPermissions As Boolean = True

    Dim isDirtySaveButtonPermission As RalnoRo.WinForms.Security.PermissionType
    Dim isDirtyCancelButtonPermission As RalnoRo.WinForms.Security.PermissionType
    With _cfg.Fields
      Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
      Dim mainSaveButtonAllowed As Boolean = applyControlPermissions And Main_IsValid()
      If isDirty <> isDirty_Changed Then
        isDirty_Changed = isDirty
        If isDirty Then
          isDirtySaveButtonPermission = RalnoRo.WinForms.Security.PermissionType.[ReadOnly]
          isDirtyCancelButtonPermission = RalnoRo.WinForms.Security.PermissionType.Disabled
        Else
          isDirtySaveButtonPermission = RalnoRo.WinForms.Security.PermissionType.Enabled
          isDirtyCancelButtonPermission = RalnoRo.WinForms.Security.PermissionType.Enabled
        End If
      End If

      If isDirty AndAlso mainSaveButtonAllowed Then
        .MainSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
      Else
        .MainSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
      End If
      If isDirty Then
        ' While edits are pending, the cancel button shows Cancel with an Alt+C access key. Once
        ' the data is clean, its caption returns to its default. The button stays Enabled in both
        ' cases.
        .MainCancelButton.Caption = "&Cancel"
      Else
        .MainCancelButton.ResetCaption
      End If
      .MainCancelButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled

    End With
  End Sub

#End Region ' Main Refresh Control Permissions

#Region " Main Is Valid "

  ''' <summary>
  ''' Checks only that a quantity and a destination location are present. The size of the quantity
  ''' is not checked here.
  ''' </summary>
  Public Function Main_IsValid() As Boolean 
    With _cfg.Fields
      If .StockQtyTextBox.Value Is Nothing Then 
        Return False
      End If
      If .ToStockLocationIDComboBox.SelectedValue Is Nothing Then 
        Return False
      End If
    End With
    Return True
  End Function
#End Region ' Main Is Valid 

#Region " Get State "
  
  Protected Function GetState() As State
    With _cfg.Fields
      ' Add is True when there is no current stock ID, and Edit is True when there is one, so
      ' exactly one flag is set.
      Return New State(.CurrentStockID Is Nothing, Not (.CurrentStockID Is Nothing))

    End With
  End Function

#End Region ' Get State

#Region " Refresh State "

  ''' <summary>
  ''' Runs on every Configuration.Refresh, after permissions are recomputed. Errors follow the same
  ''' abort-and-close path as the event handlers.
  ''' </summary>
  Public Sub RefreshState()
    Try
      With _cfg.Fields
        Dim state As State = GetState
        .MainSaveButton.ControlPermissions.ResetState
        .MainSaveButton.ControlPermissions.ApplyPermissionType
      End With
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
       _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub

#End Region ' Refresh State

#Region " Save Button "

  ''' <summary>
  ''' With the Configuration defaults (IsCloseOnSave True, IsResetOnSave False), a successful save
  ''' sets DialogResult to OK and the screen is not refreshed. A failed Main_Save leaves the dialog
  ''' open and skips both PostSave and the refresh.
  ''' </summary>
  Public Sub MainSaveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) 
    Dim isSaveSuccess As Boolean = True
    Dim isPostSaveSuccess As Boolean = True
    Dim isRefreshMenuCount As Boolean = False
    ' Do any pre save processing, if False then cancel the save altogether
		With _cfg.Fields
      ' This check also covers the keyboard paths: Enter through AcceptButton and Alt+S both reach
      ' this handler, and a Disabled button means nothing is saved.
      If Not (.MainSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled) Then Return
      If Not (_cfg.DataBinder.Main_PreSave) Then Return
      '  do the save which may cause OK to Save!
      isSaveSuccess = _cfg.DataBinder.Main_Save

      ' PostSave runs only after a successful save, and its return value is not used here.
      If isSaveSuccess Then isRefreshMenuCount = True

      '  is save successful have any post save processing been successful? 
      '  close the screen if required on save is true or refresh screen if stays open        
      If isSaveSuccess And isPostSaveSuccess Then

        If _cfg.IsCloseOnSave Then
          ' On a dialog shown modally, setting DialogResult closes it only after this handler
          ' returns, so PostSave below still runs.
          _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.OK
        End If
      End If

      '  Run any Post Save processing eg Audit trail which is not part of  
      '  critical save processing we don't want to roll back for, that is why 
      '  it is outside the transaction  
      If isRefreshMenuCount Then _cfg.BusinessLogic.PostSave

      '  stays open with reseting values, if error returned during save processing stay on screen
      '  even if reset on save is false                            
      If isSaveSuccess And isPostSaveSuccess Then 
        If _cfg.IsResetOnSave Then
          ' Clearing IsInitialised makes Refresh reload every control from the data binder instead
          ' of keeping the current values.
          _cfg.IsInitialised = False
          _cfg.Refresh
        ElseIf Not _cfg.IsCloseOnSave Then
          _cfg.IsInitialised = False
          ' Copies the current stock ID into the spawn parameters before the screen reloads.
          _cfg.SpawnParameters.CurrentStockID = .CurrentStockID
          _cfg.Refresh
        End if              
      End If
    End with 
  End Sub

#End Region ' Save Button

#Region " Cancel Button "

  Public Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) 
    With _cfg.Fields
    	 ' Closes with Cancel at once, without checking for unsaved edits.
    	 _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End With
  End Sub
#End Region ' Cancel Button

#Region " Post Save "

  ''' <summary>
  ''' Runs the Movement_PopulateCurrentStock data-layer procedure for the location and product,
  ''' passing Nothing for its other two arguments. On failure it logs non-validation errors, always
  ''' shows the user error message in an OK box, and returns False.
  ''' </summary>
  Friend Function PostSave() As Boolean
    With _cfg.Fields
      Dim result As ProcResult
      Dim isSuccess As Boolean = True

      result = DataLayer.Movement_PopulateCurrentStock.Execute(.LocationID, .ProductID, Nothing, Nothing)
      If Not result.Success Then
        isSuccess = False
        If result.IsNotValidation Then
          MainForm.LogScreenProcResultError(result, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Stock_Move\Stock_Move.Editor\BusinessLogic.vb", "PostSave")
        End If
        ' Display Error                  
        ' if validation related email to RalnoRo Support implying the check was not implemented correctly,
        '   program around it and get helper/stored proc to return the UserErrorMessage                              
        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(result.UserErrorMessage, False)
      End If
      Return isSuccess
    End With
  End Function

#End Region ' Post Save 

End Class
End Namespace
