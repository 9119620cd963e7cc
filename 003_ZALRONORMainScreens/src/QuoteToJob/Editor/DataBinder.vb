' Moves data between the quote-to-job editor's controls and the data layer. RefreshControls resets
' fields when the configuration is not yet initialised, calls LoadScreenData to cache the quote
' row in SCREENDATA, and fills the user combo box. SetControlInitialValues then records the start
' date that Main_PreSave compares against. Main_PreSave checks the start date range, and Main_Save
' creates the job from the quote. All members read and write the same Fields object held by the
' shared Configuration.
Imports ZALRONOR.Common
Imports ZALRONOR.Common.Structures
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers

Namespace QuoteToJob.Editor
Public Class DataBinder

#Region "Fields"

  Private ReadOnly _cfg As Configuration
  ''' <summary>
  ''' Set False by the constructor, after each refresh that reaches its end, and after a successful
  ''' save; nothing in this class sets it True.
  ''' </summary>
  Public Property IsDirty As Boolean = False

#End Region

#Region "Constructors"

  Sub New(ByVal configuration As Configuration)
    _cfg = configuration
    IsDirty = False

  End Sub

#End Region

#Region "Methods"

  Private Sub LoadScreenData()
    'Load the screen's data.

    With _cfg.Fields
      ' With no quote ID the cache is cleared, so callers must check QuoteID before reading
      ' CacheItem.
      If .QuoteID IsNot Nothing Then
        Dim cr = Helpers.RENNONOR.DataLayer.Quote_Editor.Get(.QuoteID)
        ' A failed query and a result that is not exactly one row both throw, and the Boolean
        ' argument tells the two cases apart.
        If Not cr.Success Then Throw New ScreenDataException(cr, False)
        If Not cr.IsSingleRow Then Throw New ScreenDataException(cr, True)
        SCREENDATA.CacheItem = cr
      Else
        'Initialise.
        SCREENDATA.CacheItem = Nothing
      End If
    End With

  End Sub

  Public Sub RefreshControls()

    With _cfg.Fields
      ' Events stay suppressed while the controls are filled; the Finally sets this
      ' back to False.
      WFSV.IsSuppressEvents = True
      ' The Finally ends event suppression even when a load throws or the abort check returns
      ' early.
      Try

      'Initialise values; we are either Initialising or Resetting.
      If Not _cfg.IsInitialised Then
        .QuoteFullName = Nothing
        .QuoteID = Nothing
        .JobID = Nothing
        .JobByUIDComboBox.SelectedValue = Nothing
        .StartDateDatePicker.Value = Nothing
        ' Fields are blanked first, then the quote ID is taken from the spawn parameters, so an
        ' uninitialised screen starts from the quote it was opened with.
        .QuoteID = _cfg.SpawnParameters.QuoteID
      End If

      'Load screen data.
      LoadScreenData()

      If _cfg.IsAbortAndClose Then
        ' Returning here still runs the Finally, but skips the IsDirty reset below.
        Return
      End If

      'Populate the screen's controls from controls or other sources.
      If .QuoteID IsNot Nothing Then
        ' Read only in this branch, because LoadScreenData sets CacheItem to Nothing when there is
        ' no quote ID.
        .QuoteFullName = SCREENDATA.CacheItem.GetSingleValue(Of String)(ZALRONOR.Common.DAL.Silos.Quote_Editor.Fields.QUOTEFULLNAME, True)
      End If
      'Populate controls.
      SCREENDATA.JobByUIDComboBox_CACHEITEM = Helpers.RENNONOR.DataLayer.DBUser_List.Get(Nothing, .QuoteID Is Nothing, True, Nothing, False, False)
      If Not SCREENDATA.JobByUIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.JobByUIDComboBox_CACHEITEM, False)
      ' Binds user IDs as the values and display names as the text.
      .JobByUIDComboBox.Initialize(SCREENDATA.JobByUIDComboBox_CACHEITEM.Data, ZALRONOR.Common.DAL.Silos.DBUser_List.Fields.DBUSERID, ZALRONOR.Common.DAL.Silos.DBUser_List.Fields.DISPLAYNAME)
      ' In both the editor and creator branches the selection defaults to the current user, and
      ' only when the screen is not yet initialised.
      If .QuoteID IsNot Nothing Then
        'Editor code.
        If Not _cfg.IsInitialised Then
          'Set selected values.
          .JobByUIDComboBox.SelectedValue = WFSV.CurrentUser.UserID
        End If
      End If
      If .QuoteID Is Nothing Then
        'Creator code.
        If Not _cfg.IsInitialised Then
          'Set selected values.
          .JobByUIDComboBox.SelectedValue = WFSV.CurrentUser.UserID
        End If
      End If


      Finally
      WFSV.IsSuppressEvents = False
      End Try
      IsDirty = False
    End With

  End Sub

  ''' <summary>
  ''' Called after the controls are filled; it stores the current start date, and Main_PreSave skips
  ''' range checks for a date equal to it.
  ''' </summary>
  Public Sub SetControlInitialValues()

    With _cfg.Fields
      'Set the screen's control initial values.
      .StartDateDatePicker.InitialValue = .StartDateDatePicker.Value
    End With

  End Sub

  Public Function GetScreenSubTitle() As String

    'Determine the screen's sub-title from its initialised values.

    Return _cfg.Fields.QuoteFullName

  End Function

  Public Function Main_PreSave() As Boolean

    With _cfg.Fields

      'Validate the screen before saving.
      Dim errors As New List(Of String)
      ' Example: with MinValue 01/01/2000, a changed date of 15/06/1999 adds "* Start Date is
      ' before the minimum date (01/01/2000)"; an unchanged date is not checked even if it is out
      ' of range.
      If .StartDateDatePicker.Value IsNot Nothing AndAlso Not .StartDateDatePicker.Value.Equals(.StartDateDatePicker.InitialValue) AndAlso .StartDateDatePicker.Value < .StartDateDatePicker.MinValue Then errors.Add(String.Format("* Start Date is before the minimum date ({0:dd/MM/yyyy})", .StartDateDatePicker.MinValue))
      If .StartDateDatePicker.Value IsNot Nothing AndAlso Not .StartDateDatePicker.Value.Equals(.StartDateDatePicker.InitialValue) AndAlso .StartDateDatePicker.Value > .StartDateDatePicker.MaxValue Then errors.Add(String.Format("* Start Date is after the maximum date ({0:dd/MM/yyyy})", .StartDateDatePicker.MaxValue))
      ' All errors are shown in one message, one per line, and returning False stops the save.
      If errors.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbCrLf, errors), False)
      Return (errors.Count = 0)

    End With

  End Function

  Public Function Main_Save() As Boolean

    With _cfg.Fields

      'Save the screen data.
      Dim pr = Helpers.RENNONOR.DataLayer.Job_CreateFromQuote.Execute(.JobByUIDComboBox.SelectedValue, .JobID, .QuoteID, .StartDateDatePicker.Value)
      If pr.Success Then
        'Set new values and state.
        .QuoteID = pr.ReturnValue
        IsDirty = False
      Else
        ' Only failures that are not validation failures are logged; every failure shows the user
        ' message.
        If pr.IsNotValidation Then MainForm.LogScreenProcResultError(pr, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\QuoteToJob\QuoteToJob.Editor\DataBinder.vb", "Main_Save")
        MessageBoxHelper.ShowOK(pr.UserErrorMessage, False)
      End If
      ' Copied whether or not the save succeeded.
      _cfg.HasRowVersionValidation = pr.HasRowVersionValidation
      Return pr.Success

    End With

  End Function

#End Region

End Class
End Namespace
