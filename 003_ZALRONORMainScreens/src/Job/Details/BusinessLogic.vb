' Drives a job detail screen with a Main tab, two editable grid tabs (JobItem, JobOption) and a
' JobCard tab. It turns control events into data-binder saves and data-layer procedure calls, and
' recomputes which controls are usable. Each event handler works on the shared _cfg: its Fields,
' its DataBinder with its IsDirty flag, and its abort-and-close flag. Control then returns either
' through _cfg.Refresh() or through one of the three *_RefreshControlPermissions methods, which
' enable or inhibit the save and cancel buttons. While the screen is dirty, those methods also
' lock the rest of the application into a modal mode. Job-status rules come from GetState and are
' applied by RefreshState and the two RefreshState_*Grid methods. Each of these follows the same
' order: reset, set, apply.
Imports RalnoRo
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Helpers

Namespace Job.Details

  ''' <summary>
  ''' Holds no state of its own apart from the configuration object. Every handler reads and writes
  ''' the screen's fields, data binder and error flags through _cfg, so one instance serves exactly
  ''' one open screen.
  ''' </summary>
  Public Class BusinessLogic

    'CONFIGURATION
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Stores the screen configuration; every other member dereferences _cfg without a null check,
    ''' so a configuration must be supplied.
    ''' </summary>
    Public Sub New(ByVal config As Configuration)
      _cfg = config
    End Sub

#Region "Event Handlers"
#Region "Screen Event Handlers"
#Region "Tab"
    ''' <summary>
    ''' Switching tabs reloads the whole screen through _cfg.Refresh(), so the newly shown tab
    ''' always reflects current data and permissions rather than what was loaded when the screen
    ''' opened.
    ''' </summary>
    Friend Sub TabChanged(ByVal sender As Object, ByVal e As EventArgs)
      _cfg.Refresh()
    End Sub
#End Region

#End Region


#Region "Field Event Handlers"

    ''' <summary>
    ''' Opens the copy editor as a dialog, seeded with this job's JobID, and waits for its
    ''' ScreenResult before deciding whether to navigate anywhere.
    ''' </summary>
    Public Sub EDITJOB_COPYBUTTON_Click(ByVal sender As Object, ByVal e As EventArgs)
      With _cfg.Fields
        Dim result As RalnoRo.WinForms.Layout.Screens.ScreenResult = App.MainForm.OpenDialog(GetType(Screens.Job_Copy.Editor.Configuration), _
          New Screens.Job_Copy.Editor.SpawnParameters With {.JobID = _cfg.Fields.JobID})

        ' The dialog's Fields object is cast to the copy editor's Fields type so the new JobID it
        ' produced can be read.
        Dim copyFields As Screens.Job_Copy.Editor.Fields = result.Fields

        ' Both conditions must hold: a cancelled dialog, or a dialog that closed without creating
        ' a JobID, leaves the user on the current screen. Otherwise a second detail screen is
        ' opened for the copied job, and this one stays open.
        If result.Result <> DialogResult.Cancel AndAlso copyFields.JobID.HasValue Then
          MainForm.OpenScreen(GetType(Screens.Job.Details.Configuration), _
            New Screens.Job.Details.SpawnParameters With {.JobID = copyFields.JobID}, False)
        End If
      End With
    End Sub

    ''' <summary>
    ''' Opens the quote detail screen for this job's QuoteID. RefreshState inhibits this button for
    ''' a new job and for a job whose QuoteID is Nothing, so the value passed here is normally set.
    ''' </summary>
    Public Sub MAIN_EDITQUOTEBUTTON_Click(ByVal sender As Object, ByVal e As EventArgs)
      With _cfg.Fields
        App.MainForm.OpenScreen(GetType(Screens.Quote.Details.Configuration), _
          New Screens.Quote.Details.SpawnParameters With {.QuoteID = _cfg.Fields.QuoteID}, False)
      End With
    End Sub

    ''' <summary>
    ''' Opens the job product screen filtered by the client currently selected in the combo and by
    ''' this job's JobID. The client comes from the live combo value, not from saved data, so an
    ''' unsaved client change is what gets passed.
    ''' </summary>
    Public Sub MAIN_VIEWJOBPRODUCTBUTTON_Click(ByVal sender As Object, ByVal e As EventArgs)
      With _cfg.Fields
        App.MainForm.OpenScreen(GetType(Screens.JobProduct.Details.Configuration), _
          New Screens.JobProduct.Details.SpawnParameters With {.ClientID = _cfg.Fields.ClientIDComboBox.SelectedValue, .JobID = _cfg.Fields.JobID}, False)
      End With
    End Sub

    ''' <summary>
    ''' Both branches call the same MarkAsComplete, which itself picks between marking and
    ''' un-marking. When neither IsNotComplete nor IsComplete is true, the click does nothing.
    ''' </summary>
    Public Sub MarkAsCompleteButton_Click(ByVal sender As Object, ByVal e As EventArgs)
      With _cfg.Fields
        If .IsNotComplete Then
          _cfg.BusinessLogic.MarkAsComplete()
        ElseIf .IsComplete Then
          _cfg.BusinessLogic.MarkAsComplete()
        End If
      End With
    End Sub

    ''' <summary>
    ''' CancelJob asks for confirmation itself, so the click handler only forwards to it and ignores
    ''' its Boolean result.
    ''' </summary>
    Public Sub CancelJobButton_Click(ByVal sender As Object, ByVal e As EventArgs)
      With _cfg.Fields
        _cfg.BusinessLogic.CancelJob()
      End With
    End Sub

    ''' <summary>
    ''' Hands the click to a custom method and keeps its result on _cfg.CustomMethodResult, where
    ''' other code can read it.
    ''' </summary>
    Public Sub Main_FileLocationSelectorButton_Click(ByVal sender As Object, ByVal e As EventArgs)
      With _cfg.Fields
        Try
          ' A user-facing error carried by the result is shown in an OK box. Any exception is
          ' logged with the method name and swallowed, so a failing custom method never closes the
          ' screen.
          _cfg.CustomMethodResult = _cfg.CustomMethods.Main_FileLocationSelectorButton_Click(sender, e)
          If _cfg.CustomMethodResult.HasUserErrorMessage Then
            MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserErrorMessage, False)
          End If
        Catch ex As Exception
          MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Job\Job.Details\BusinessLogic.vb", "Main_FileLocationSelectorButton_Click")
          Return
        End Try
      End With
    End Sub

    Public Sub Main_ExtViewFileFolderButton_Click(ByVal sender As Object, ByVal e As EventArgs)
      With _cfg.Fields
        ' Opens whatever path is in the file location text box. RefreshState inhibits this button
        ' while the job is new or has no file location, so an empty value is not normally passed
        ' here.
        MainFormHelpers.ViewItem(.FileLocationTextBox.Value)
      End With
    End Sub

#End Region

    ''' <summary>
    ''' Keyboard shortcuts. F7 and F8 move focus, passing False and True respectively as the
    ''' direction flag to _cfg.SelectNextControl. F12 and F11 only focus the save or cancel button
    ''' of the selected tab. Alt+S and Alt+C focus that button and also run its handler. The
    ''' branches form one ElseIf chain, so a key event triggers at most one shortcut.
    ''' </summary>
    Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
      With _cfg
        If e.KeyCode = System.Windows.Forms.Keys.F7 Then
          _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
        ElseIf e.KeyCode = System.Windows.Forms.Keys.F8 Then
          _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)

        ElseIf e.KeyCode = System.Windows.Forms.Keys.F12 Then
          ' Tab checks compare the selected tab against literal names; a tab whose name is not
          ' "Main", "JobItem" or "JobOption" (the JobCard tab, for instance) gets no F12 target.
          If .Fields.Tabs.SelectedTab = "Main" Then
            _cfg.Fields.MainSaveButton.Select()
          End If
          If .Fields.Tabs.SelectedTab = "JobItem" Then
            _cfg.Fields.JobItemSaveButton.Select()
          End If
          If .Fields.Tabs.SelectedTab = "JobOption" Then
            _cfg.Fields.JobOptionSaveButton.Select()
          End If
        ElseIf e.Alt And e.KeyCode = System.Windows.Forms.Keys.S Then
          ' The permission check repeats the guard at the top of each save handler. Selecting the
          ' button first moves focus off the control being edited, just as a mouse click on the
          ' button would, before the save runs with Nothing for sender and e.
          If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Allow AndAlso .Fields.Tabs.SelectedTab = "Main" Then
            .Fields.MainSaveButton.Select()
            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
          End If
          If .Fields.JobItemSaveButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Allow AndAlso .Fields.Tabs.SelectedTab = "JobItem" Then
            .Fields.JobItemSaveButton.Select()
            .BusinessLogic.JobItemSaveButton_Click(Nothing, Nothing)
          End If
          If .Fields.JobOptionSaveButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Allow AndAlso .Fields.Tabs.SelectedTab = "JobOption" Then
            .Fields.JobOptionSaveButton.Select()
            .BusinessLogic.JobOptionSaveButton_Click(Nothing, Nothing)
          End If

        ElseIf e.KeyCode = System.Windows.Forms.Keys.F11 Then
          ' F11 mirrors F12 but targets the cancel button of whichever of the three named tabs is
          ' selected.
          If .Fields.Tabs.SelectedTab = "Main" Then
            _cfg.Fields.MainCancelButton.Select()
          End If
          If .Fields.Tabs.SelectedTab = "JobItem" Then
            _cfg.Fields.JobItemCancelButton.Select()
          End If
          If .Fields.Tabs.SelectedTab = "JobOption" Then
            _cfg.Fields.JobOptionCancelButton.Select()
          End If
        ElseIf e.Alt And e.KeyCode = System.Windows.Forms.Keys.C Then
          ' Every tab's Alt+C runs the same CancelButton_Click, which either closes a new-job
          ' screen or reloads an existing one; no tab-specific cancel logic exists.
          If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Allow AndAlso .Fields.Tabs.SelectedTab = "Main" Then
            .Fields.MainCancelButton.Select()
            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
          End If
          If .Fields.JobItemCancelButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Allow AndAlso .Fields.Tabs.SelectedTab = "JobItem" Then
            .Fields.JobItemCancelButton.Select()
            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
          End If
          If .Fields.JobOptionCancelButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Allow AndAlso .Fields.Tabs.SelectedTab = "JobOption" Then
            .Fields.JobOptionCancelButton.Select()
            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
          End If

        End If
      End With
    End Sub

#Region "RefreshGrid Event Handlers"

    ''' <summary>
    ''' Builds the grid on first visit, reapplies its job-status permissions, and then reloads rows
    ''' only when needed.
    ''' </summary>
    Public Sub RefreshGrids_JobItemTab(ByVal sender As Object, ByVal e As EventArgs)

      ' Initialise runs once per grid. Later tab visits skip it and go straight to the permission
      ' refresh.
      If Not _cfg.Fields.JobItemGrid.IsInitialised Then
        _cfg.Fields.JobItemGrid.Initialise()
      End If
      _cfg.BusinessLogic.RefreshState_JobItemGrid()

      ' Data is reloaded when the screen has not finished initialising, when the grid holds edits,
      ' or when the cached grid data reports invalid. A clean grid with valid cached data keeps
      ' its rows and skips the round trip.
      If Not _cfg.IsInitialised OrElse _cfg.Fields.JobItemGrid.IsDirty _
        OrElse Not JobItemGrid_DATA.IsValid() Then
        _cfg.DataBinder.Refresh_JobItemGrid()
      End If
    End Sub

    ''' <summary>
    ''' Same sequence as the JobItem tab: initialise once, refresh job-status permissions, and
    ''' reload only under the same three conditions.
    ''' </summary>
    Public Sub RefreshGrids_JobOptionTab(ByVal sender As Object, ByVal e As EventArgs)

      If Not _cfg.Fields.JobOptionGrid.IsInitialised Then
        _cfg.Fields.JobOptionGrid.Initialise()
      End If
      _cfg.BusinessLogic.RefreshState_JobOptionGrid()

      If Not _cfg.IsInitialised OrElse _cfg.Fields.JobOptionGrid.IsDirty _
        OrElse Not JobOptionGrid_DATA.IsValid() Then
        _cfg.DataBinder.Refresh_JobOptionGrid()
      End If

    End Sub

    ''' <summary>
    ''' The job card tab holds no grid: DataBinder.JobCardTab_BindReport binds its report, so only
    ''' the tab's permission is applied again here.
    ''' </summary>
    Public Sub RefreshGrids_JobCardTab()
      ' Applying the permission again lets the JobCard tab pick up any permission values set since
      ' the last refresh.
      _cfg.Fields.JobCardTab.ControlPermissions.ApplyPermissionType()
    End Sub

#End Region

#End Region


#Region "Grid Updates States"
    'JobItem PERMISSIONS
    Public Sub RefreshState_JobItemGrid()
      ' Recomputes job-status permissions for the JobItem grid and three of its columns in three
      ' steps. First every StatePermissionType is reset, so a previous status cannot linger. Then
      ' the cancelled or complete flags are applied. Finally the columns' permissions are applied.
      ' The grid's own permission is applied later by JobItemGrid.ApplyPermissionType in
      ' JobItem_RefreshControlPermissions.
      Try
        With _cfg.Fields
          ' Takes one State snapshot, so every rule below sees the same JobID, cancelled and
          ' complete values.
          Dim s As State = GetState()

          '3. Inherit Control Permission Interface

          .JobItemGrid.ControlPermissions.ResetState()

          ' Column permission objects are reached through the Fields type's JobItemGrid_Columns,
          ' not through the instance in the With block.
          Fields.JobItemGrid_Columns.DeleteButton.ControlPermissions.ResetState()
          Fields.JobItemGrid_Columns.ItemTypeID.ControlPermissions.ResetState()
          Fields.JobItemGrid_Columns.Notes.ControlPermissions.ResetState()

          ' A cancelled job and a completed job are treated identically; either flag alone sets
          ' the grid and its editable columns to Inherit.
          If s.IsCancelled Then .JobItemGrid.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Inherit
          If s.IsComplete Then .JobItemGrid.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Inherit

          If s.IsCancelled Then Fields.JobItemGrid_Columns.ItemTypeID.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Inherit
          If s.IsCancelled Then Fields.JobItemGrid_Columns.Notes.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Inherit

          If s.IsComplete Then Fields.JobItemGrid_Columns.ItemTypeID.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Inherit
          If s.IsComplete Then Fields.JobItemGrid_Columns.Notes.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Inherit

          'Row deleted
          If s.IsCancelled Then Fields.JobItemGrid_Columns.DeleteButton.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Inhibit
          ' On a cancelled or complete job the delete button column is Inhibit rather than
          ' Inherit, so existing rows cannot be flagged for deletion.
          If s.IsComplete Then Fields.JobItemGrid_Columns.DeleteButton.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Inhibit


          '4. Implement
          Fields.JobItemGrid_Columns.DeleteButton.ControlPermissions.ApplyPermissionType()
          Fields.JobItemGrid_Columns.ItemTypeID.ControlPermissions.ApplyPermissionType()
          Fields.JobItemGrid_Columns.Notes.ControlPermissions.ApplyPermissionType()

        End With

      Catch ex As Common.Structures.ScreenDataException
        ' A ScreenDataException carries its own error type, parameter text and user message. Any
        ' other exception is recorded as ScreenUnhandledError with its stack trace as the
        ' parameter text and no user message.
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception
        _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)

      Finally
        ' The Finally reads the shared abort flag, so the critical-error path runs whenever the
        ' flag is set after the Try. That includes a flag that was already set before this call
        ' began.
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Job\Job.Details\BusinessLogic.vb", "RefreshState_JobItemGrid")
        End If

      End Try
    End Sub
    'JobOption PERMISSIONS
    Public Sub RefreshState_JobOptionGrid()
      ' Same reset, set and apply sequence as the JobItem grid, covering the JobOption grid and
      ' its delete, notes and price columns.
      Try
        With _cfg.Fields
          Dim s As State = GetState()

          '3. Inherit Control Permission Interface

          .JobOptionGrid.ControlPermissions.ResetState()

          Fields.JobOptionGrid_Columns.DeleteButton.ControlPermissions.ResetState()
          Fields.JobOptionGrid_Columns.Notes.ControlPermissions.ResetState()
          Fields.JobOptionGrid_Columns.PriceExcVAT.ControlPermissions.ResetState()

          ' Cancelled or complete jobs set the grid to Inherit. Its own ApplyPermissionType runs
          ' in JobOption_RefreshControlPermissions, not here.
          If s.IsCancelled Then .JobOptionGrid.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Inherit
          If s.IsComplete Then .JobOptionGrid.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Inherit

          If s.IsCancelled Then Fields.JobOptionGrid_Columns.Notes.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Inherit
          If s.IsCancelled Then Fields.JobOptionGrid_Columns.PriceExcVAT.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Inherit

          If s.IsComplete Then Fields.JobOptionGrid_Columns.Notes.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Inherit
          If s.IsComplete Then Fields.JobOptionGrid_Columns.PriceExcVAT.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Inherit

          'Row deleted
          If s.IsCancelled Then Fields.JobOptionGrid_Columns.DeleteButton.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Inhibit
          ' As for job items, the delete column is Inhibit once the job is cancelled or complete.
          If s.IsComplete Then Fields.JobOptionGrid_Columns.DeleteButton.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Inhibit

          '4. Implement
          Fields.JobOptionGrid_Columns.DeleteButton.ControlPermissions.ApplyPermissionType()
          Fields.JobOptionGrid_Columns.Notes.ControlPermissions.ApplyPermissionType()
          Fields.JobOptionGrid_Columns.PriceExcVAT.ControlPermissions.ApplyPermissionType()

        End With

      Catch ex As Common.Structures.ScreenDataException
        ' Error handling matches the other refresh methods: exceptions mark the screen for abort
        ' instead of propagating to the grid.
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception
        _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)

      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Job\Job.Details\BusinessLogic.vb", "RefreshState_JobOptionGrid")
        End If

      End Try
    End Sub



#End Region
#Region "Grid Changed Handlers"

    ''' <summary>
    ''' Stores the row's validity in its hidden ISVALID column; JobItemGrid_IsValid later reads that
    ''' column across all rows. A Nothing row skips that step, but permissions are still refreshed
    ''' with the GridChanged type, which affects the modal branch in
    ''' JobItem_RefreshControlPermissions.
    ''' </summary>
    Public Sub JobItemGrid_GridChanged(ByVal sender As Object, ByVal row As WinForms.Controls.Grids.GridRow)
      If row IsNot Nothing Then
        row.Value(Fields.JobItemGrid_Columns.COLUMN_ISVALID) = JobItemGrid_RowIsValid(row)
      End If

      JobItem_RefreshControlPermissions(WinForms.Constants.UserInteractionType.GridChanged, _cfg.Fields.JobItemGrid.Name)
    End Sub

    ''' <summary>
    ''' Same as the JobItem version. The validity stored in ISVALID comes from
    ''' JobOptionGrid_RowIsValid, which requires a non-negative price.
    ''' </summary>
    Public Sub JobOptionGrid_GridChanged(ByVal sender As Object, ByVal row As WinForms.Controls.Grids.GridRow)
      If row IsNot Nothing Then
        row.Value(Fields.JobOptionGrid_Columns.COLUMN_ISVALID) = JobOptionGrid_RowIsValid(row)
      End If

      JobOption_RefreshControlPermissions(WinForms.Constants.UserInteractionType.GridChanged, _cfg.Fields.JobOptionGrid.Name)
    End Sub

#End Region

#Region "Grid CellEditorInitialised Handler"

    ''' <summary>
    ''' Prepares a cell editor. A row with no JobItemID is new, so it is stamped with this screen's
    ''' JobID if it has none. When the ItemTypeID editor opens on such a row, the combo is rebound
    ''' to the list returned by ItemType.Get(True). Existing rows keep their current combo list.
    ''' </summary>
    Public Sub JobItemGrid_CellEditorInitialised(ByVal sender As Object, ByVal column As WinForms.Controls.Grids.GridColumn, ByVal row As WinForms.Controls.Grids.GridRow)
      With _cfg.Fields
        ' The JobID is written only when both IDs are Nothing, so a new row that already carries a
        ' JobID is left unchanged.
        If row.Value(Fields.JobItemGrid_Columns.JobItemID) Is Nothing Then
          If row.Value(Fields.JobItemGrid_Columns.JobID) Is Nothing Then
            row.Value(Fields.JobItemGrid_Columns.JobID) = .JobID
          End If
        End If

        Select Case column.ColumnName
          Case Fields.JobItemGrid_Columns.ItemTypeID.ColumnName
            If row.Value(Fields.JobItemGrid_Columns.JobItemID) Is Nothing Then
              Dim itemTypeCacheItem As Common.DAL.Framework.CacheItem = Common.Helpers.RENNONOR.DataLayer.ItemType.Get(True)
              ' A failed cache load throws a ScreenDataException. This handler has no Try, so the
              ' exception goes back to whatever raised the event.
              If Not itemTypeCacheItem.Success Then Throw New Common.Structures.ScreenDataException(itemTypeCacheItem, False)
              .JobItemGrid.RebindCombo(itemTypeCacheItem.Data)
            End If

        End Select
      End With
    End Sub

    ''' <summary>
    ''' Only stamps new option rows (no JobOptionID) with this screen's JobID; unlike the item grid,
    ''' no combo is rebound.
    ''' </summary>
    Public Sub JobOptionGrid_CellEditorInitialised(ByVal sender As Object, ByVal column As WinForms.Controls.Grids.GridColumn, ByVal row As WinForms.Controls.Grids.GridRow)
      With _cfg.Fields
        If row.Value(Fields.JobOptionGrid_Columns.JobOptionID) Is Nothing Then
          If row.Value(Fields.JobOptionGrid_Columns.JobID) Is Nothing Then
            row.Value(Fields.JobOptionGrid_Columns.JobID) = .JobID
          End If
        End If

      End With
    End Sub

#End Region

#Region "Grid ButtonClick Event Handler"

    ''' <summary>
    ''' Handles the row delete button. The handler works on the grid's current row, not the row
    ''' argument. A row that has been saved is toggled in and out of a pending-delete state. A row
    ''' added in this session is removed from the grid outright.
    ''' </summary>
    Public Sub JobItemGrid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As WinForms.Controls.Grids.GridRow)
      With _cfg.Fields
        Select Case buttonName
          Case "JOBITEMGRID_DELETEBUTTON"
            ' A row that is not marked as added but has no JobItemID cannot be matched to a stored
            ' record. The user is told so and nothing changes.
            If Not .JobItemGrid.CurrentRow(Nothing).IsAdded Then
              If .JobItemGrid.CurrentRow(Nothing).Value(Fields.JobItemGrid_Columns.JobItemID) Is Nothing Then
                MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database", False)
                Exit Sub
              End If
            End If

            ' No ID (Nothing or DBNull) means the row was never stored, so it is dropped from the
            ' grid. Otherwise the ISDELETED flag is flipped and the row stays visible.
            If .JobItemGrid.CurrentRow(Nothing).Value(Fields.JobItemGrid_Columns.JobItemID) Is Nothing _
              OrElse .JobItemGrid.CurrentRow(Nothing).Value(Fields.JobItemGrid_Columns.JobItemID) Is DBNull.Value Then
              .JobItemGrid.DeleteCurrentRow()
            Else
              ' Toggling lets a second click undo the first. For example, ISDELETED False becomes
              ' True, and pressing again returns it to False. JobItemGrid_RowIsValid treats a
              ' flagged row as valid whatever its other values.
              .JobItemGrid.CurrentRow(Nothing).Value(Fields.JobItemGrid_Columns.COLUMN_ISDELETED) = Not .JobItemGrid.CurrentRow(Nothing).Value(Fields.JobItemGrid_Columns.COLUMN_ISDELETED)
            End If
            .JobItemGrid.RepaintCurrentRow()
            .JobItemGrid.IsDirty = True
            ' Marking the grid dirty and rerunning GridChanged recomputes the row's validity and
            ' moves the screen into modal mode, so the pending delete can be saved or cancelled.
            JobItemGrid_GridChanged(.JobItemGrid, .JobItemGrid.CurrentRow(Nothing))
        End Select
      End With
    End Sub

    ''' <summary>
    ''' Mirrors the JobItem delete logic for option rows, keyed on JobOptionID.
    ''' </summary>
    Public Sub JobOptionGrid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As WinForms.Controls.Grids.GridRow)
      With _cfg.Fields
        Select Case buttonName
          Case "JOBOPTIONGRID_DELETEBUTTON"
            If Not .JobOptionGrid.CurrentRow(Nothing).IsAdded Then
              If .JobOptionGrid.CurrentRow(Nothing).Value(Fields.JobOptionGrid_Columns.JobOptionID) Is Nothing Then
                MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database", False)
                Exit Sub
              End If
            End If

            ' An unsaved option row is removed from the grid; a stored one has its ISDELETED flag
            ' flipped.
            If .JobOptionGrid.CurrentRow(Nothing).Value(Fields.JobOptionGrid_Columns.JobOptionID) Is Nothing _
              OrElse .JobOptionGrid.CurrentRow(Nothing).Value(Fields.JobOptionGrid_Columns.JobOptionID) Is DBNull.Value Then
              .JobOptionGrid.DeleteCurrentRow()
            Else
              .JobOptionGrid.CurrentRow(Nothing).Value(Fields.JobOptionGrid_Columns.COLUMN_ISDELETED) = Not .JobOptionGrid.CurrentRow(Nothing).Value(Fields.JobOptionGrid_Columns.COLUMN_ISDELETED)
            End If
            .JobOptionGrid.RepaintCurrentRow()
            .JobOptionGrid.IsDirty = True
            ' Dirtying the grid and calling GridChanged enables the JobOption save button when the
            ' grid is valid.
            JobOptionGrid_GridChanged(.JobOptionGrid, .JobOptionGrid.CurrentRow(Nothing))
        End Select
      End With
    End Sub

#End Region

#Region "Grid RowClick Event Handler"

    ''' <summary>
    ''' Clicking the error button column on a row whose error flag is set shows that row's stored
    ''' save error. A flag holding Nothing converts to False through CBool, so no box appears.
    ''' </summary>
    Friend Sub JobItemGrid_RowClick(ByVal sender As Object, ByVal column As WinForms.Controls.Grids.GridColumn, ByVal row As WinForms.Controls.Grids.GridRow)
      With _cfg.Fields
        If column.Equals(Fields.JobItemGrid_Columns.COLUMN_ERRORBUTTON) AndAlso CBool(row.Value(Fields.JobItemGrid_Columns.COLUMN_ERRORFLAG)) Then
          ' In Visual Basic, Nothing compares equal to "", so a row with a Nothing error text also
          ' falls through to the generic message.
          If row.Value(Fields.JobItemGrid_Columns.COLUMN_ERRORTEXT) <> "" Then
            MessageBoxHelper.ShowOK(row.Value(Fields.JobItemGrid_Columns.COLUMN_ERRORTEXT), False)
          Else
            MessageBoxHelper.ShowOK("The error message could not be retrieved", False)
          End If
        End If
      End With
    End Sub

    ''' <summary>
    ''' Same error display for option rows, using the JobOption error columns.
    ''' </summary>
    Friend Sub JobOptionGrid_RowClick(ByVal sender As Object, ByVal column As WinForms.Controls.Grids.GridColumn, ByVal row As WinForms.Controls.Grids.GridRow)
      With _cfg.Fields
        If column.Equals(Fields.JobOptionGrid_Columns.COLUMN_ERRORBUTTON) AndAlso CBool(row.Value(Fields.JobOptionGrid_Columns.COLUMN_ERRORFLAG)) Then
          If row.Value(Fields.JobOptionGrid_Columns.COLUMN_ERRORTEXT) <> "" Then
            MessageBoxHelper.ShowOK(row.Value(Fields.JobOptionGrid_Columns.COLUMN_ERRORTEXT), False)
          Else
            MessageBoxHelper.ShowOK("The error message could not be retrieved", False)
          End If
        End If
      End With
    End Sub

#End Region

#Region "Field Changed Handlers"

    ''' <summary>
    ''' Field change handlers share one pattern. Setting DataBinder.IsDirty and refreshing Main
    ''' permissions puts the screen into modal mode on the first change, and decides from
    ''' Main_IsValid whether save is allowed. Failures mark the screen for abort-and-close instead
    ''' of propagating.
    ''' </summary>
    Public Sub BuildTypeIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
      Try
        With _cfg.Fields
          '1. Handle Observers

          '3. Apply permissions
          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(WinForms.Constants.UserInteractionType.ValueChanged)

        End With

      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception
        _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)

      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Job\Job.Details\BusinessLogic.vb", "BuildTypeIDComboBox_SelectedValueChanged")
        End If

      End Try
    End Sub

    ''' <summary>
    ''' Same dirty-and-refresh pattern. The cab type has no dependent controls, so nothing else is
    ''' reset.
    ''' </summary>
    Public Sub CabTypeIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
      Try
        With _cfg.Fields
          '1. Handle Observers

          '3. Apply permissions
          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(WinForms.Constants.UserInteractionType.ValueChanged)

        End With

      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception
        _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)

      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Job\Job.Details\BusinessLogic.vb", "CabTypeIDComboBox_SelectedValueChanged")
        End If

      End Try
    End Sub

    ''' <summary>
    ''' Fires on every keystroke, so Main_RefreshControlPermissions runs per character. Its modal
    ''' block only does work on the first change from clean to dirty.
    ''' </summary>
    Public Sub ChassisColourTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
      Try
        With _cfg.Fields
          '1. Handle Observers

          '3. Apply permissions
          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(WinForms.Constants.UserInteractionType.ValueChanged)

        End With

      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception
        _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)

      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Job\Job.Details\BusinessLogic.vb", "ChassisColourTextBox_TextChanged")
        End If

      End Try
    End Sub

    ''' <summary>
    ''' Typing a character and deleting it again still leaves IsDirty True; only Cancel or a refresh
    ''' clears the modal state.
    ''' </summary>
    Public Sub ChassisNoTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
      Try
        With _cfg.Fields
          '1. Handle Observers

          '3. Apply permissions
          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(WinForms.Constants.UserInteractionType.ValueChanged)

        End With

      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception
        _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)

      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Job\Job.Details\BusinessLogic.vb", "ChassisNoTextBox_TextChanged")
        End If

      End Try
    End Sub

    ''' <summary>
    ''' Changing the client invalidates the contact. The contact combo is cleared, and when a client
    ''' is chosen its contact list is reloaded filtered by that client. The contact combo only
    ''' becomes usable again after that reload.
    ''' </summary>
    Public Sub ClientIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
      Try
        With _cfg.Fields
          '1. Handle Observers
          Dim filterID As Integer?

          ' Clearing happens before the reload, so a contact belonging to the previous client
          ' cannot remain selected.
          .ClientContactIDComboBox.SelectedValue = Nothing

          ' The combo value is read as a nullable Integer; clearing the client gives Nothing and
          ' takes the Else branch.
          filterID = .ClientIDComboBox.SelectedValue
          If filterID.HasValue Then
            .ClientContactIDComboBox.ControlPermissions.DependencyPermissionType = WinForms.Security.PermissionType.Allow
            ' The third argument is True only while the screen has no JobID, so a new job and an
            ' existing job request the contact list differently.
            SCREENDATA.ClientContactIDComboBox_CACHEITEM = Common.Helpers.RENNONOR.DataLayer.Contact_SimpleList.Get(.ClientIDComboBox.SelectedValue, Nothing, Not .JobID.HasValue, Nothing)
            ' A failed load raises a ScreenDataException, which the Catch below turns into
            ' abort-and-close for the whole screen.
            If Not SCREENDATA.ClientContactIDComboBox_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(SCREENDATA.ClientContactIDComboBox_CACHEITEM, False)
            ' Events are suppressed only around Initialize, so repopulating the combo does not run
            ' change handlers as if the user had picked a contact.
            Settings.WFSV.IsSuppressEvents = True
            .ClientContactIDComboBox.Initialize(SCREENDATA.ClientContactIDComboBox_CACHEITEM.Data, Common.DAL.Silos.Contact_SimpleList.Fields.CONTACTID, Common.DAL.Silos.Contact_SimpleList.Fields.CONTACTSHORTNAME)
            Settings.WFSV.IsSuppressEvents = False
          Else
            ' With no client the contact combo's dependency permission goes back to Inherit
            ' instead of Allow.
            .ClientContactIDComboBox.ControlPermissions.DependencyPermissionType = WinForms.Security.PermissionType.Inherit
          End If

          '3. Apply permissions
          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(WinForms.Constants.UserInteractionType.ValueChanged)

        End With

      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception
        _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)

      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Job\Job.Details\BusinessLogic.vb", "ClientIDComboBox_SelectedValueChanged")
        End If

      End Try
    End Sub

    ''' <summary>
    ''' The end client has no dependent combo; only the dirty flag and Main permissions change.
    ''' </summary>
    Public Sub EndClientIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
      Try
        With _cfg.Fields
          '1. Handle Observers

          '3. Apply permissions
          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(WinForms.Constants.UserInteractionType.ValueChanged)

        End With

      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception
        _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)

      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Job\Job.Details\BusinessLogic.vb", "EndClientIDComboBox_SelectedValueChanged")
        End If

      End Try
    End Sub

    ''' <summary>
    ''' GVW edits affect only Main validity through the general dirty and modal path; Main_IsValid
    ''' does not check this value.
    ''' </summary>
    Public Sub GVWTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
      Try
        With _cfg.Fields
          '1. Handle Observers

          '3. Apply permissions
          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(WinForms.Constants.UserInteractionType.ValueChanged)

        End With

      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception
        _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)

      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Job\Job.Details\BusinessLogic.vb", "GVWTextBox_TextChanged")
        End If

      End Try
    End Sub

    ''' <summary>
    ''' Dimension-type combos follow the common pattern; none of them is checked by Main_IsValid.
    ''' </summary>
    Public Sub HeightDimensionTypeIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
      Try
        With _cfg.Fields
          '1. Handle Observers

          '3. Apply permissions
          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(WinForms.Constants.UserInteractionType.ValueChanged)

        End With

      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception
        _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)

      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Job\Job.Details\BusinessLogic.vb", "HeightDimensionTypeIDComboBox_SelectedValueChanged")
        End If

      End Try
    End Sub

    ''' <summary>
    ''' Checkbox toggles also count as edits, so ticking a box enables save (when client and job-by
    ''' are set) and locks other windows.
    ''' </summary>
    Public Sub IsNextJobBatchCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)
      Try
        With _cfg.Fields
          '1. Handle Observers

          '3. Apply permissions
          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(WinForms.Constants.UserInteractionType.ValueChanged)

        End With

      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception
        _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)

      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Job\Job.Details\BusinessLogic.vb", "IsNextJobBatchCheckBox_ToggleStateChanged")
        End If

      End Try
    End Sub

    ''' <summary>
    ''' Same pattern for the ready-to-purchase checkbox.
    ''' </summary>
    Public Sub IsReadyToPurchaseCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)
      Try
        With _cfg.Fields
          '1. Handle Observers

          '3. Apply permissions
          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(WinForms.Constants.UserInteractionType.ValueChanged)

        End With

      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception
        _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)

      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Job\Job.Details\BusinessLogic.vb", "IsReadyToPurchaseCheckBox_ToggleStateChanged")
        End If

      End Try
    End Sub

    ''' <summary>
    ''' Same pattern for the vehicle-on-site checkbox.
    ''' </summary>
    Public Sub IsVehicleOnSiteCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)
      Try
        With _cfg.Fields
          '1. Handle Observers

          '3. Apply permissions
          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(WinForms.Constants.UserInteractionType.ValueChanged)

        End With

      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception
        _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)

      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Job\Job.Details\BusinessLogic.vb", "IsVehicleOnSiteCheckBox_ToggleStateChanged")
        End If

      End Try
    End Sub

    ''' <summary>
    ''' JobByUIDComboBox is one of the two fields Main_IsValid requires. Clearing it here makes the
    ''' refresh below inhibit MainSaveButton.
    ''' </summary>
    Public Sub JobByUIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
      Try
        With _cfg.Fields
          '1. Handle Observers

          '3. Apply permissions
          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(WinForms.Constants.UserInteractionType.ValueChanged)

        End With

      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception
        _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)

      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Job\Job.Details\BusinessLogic.vb", "JobByUIDComboBox_SelectedValueChanged")
        End If

      End Try
    End Sub

    ''' <summary>
    ''' The price edit only marks the screen dirty; no totals are recalculated until save, when
    ''' Main_PostSave runs Job_CalcTotals.
    ''' </summary>
    Public Sub JobPriceTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
      Try
        With _cfg.Fields
          '1. Handle Observers

          '3. Apply permissions
          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(WinForms.Constants.UserInteractionType.ValueChanged)

        End With

      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception
        _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)

      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Job\Job.Details\BusinessLogic.vb", "JobPriceTextBox_TextChanged")
        End If

      End Try
    End Sub

    ''' <summary>
    ''' Same pattern for the length dimension type.
    ''' </summary>
    Public Sub LengthDimensionTypeIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
      Try
        With _cfg.Fields
          '1. Handle Observers

          '3. Apply permissions
          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(WinForms.Constants.UserInteractionType.ValueChanged)

        End With

      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception
        _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)

      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Job\Job.Details\BusinessLogic.vb", "LengthDimensionTypeIDComboBox_SelectedValueChanged")
        End If

      End Try
    End Sub

    ''' <summary>
    ''' Selecting a manufacturer reloads the vehicle model list for that manufacturer and clears the
    ''' current model. With no manufacturer the model combo falls back to Inherit.
    ''' </summary>
    Public Sub ManufacturerIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
      Try
        With _cfg.Fields
          '1. Handle Observers
          Dim filterID As Integer?

          ' Clearing the model first stops a model from another manufacturer from staying selected
          ' against the new one.
          .VehicleModelIDComboBox.SelectedValue = Nothing

          filterID = .ManufacturerIDComboBox.SelectedValue
          If filterID.HasValue Then
            .VehicleModelIDComboBox.ControlPermissions.DependencyPermissionType = WinForms.Security.PermissionType.Allow

            ' all is True only for a new job (no JobID) and is passed straight to VehicleModel.Get
            ' with the manufacturer.
            Dim all As Boolean = Not .JobID.HasValue
            SCREENDATA.VehicleModelIDComboBox_CACHEITEM = Common.Helpers.RENNONOR.DataLayer.VehicleModel.Get(all, .ManufacturerIDComboBox.SelectedValue)
            If Not SCREENDATA.VehicleModelIDComboBox_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(SCREENDATA.VehicleModelIDComboBox_CACHEITEM, False)
            ' Events are suppressed just for Initialize, so loading the new list does not run the
            ' model change handler.
            Settings.WFSV.IsSuppressEvents = True
            .VehicleModelIDComboBox.Initialize(SCREENDATA.VehicleModelIDComboBox_CACHEITEM.Data, Common.DAL.Silos.VehicleModel.Fields.VEHICLEMODELID, Common.DAL.Silos.VehicleModel.Fields.VEHICLEMODELNAME)
            Settings.WFSV.IsSuppressEvents = False
          Else
            .VehicleModelIDComboBox.ControlPermissions.DependencyPermissionType = WinForms.Security.PermissionType.Inherit
          End If

          '3. Apply permissions
          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(WinForms.Constants.UserInteractionType.ValueChanged)

        End With

      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception
        _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)

      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Job\Job.Details\BusinessLogic.vb", "ManufacturerIDComboBox_SelectedValueChanged")
        End If

      End Try
    End Sub

    ''' <summary>
    ''' Same dirty-and-refresh pattern for the axle count text.
    ''' </summary>
    Public Sub NoOfAxlesTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
      Try
        With _cfg.Fields
          '1. Handle Observers

          '3. Apply permissions
          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(WinForms.Constants.UserInteractionType.ValueChanged)

        End With

      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception
        _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)

      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Job\Job.Details\BusinessLogic.vb", "NoOfAxlesTextBox_TextChanged")
        End If

      End Try
    End Sub

    ''' <summary>
    ''' The Main notes box refreshes Main permissions. AdditionalNotesTextBox, further down, goes to
    ''' the JobItem permissions instead.
    ''' </summary>
    Public Sub NotesTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
      Try
        With _cfg.Fields
          '1. Handle Observers

          '3. Apply permissions
          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(WinForms.Constants.UserInteractionType.ValueChanged)

        End With

      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception
        _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)

      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Job\Job.Details\BusinessLogic.vb", "NotesTextBox_TextChanged")
        End If

      End Try
    End Sub

    ''' <summary>
    ''' Same pattern for the PO reference.
    ''' </summary>
    Public Sub PORefTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
      Try
        With _cfg.Fields
          '1. Handle Observers

          '3. Apply permissions
          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(WinForms.Constants.UserInteractionType.ValueChanged)

        End With

      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception
        _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)

      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Job\Job.Details\BusinessLogic.vb", "PORefTextBox_TextChanged")
        End If

      End Try
    End Sub

    ''' <summary>
    ''' Same pattern for the production year.
    ''' </summary>
    Public Sub ProductionYearTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
      Try
        With _cfg.Fields
          '1. Handle Observers

          '3. Apply permissions
          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(WinForms.Constants.UserInteractionType.ValueChanged)

        End With

      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception
        _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)

      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Job\Job.Details\BusinessLogic.vb", "ProductionYearTextBox_TextChanged")
        End If

      End Try
    End Sub

    ''' <summary>
    ''' Date pickers count changes through ValueChanged, in the same way as the text boxes.
    ''' </summary>
    Public Sub StartDateDatePicker_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
      Try
        With _cfg.Fields
          '1. Handle Observers

          '3. Apply permissions
          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(WinForms.Constants.UserInteractionType.ValueChanged)

        End With

      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception
        _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)

      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Job\Job.Details\BusinessLogic.vb", "StartDateDatePicker_ValueChanged")
        End If

      End Try
    End Sub

    ''' <summary>
    ''' Same pattern for the target completion date.
    ''' </summary>
    Public Sub TargetCompletionDateDatePicker_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
      Try
        With _cfg.Fields
          '1. Handle Observers

          '3. Apply permissions
          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(WinForms.Constants.UserInteractionType.ValueChanged)

        End With

      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception
        _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)

      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Job\Job.Details\BusinessLogic.vb", "TargetCompletionDateDatePicker_ValueChanged")
        End If

      End Try
    End Sub

    ''' <summary>
    ''' Same pattern for the vehicle height.
    ''' </summary>
    Public Sub VehicleHeightTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
      Try
        With _cfg.Fields
          '1. Handle Observers

          '3. Apply permissions
          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(WinForms.Constants.UserInteractionType.ValueChanged)

        End With

      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception
        _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)

      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Job\Job.Details\BusinessLogic.vb", "VehicleHeightTextBox_TextChanged")
        End If

      End Try
    End Sub

    ''' <summary>
    ''' Same pattern for the vehicle length.
    ''' </summary>
    Public Sub VehicleLengthTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
      Try
        With _cfg.Fields
          '1. Handle Observers

          '3. Apply permissions
          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(WinForms.Constants.UserInteractionType.ValueChanged)

        End With

      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception
        _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)

      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Job\Job.Details\BusinessLogic.vb", "VehicleLengthTextBox_TextChanged")
        End If

      End Try
    End Sub

    ''' <summary>
    ''' Same pattern for the vehicle width.
    ''' </summary>
    Public Sub VehicleWidthTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
      Try
        With _cfg.Fields
          '1. Handle Observers

          '3. Apply permissions
          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(WinForms.Constants.UserInteractionType.ValueChanged)

        End With

      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception
        _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)

      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Job\Job.Details\BusinessLogic.vb", "VehicleWidthTextBox_TextChanged")
        End If

      End Try
    End Sub

    ''' <summary>
    ''' Same pattern for the width dimension type.
    ''' </summary>
    Public Sub WidthDimensionTypeIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
      Try
        With _cfg.Fields
          '1. Handle Observers

          '3. Apply permissions
          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(WinForms.Constants.UserInteractionType.ValueChanged)

        End With

      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception
        _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)

      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Job\Job.Details\BusinessLogic.vb", "WidthDimensionTypeIDComboBox_SelectedValueChanged")
        End If

      End Try
    End Sub

    ''' <summary>
    ''' A contact pick counts as an edit. This handler is kept from running by the suppression in
    ''' ClientIDComboBox_SelectedValueChanged while the list is being reloaded.
    ''' </summary>
    Public Sub ClientContactIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
      Try
        With _cfg.Fields
          '1. Handle Observers

          '3. Apply permissions
          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(WinForms.Constants.UserInteractionType.ValueChanged)

        End With

      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception
        _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)

      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Job\Job.Details\BusinessLogic.vb", "ClientContactIDComboBox_SelectedValueChanged")
        End If

      End Try
    End Sub

    ''' <summary>
    ''' A model pick counts as an edit. ManufacturerIDComboBox_SelectedValueChanged suppresses
    ''' events around its reload of this list.
    ''' </summary>
    Public Sub VehicleModelIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
      Try
        With _cfg.Fields
          '1. Handle Observers

          '3. Apply permissions
          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(WinForms.Constants.UserInteractionType.ValueChanged)

        End With

      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception
        _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)

      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Job\Job.Details\BusinessLogic.vb", "VehicleModelIDComboBox_SelectedValueChanged")
        End If

      End Try
    End Sub

    ''' <summary>
    ''' The additional notes live with the JobItem tab, so they drive
    ''' JobItem_RefreshControlPermissions. The ValueChanged type makes that method switch the
    ''' JobItem grid to the active permission on the first change.
    ''' </summary>
    Public Sub AdditionalNotesTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
      Try
        With _cfg.Fields
          '1. Handle Observers

          '3. Apply permissions
          _cfg.DataBinder.IsDirty = True
          JobItem_RefreshControlPermissions(WinForms.Constants.UserInteractionType.ValueChanged)

        End With

      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception
        _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)

      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Job\Job.Details\BusinessLogic.vb", "AdditionalNotesTextBox_TextChanged")
        End If

      End Try
    End Sub

    ''' <summary>
    ''' Computes Main-tab modality and button state. The screen counts as modal while
    ''' DataBinder.IsDirty is True. Menus, other windows, other tabs and action buttons are
    ''' reconfigured only when modality flips. The save and cancel buttons are recomputed on every
    ''' call. The two parameters are accepted but not read here.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(Optional ByVal userInteractionType As WinForms.Constants.UserInteractionType = WinForms.Constants.UserInteractionType.None, Optional ByVal gridName As String = Nothing)
      ' isModality is always True, so isValid ends up equal to Main_IsValid().
      Dim isModality As Boolean = True
      Dim isValid As Boolean
      ' A Static local in an instance method keeps its value per instance and per method between
      ' calls. It starts False, so the first call on a clean screen skips the modal block
      ' entirely.
      Static lastIsModal As Boolean

      With _cfg.Fields
        Dim isModal As Boolean = _cfg.DataBinder.IsDirty
        isValid = isModality And Main_IsValid()

        ' Worked case: the first edit sets IsDirty True, lastIsModal is False, so the block runs
        ' and locks the application. Later edits see True equal to True and skip it. Cancel sets
        ' IsDirty False, causing a second flip that unlocks everything.
        If isModal <> lastIsModal Then
          lastIsModal = isModal
          'Fields
          Dim activePermission, nonActivePermission As WinForms.Security.PermissionType
          ' Entering modal gives menus, other windows and the other tabs Inherit, and the job
          ' action buttons Inhibit. Leaving modal sets both values to Allow.
          App.MainForm.IsModal = isModal
          If isModal Then
            activePermission = WinForms.Security.PermissionType.Inherit
            nonActivePermission = WinForms.Security.PermissionType.Inhibit
          Else
            activePermission = WinForms.Security.PermissionType.Allow
            nonActivePermission = WinForms.Security.PermissionType.Allow
          End If
          App.MainForm.SetNonActiveWindows(activePermission, nonActivePermission)

          App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = activePermission
          App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = activePermission
          ' All tabs except Main receive the active permission, so while Main is dirty the user
          ' cannot switch away from it.
          SetScreenTabModalPermissionType("Main", activePermission)

          ' Action buttons that act on the stored job (complete, cancel, delete, copy, quote,
          ' folder, product) are inhibited while unsaved edits exist. The file-location selector
          ' is not in this list.
          .MarkAsCompleteButton.ControlPermissions.ModalPermissionType = nonActivePermission
          .CancelJobButton.ControlPermissions.ModalPermissionType = nonActivePermission
          .DeleteButton.ControlPermissions.ModalPermissionType = nonActivePermission
          .EditJob_CopyButton.ControlPermissions.ModalPermissionType = nonActivePermission
          .Main_EditQuoteButton.ControlPermissions.ModalPermissionType = nonActivePermission
          .Main_ExtViewFileFolderButton.ControlPermissions.ModalPermissionType = nonActivePermission
          .Main_ViewJobProductButton.ControlPermissions.ModalPermissionType = nonActivePermission

        End If

        'Buttons
        If isModal AndAlso isValid Then
          ' Save is allowed only when there is something to save and the required fields are
          ' filled. Example: dirty with no client selected leaves MainSaveButton inhibited.
          .MainSaveButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Allow
        Else
          .MainSaveButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Inhibit
        End If

        'Always last
        If (isModal) OrElse (.JobID Is Nothing) Then
          ' Cancel stays allowed for a new job (JobID Nothing) even when nothing is dirty, so a
          ' blank new screen can still be closed with it.
          .MainCancelButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Allow
        Else
          .MainCancelButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Inhibit
        End If
      End With
    End Sub

#Region "Screen Levels Permissions"
    ''' <summary>
    ''' JobItem version of the modal logic. Modality comes from either the main binder or the
    ''' JobItem grid being dirty, and validity from JobItemGrid_IsValid. On a modal flip, the
    ''' control the user did not touch (the grid or the additional notes box) gets the active
    ''' permission, chosen by userInteractionType.
    ''' </summary>
    Public Sub JobItem_RefreshControlPermissions(Optional ByVal userInteractionType As WinForms.Constants.UserInteractionType = WinForms.Constants.UserInteractionType.None, Optional ByVal gridName As String = Nothing)
      Dim isModality As Boolean = True
      Dim isValid As Boolean
      Static lastIsModal As Boolean

      With _cfg.Fields
        ' Or, not OrElse: both flags are read, and either one makes the tab modal.
        Dim isModal As Boolean = _cfg.DataBinder.IsDirty Or _cfg.Fields.JobItemGrid.IsDirty
        isValid = isModality And JobItemGrid_IsValid()

        If isModal <> lastIsModal Then
          lastIsModal = isModal
          'Fields
          Dim activePermission, nonActivePermission As WinForms.Security.PermissionType
          App.MainForm.IsModal = isModal
          If isModal Then
            activePermission = WinForms.Security.PermissionType.Inherit
            nonActivePermission = WinForms.Security.PermissionType.Inhibit
          Else
            activePermission = WinForms.Security.PermissionType.Allow
            nonActivePermission = WinForms.Security.PermissionType.Allow
          End If
          App.MainForm.SetNonActiveWindows(activePermission, nonActivePermission)

          App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = activePermission
          App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = activePermission
          ' Other tabs are locked while the JobItem tab is dirty, just as the Main tab locks them
          ' in its own method.
          SetScreenTabModalPermissionType("JobItem", activePermission)

          .MarkAsCompleteButton.ControlPermissions.ModalPermissionType = nonActivePermission
          .CancelJobButton.ControlPermissions.ModalPermissionType = nonActivePermission
          .DeleteButton.ControlPermissions.ModalPermissionType = nonActivePermission
          .EditJob_CopyButton.ControlPermissions.ModalPermissionType = nonActivePermission
          ' This branch only runs on a modal flip. A first grid change gives the notes box the
          ' active permission, and a first notes change gives it to the grid. On leaving modal, or
          ' on a CancelClick, both get it back.
          If userInteractionType = WinForms.Constants.UserInteractionType.GridChanged Then
            .AdditionalNotesTextBox.ControlPermissions.ModalPermissionType = activePermission
          ElseIf userInteractionType = WinForms.Constants.UserInteractionType.ValueChanged Then
            .JobItemGrid.ControlPermissions.ModalPermissionType = activePermission
          ElseIf userInteractionType = WinForms.Constants.UserInteractionType.CancelClick OrElse Not isModal Then
            .JobItemGrid.ControlPermissions.ModalPermissionType = activePermission
            .AdditionalNotesTextBox.ControlPermissions.ModalPermissionType = activePermission
          End If
        End If

        'Buttons
        If isModal AndAlso isValid Then
          ' Save needs pending changes and every non-deleted row valid. For example, one row with
          ' no ItemTypeID keeps JobItemSaveButton inhibited.
          .JobItemSaveButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Allow
        Else
          .JobItemSaveButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Inhibit
        End If

        'Always last
        If (isModal) OrElse (.JobID Is Nothing) Then
          ' As on Main, cancel remains allowed for a job with no JobID even when the tab is clean.
          .JobItemCancelButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Allow
        Else
          .JobItemCancelButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Inhibit
        End If
        ' The grid's permission is applied on every call. This also applies the
        ' StatePermissionType set by RefreshState_JobItemGrid.
        .JobItemGrid.ApplyPermissionType()
      End With
    End Sub
    ''' <summary>
    ''' JobOption version of the modal logic. It has no notes box, so only the shared menus, tabs
    ''' and action buttons change on a flip, and validity comes from JobOptionGrid_IsValid.
    ''' </summary>
    Public Sub JobOption_RefreshControlPermissions(Optional ByVal userInteractionType As WinForms.Constants.UserInteractionType = WinForms.Constants.UserInteractionType.None, Optional ByVal gridName As String = Nothing)
      Dim isModality As Boolean = True
      Dim isValid As Boolean
      Static lastIsModal As Boolean

      With _cfg.Fields
        ' Either the main binder or the option grid being dirty makes the JobOption tab modal.
        Dim isModal As Boolean = _cfg.DataBinder.IsDirty Or _cfg.Fields.JobOptionGrid.IsDirty
        isValid = isModality And JobOptionGrid_IsValid()

        If isModal <> lastIsModal Then
          lastIsModal = isModal
          'Fields
          Dim activePermission, nonActivePermission As WinForms.Security.PermissionType
          App.MainForm.IsModal = isModal
          If isModal Then
            activePermission = WinForms.Security.PermissionType.Inherit
            nonActivePermission = WinForms.Security.PermissionType.Inhibit
          Else
            activePermission = WinForms.Security.PermissionType.Allow
            nonActivePermission = WinForms.Security.PermissionType.Allow
          End If
          App.MainForm.SetNonActiveWindows(activePermission, nonActivePermission)

          App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = activePermission
          App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = activePermission
          SetScreenTabModalPermissionType("JobOption", activePermission)

          .MarkAsCompleteButton.ControlPermissions.ModalPermissionType = nonActivePermission
          .CancelJobButton.ControlPermissions.ModalPermissionType = nonActivePermission
          .DeleteButton.ControlPermissions.ModalPermissionType = nonActivePermission
          .EditJob_CopyButton.ControlPermissions.ModalPermissionType = nonActivePermission
        End If

        'Buttons
        If isModal AndAlso isValid Then
          ' Save needs pending changes and valid rows. A row with a negative price keeps it
          ' inhibited.
          .JobOptionSaveButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Allow
        Else
          .JobOptionSaveButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Inhibit
        End If

        'Always last
        If (isModal) OrElse (.JobID Is Nothing) Then
          .JobOptionCancelButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Allow
        Else
          .JobOptionCancelButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Inhibit
        End If
        ' The grid's permission is applied on every call, picking up the StatePermissionType set
        ' by RefreshState_JobOptionGrid.
        .JobOptionGrid.ApplyPermissionType()
      End With
    End Sub

    ''' <summary>
    ''' Sets the modal permission on every screen tab except the one named. Names are compared as
    ''' literal strings, so a name that matches none of the four sets the permission on all of them.
    ''' </summary>
    Friend Sub SetScreenTabModalPermissionType(ByVal excludeScreenTab As String, ByVal permissionType As WinForms.Security.PermissionType)
      With _cfg.Fields
        If excludeScreenTab <> "Main" Then .MainTab.ControlPermissions.ModalPermissionType = permissionType
        If excludeScreenTab <> "JobItem" Then .JobItemTab.ControlPermissions.ModalPermissionType = permissionType
        If excludeScreenTab <> "JobOption" Then .JobOptionTab.ControlPermissions.ModalPermissionType = permissionType
        If excludeScreenTab <> "JobCard" Then .JobCardTab.ControlPermissions.ModalPermissionType = permissionType
      End With
    End Sub

#End Region

#End Region

#Region "Check If Fields Are Valid"
    ''' <summary>
    ''' Main validity needs only a selected client and a selected job-by value. No other field is
    ''' checked, so an empty date or price does not block saving.
    ''' </summary>
    Public Function Main_IsValid() As Boolean
      With _cfg.Fields
        If Not .ClientIDComboBox.SelectedValue.HasValue Then Return False
        If Not .JobByUIDComboBox.SelectedValue.HasValue Then Return False

        Return True
      End With
    End Function

    ''' <summary>
    ''' True when no row is marked invalid. An inhibited grid, or one with no data, counts as valid,
    ''' so a locked grid cannot block the save button.
    ''' </summary>
    Public Function JobItemGrid_IsValid() As Boolean
      With _cfg.Fields
        If .JobItemGrid.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Inhibit OrElse .JobItemGrid.Data Is Nothing Then Return True
        ' The filter reads the ISVALID column that GridChanged writes, instead of revalidating
        ' every row.
        Dim invalidRows = From row In .JobItemGrid.Data Where Not row.Field(Of Boolean?)(Fields.JobItemGrid_Columns.COLUMN_ISVALID.ColumnName) Select row

        ' When no stored row is marked invalid but the grid is dirty and its current row is new,
        ' the answer comes from validating that current row directly.
        If Not invalidRows.Any AndAlso .JobItemGrid.IsDirty AndAlso .JobItemGrid.IsCurrentRowNew Then
          Return JobItemGrid_RowIsValid(.JobItemGrid.CurrentRow(True))
        End If
        Return Not invalidRows.Any()
      End With
    End Function

    ''' <summary>
    ''' Rows flagged for deletion are always valid, so a pending delete never blocks a save.
    ''' Otherwise the only rule is a non-Nothing ItemTypeID. Example: an undeleted row with no item
    ''' type returns False.
    ''' </summary>
    Public Function JobItemGrid_RowIsValid(ByVal row As WinForms.Controls.Grids.GridRow) As Boolean
      With _cfg.Fields
        ' CBool on a Nothing flag gives False, so a new row with no ISDELETED value goes on to the
        ' item-type check.
        If CBool(row.ValidationValue(Fields.JobItemGrid_Columns.COLUMN_ISDELETED)) Then Return True
        If row.ValidationValue(Fields.JobItemGrid_Columns.ItemTypeID) Is Nothing Then Return False

        Return True
      End With
    End Function

    ''' <summary>
    ''' Same structure as the JobItem check, using the JobOption grid and its ISVALID column.
    ''' </summary>
    Public Function JobOptionGrid_IsValid() As Boolean
      With _cfg.Fields
        If .JobOptionGrid.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Inhibit OrElse .JobOptionGrid.Data Is Nothing Then Return True
        Dim invalidRows = From row In .JobOptionGrid.Data Where Not row.Field(Of Boolean?)(Fields.JobOptionGrid_Columns.COLUMN_ISVALID.ColumnName) Select row

        If Not invalidRows.Any AndAlso .JobOptionGrid.IsDirty AndAlso .JobOptionGrid.IsCurrentRowNew Then
          Return JobOptionGrid_RowIsValid(.JobOptionGrid.CurrentRow(True))
        End If
        Return Not invalidRows.Any()
      End With
    End Function

    ''' <summary>
    ''' Deleted rows pass. Otherwise the price must be present and not negative. Example: 0 is
    ''' valid, -5 is not, and an empty price is not.
    ''' </summary>
    Public Function JobOptionGrid_RowIsValid(ByVal row As WinForms.Controls.Grids.GridRow) As Boolean
      With _cfg.Fields
        If CBool(row.ValidationValue(Fields.JobOptionGrid_Columns.COLUMN_ISDELETED)) Then Return True
        If row.ValidationValue(Fields.JobOptionGrid_Columns.PriceExcVAT) Is Nothing Then Return False
        If row.ValidationValue(Fields.JobOptionGrid_Columns.PriceExcVAT) < 0 Then Return False

        Return True
      End With
    End Function
#End Region

#Region "States"
    ''' <summary>
    ''' Captures the job's status as one State value. It is built from six expressions passed in
    ''' order: JobID missing, JobID present, file location missing, QuoteID missing, and ExactMatch
    ''' of IsCancelled and IsComplete against True. RefreshState and the grid refreshes read their
    ''' rules from this value.
    ''' </summary>
    Protected Function GetState() As State
      With _cfg.Fields
        Dim s As State = New State(.JobID Is Nothing, _
                                  .JobID IsNot Nothing, _
                                  .FileLocationTextBox.Value Is Nothing, _
                                  .QuoteID Is Nothing, _
                                  Common.Helpers.GeneralHelpers.ExactMatch(.IsCancelled, True), _
                                  Common.Helpers.GeneralHelpers.ExactMatch(.IsComplete, True))

        Return s
      End With
    End Function
    ''' <summary>
    ''' Recomputes every status-driven permission on the Main tab, the tabs and the action buttons.
    ''' Every StatePermissionType is reset first, then rules from the current State set Inherit or
    ''' Inhibit, then everything is applied. Skipping the reset would let a permission from the old
    ''' status survive a status change.
    ''' </summary>
    Public Sub RefreshState()
      Try
        With _cfg.Fields
          Dim s As State = GetState()

          '3. Inherit Control Permission Interface
          'Tab
          .MainTab.ControlPermissions.ResetState()
          .JobItemTab.ControlPermissions.ResetState()
          .JobOptionTab.ControlPermissions.ResetState()
          .JobCardTab.ControlPermissions.ResetState()


          ' For the selected tab, its save button's state is reset as well; save buttons on tabs
          ' that are not selected are left as they were.
          If .Tabs.SelectedTab = .JobItemTab.Name Then .JobItemTab.ControlPermissions.ResetState()
          If .Tabs.SelectedTab = .JobItemTab.Name Then .JobItemSaveButton.ControlPermissions.ResetState()
          If .Tabs.SelectedTab = .JobOptionTab.Name Then .JobOptionTab.ControlPermissions.ResetState()
          If .Tabs.SelectedTab = .JobOptionTab.Name Then .JobOptionSaveButton.ControlPermissions.ResetState()
          If .Tabs.SelectedTab = .JobCardTab.Name Then .JobCardTab.ControlPermissions.ResetState()


          .BuildTypeIDComboBox.ControlPermissions.ResetState()
          .CabTypeIDComboBox.ControlPermissions.ResetState()
          .ChassisColourTextBox.ControlPermissions.ResetState()
          .ChassisNoTextBox.ControlPermissions.ResetState()
          .ClientIDComboBox.ControlPermissions.ResetState()
          .GVWTextBox.ControlPermissions.ResetState()
          .HeightDimensionTypeIDComboBox.ControlPermissions.ResetState()
          .IsNextJobBatchCheckBox.ControlPermissions.ResetState()
          .IsReadyToPurchaseCheckBox.ControlPermissions.ResetState()
          .IsVehicleOnSiteCheckBox.ControlPermissions.ResetState()
          .JobByUIDComboBox.ControlPermissions.ResetState()
          .JobPriceTextBox.ControlPermissions.ResetState()
          .LengthDimensionTypeIDComboBox.ControlPermissions.ResetState()
          .ManufacturerIDComboBox.ControlPermissions.ResetState()
          .NoOfAxlesTextBox.ControlPermissions.ResetState()

          .PORefTextBox.ControlPermissions.ResetState()
          .ProductionYearTextBox.ControlPermissions.ResetState()
          .StartDateDatePicker.ControlPermissions.ResetState()
          .TargetCompletionDateDatePicker.ControlPermissions.ResetState()
          .VehicleHeightTextBox.ControlPermissions.ResetState()
          .VehicleLengthTextBox.ControlPermissions.ResetState()
          .VehicleWidthTextBox.ControlPermissions.ResetState()
          .WidthDimensionTypeIDComboBox.ControlPermissions.ResetState()

          .ClientContactIDComboBox.ControlPermissions.ResetState()
          .VehicleModelIDComboBox.ControlPermissions.ResetState()
          .AdditionalNotesTextBox.ControlPermissions.ResetState()
          .MarkAsCompleteButton.ControlPermissions.ResetState()
          .CancelJobButton.ControlPermissions.ResetState()
          .DeleteButton.ControlPermissions.ResetState()
          .EditJob_CopyButton.ControlPermissions.ResetState()
          .Main_EditQuoteButton.ControlPermissions.ResetState()
          .Main_FileLocationSelectorButton.ControlPermissions.ResetState()
          .Main_ExtViewFileFolderButton.ControlPermissions.ResetState()
          .Main_ViewJobProductButton.ControlPermissions.ResetState()

          ' Field rules: a cancelled or a completed job sets each editable field to Inherit, with
          ' the two flags handled independently.
          If s.IsCancelled Then .BuildTypeIDComboBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Inherit
          If s.IsComplete Then .BuildTypeIDComboBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Inherit

          If s.IsCancelled Then .CabTypeIDComboBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Inherit
          If s.IsComplete Then .CabTypeIDComboBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Inherit

          If s.IsCancelled Then .ChassisColourTextBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Inherit
          If s.IsComplete Then .ChassisColourTextBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Inherit

          If s.IsCancelled Then .ChassisNoTextBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Inherit
          If s.IsComplete Then .ChassisNoTextBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Inherit

          If s.IsCancelled Then .ClientContactIDComboBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Inherit
          If s.IsComplete Then .ClientContactIDComboBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Inherit


          ' ClientIDComboBox follows a different rule: it is set to Inherit as soon as the job
          ' exists (s.Edit), whatever its status.
          If s.Edit Then .ClientIDComboBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Inherit

          If s.IsCancelled Then .GVWTextBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Inherit
          If s.IsComplete Then .GVWTextBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Inherit

          If s.IsCancelled Then .HeightDimensionTypeIDComboBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Inherit
          If s.IsComplete Then .HeightDimensionTypeIDComboBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Inherit

          If s.IsCancelled Then .IsNextJobBatchCheckBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Inherit
          If s.IsComplete Then .IsNextJobBatchCheckBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Inherit

          If s.IsCancelled Then .IsReadyToPurchaseCheckBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Inherit
          If s.IsComplete Then .IsReadyToPurchaseCheckBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Inherit

          If s.IsCancelled Then .IsVehicleOnSiteCheckBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Inherit
          If s.IsComplete Then .IsVehicleOnSiteCheckBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Inherit

          If s.IsCancelled Then .JobByUIDComboBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Inherit
          If s.IsComplete Then .JobByUIDComboBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Inherit

          If s.IsCancelled Then .JobPriceTextBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Inherit
          If s.IsComplete Then .JobPriceTextBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Inherit

          If s.IsCancelled Then .LengthDimensionTypeIDComboBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Inherit
          If s.IsComplete Then .LengthDimensionTypeIDComboBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Inherit

          If s.IsCancelled Then .ManufacturerIDComboBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Inherit
          If s.IsComplete Then .ManufacturerIDComboBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Inherit

          If s.IsCancelled Then .NoOfAxlesTextBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Inherit
          If s.IsComplete Then .NoOfAxlesTextBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Inherit

          If s.IsCancelled Then .PORefTextBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Inherit
          If s.IsComplete Then .PORefTextBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Inherit

          If s.IsCancelled Then .ProductionYearTextBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Inherit
          If s.IsComplete Then .ProductionYearTextBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Inherit

          If s.IsCancelled Then .StartDateDatePicker.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Inherit
          If s.IsComplete Then .StartDateDatePicker.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Inherit

          If s.IsCancelled Then .TargetCompletionDateDatePicker.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Inherit
          If s.IsComplete Then .TargetCompletionDateDatePicker.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Inherit

          If s.IsCancelled Then .VehicleHeightTextBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Inherit
          If s.IsComplete Then .VehicleHeightTextBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Inherit

          If s.IsCancelled Then .VehicleLengthTextBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Inherit
          If s.IsComplete Then .VehicleLengthTextBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Inherit

          If s.IsCancelled Then .VehicleModelIDComboBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Inherit
          If s.IsComplete Then .VehicleModelIDComboBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Inherit

          If s.IsCancelled Then .VehicleWidthTextBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Inherit
          If s.IsComplete Then .VehicleWidthTextBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Inherit

          If s.IsCancelled Then .WidthDimensionTypeIDComboBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Inherit
          If s.IsComplete Then .WidthDimensionTypeIDComboBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Inherit

          If s.IsCancelled Then .AdditionalNotesTextBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Inherit
          If s.IsComplete Then .AdditionalNotesTextBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Inherit

          ' A new job cannot use the JobItem tab. The tab is inhibited, the default tab is
          ' selected if JobItem was showing, and the save button is inhibited only if the tab is
          ' still selected after that switch.
          If s.Add Then
            .JobItemTab.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Inhibit
            If .Tabs.SelectedTab = .JobItemTab.Name Then .Tabs.SelectDefaultTab(False)
            If .Tabs.SelectedTab = .JobItemTab.Name Then .JobItemSaveButton.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Inhibit
          End If
          ' Same handling for the JobOption tab on a new job.
          If s.Add Then
            .JobOptionTab.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Inhibit
            If .Tabs.SelectedTab = .JobOptionTab.Name Then .Tabs.SelectDefaultTab(False)
            If .Tabs.SelectedTab = .JobOptionTab.Name Then .JobOptionSaveButton.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Inhibit
          End If
          ' The JobCard tab is likewise unavailable until the job exists.
          If s.Add Then
            .JobCardTab.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Inhibit
            If .Tabs.SelectedTab = .JobCardTab.Name Then .Tabs.SelectDefaultTab(False)
          End If

          ' Mark-as-complete is inhibited for new and cancelled jobs but not for complete ones, so
          ' a completed job can still be un-marked with it.
          If s.Add Then .MarkAsCompleteButton.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Inhibit
          If s.IsCancelled Then .MarkAsCompleteButton.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Inhibit
          ' Cancel job, delete and copy are inhibited only while the job is new.
          If s.Add Then .CancelJobButton.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Inhibit
          If s.Add Then .DeleteButton.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Inhibit
          If s.Add Then .EditJob_CopyButton.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Inhibit

          ' Edit quote needs both a saved job and a QuoteID; either rule alone inhibits it.
          If s.Add Then .Main_EditQuoteButton.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Inhibit
          If s.HasNoQuoteID Then .Main_EditQuoteButton.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Inhibit
          ' The file-location selector is inhibited for new, cancelled and complete jobs. Viewing
          ' the folder is inhibited only when the job is new or has no file location.
          If s.Add Then .Main_FileLocationSelectorButton.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Inhibit
          If s.IsCancelled Then .Main_FileLocationSelectorButton.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Inhibit
          If s.IsComplete Then .Main_FileLocationSelectorButton.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Inhibit
          If s.Add Then .Main_ExtViewFileFolderButton.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Inhibit
          If s.HasNoFileLocation Then .Main_ExtViewFileFolderButton.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Inhibit
          If s.Add Then .Main_ViewJobProductButton.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Inhibit


          '4. Implement
          .BuildTypeIDComboBox.ControlPermissions.ApplyPermissionType()
          .CabTypeIDComboBox.ControlPermissions.ApplyPermissionType()
          .ChassisColourTextBox.ControlPermissions.ApplyPermissionType()
          .ChassisNoTextBox.ControlPermissions.ApplyPermissionType()
          .ClientIDComboBox.ControlPermissions.ApplyPermissionType()
          .GVWTextBox.ControlPermissions.ApplyPermissionType()
          .HeightDimensionTypeIDComboBox.ControlPermissions.ApplyPermissionType()
          .IsNextJobBatchCheckBox.ControlPermissions.ApplyPermissionType()
          .IsReadyToPurchaseCheckBox.ControlPermissions.ApplyPermissionType()
          .IsVehicleOnSiteCheckBox.ControlPermissions.ApplyPermissionType()
          .JobByUIDComboBox.ControlPermissions.ApplyPermissionType()
          .JobPriceTextBox.ControlPermissions.ApplyPermissionType()
          .LengthDimensionTypeIDComboBox.ControlPermissions.ApplyPermissionType()
          .ManufacturerIDComboBox.ControlPermissions.ApplyPermissionType()
          .NoOfAxlesTextBox.ControlPermissions.ApplyPermissionType()

          .PORefTextBox.ControlPermissions.ApplyPermissionType()
          .ProductionYearTextBox.ControlPermissions.ApplyPermissionType()
          .StartDateDatePicker.ControlPermissions.ApplyPermissionType()
          .TargetCompletionDateDatePicker.ControlPermissions.ApplyPermissionType()
          .VehicleHeightTextBox.ControlPermissions.ApplyPermissionType()
          .VehicleLengthTextBox.ControlPermissions.ApplyPermissionType()
          .VehicleWidthTextBox.ControlPermissions.ApplyPermissionType()
          .WidthDimensionTypeIDComboBox.ControlPermissions.ApplyPermissionType()

          .ClientContactIDComboBox.ControlPermissions.ApplyPermissionType()
          .VehicleModelIDComboBox.ControlPermissions.ApplyPermissionType()
          .AdditionalNotesTextBox.ControlPermissions.ApplyPermissionType()
          .MarkAsCompleteButton.ControlPermissions.ApplyPermissionType()
          .CancelJobButton.ControlPermissions.ApplyPermissionType()
          .DeleteButton.ControlPermissions.ApplyPermissionType()
          .EditJob_CopyButton.ControlPermissions.ApplyPermissionType()
          .Main_EditQuoteButton.ControlPermissions.ApplyPermissionType()
          .Main_FileLocationSelectorButton.ControlPermissions.ApplyPermissionType()
          .Main_ExtViewFileFolderButton.ControlPermissions.ApplyPermissionType()
          .Main_ViewJobProductButton.ControlPermissions.ApplyPermissionType()

          'Tab
          .MainTab.ControlPermissions.ApplyPermissionType()
          .JobItemTab.ControlPermissions.ApplyPermissionType()
          .JobOptionTab.ControlPermissions.ApplyPermissionType()
          .JobCardTab.ControlPermissions.ApplyPermissionType()


          If .Tabs.SelectedTab = .JobItemTab.Name Then .JobItemTab.ControlPermissions.ApplyPermissionType()
          If .Tabs.SelectedTab = .JobItemTab.Name Then .JobItemSaveButton.ControlPermissions.ApplyPermissionType()
          If .Tabs.SelectedTab = .JobOptionTab.Name Then .JobOptionTab.ControlPermissions.ApplyPermissionType()
          If .Tabs.SelectedTab = .JobOptionTab.Name Then .JobOptionSaveButton.ControlPermissions.ApplyPermissionType()
          If .Tabs.SelectedTab = .JobCardTab.Name Then .JobCardTab.ControlPermissions.ApplyPermissionType()
        End With
      Catch ex As Common.Structures.ScreenDataException
        ' Any failure during the refresh marks the screen for abort-and-close instead of leaving
        ' some controls half-updated.
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception
        _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)

      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Job\Job.Details\BusinessLogic.vb", "RefreshState")
        End If

      End Try
    End Sub
#End Region

#Region "Save Button Handlers"
    ''' <summary>
    ''' Saves the Main tab in this order: permission guard, pre-save validation, save, post-save
    ''' totals, then a full refresh. The guard matters because Alt+S and other callers can invoke
    ''' this handler directly.
    ''' </summary>
    Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As EventArgs)
      Dim result As Boolean = True
      Dim Success As Boolean = True
      Dim IsPartialSuccess As Boolean = False

      'ESSENTIAL AS SOME VALDN IS PERFORMED DURING REFRESH
      With _cfg.Fields
        ' MainSaveButton is Allow only while the screen is dirty and Main_IsValid holds, so a
        ' clean or invalid screen never reaches the binder.
        If .MainSaveButton.ControlPermissions.CurrentPermissionType <> WinForms.Security.PermissionType.Allow Then Return

        'Validate Main into Dictionary in Synch DAL
        If Not _cfg.DataBinder.Main_PreSave() Then Return

        ' Main_PreSave has already returned True at this point; a False from Main_Save skips both
        ' the post-save step and the refresh.
        result = _cfg.DataBinder.Main_Save()
        If result Then IsPartialSuccess = True

        ' Success keeps its initial True in this method, so after a successful save the refresh
        ' always follows. A failure in Main_PostSave shows its message, but its return value is
        ' not read.
        If IsPartialSuccess Then _cfg.BusinessLogic.Main_PostSave()
        If result And Success Then _cfg.Refresh()
      End With
    End Sub

    ''' <summary>
    ''' Saves in two stages. The main record is saved first, and the JobItem grid is saved only if
    ''' that succeeded. After that, either the whole screen is refreshed or only the grid is
    ''' reloaded to show row errors.
    ''' </summary>
    Public Sub JobItemSaveButton_Click(ByVal sender As Object, ByVal e As EventArgs)
      Dim result As Boolean = True
      Dim Success As Boolean = True
      Dim IsPartialSuccess As Boolean = False

      'ESSENTIAL AS SOME VALDN IS PERFORMED DURING REFRESH
      With _cfg.Fields
        If .JobItemSaveButton.ControlPermissions.CurrentPermissionType <> WinForms.Security.PermissionType.Allow Then Return

        'Validate JobItem into Dictionary in Synch DAL
        If Not _cfg.DataBinder.JobItem_PreSave() Then Return

        ' If the main save fails, result is False and nothing below runs, so the grid keeps its
        ' unsaved edits.
        result = _cfg.DataBinder.JobItem_Save()
        If result Then IsPartialSuccess = True

        If result Then
          If Success Then
            Success = _cfg.DataBinder.JobItemGrid_Save()
          End If
          If .JobItemGrid.IsPartialSuccess Then IsPartialSuccess = True
          If .JobItemGrid.HasError Then
            ' The message counts the failed rows. For example, an ErrorCount of 2 gives "2
            ' record(s) could not be saved. ..." and the user is pointed to the red icons read by
            ' JobItemGrid_RowClick.
            .JobItemGrid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .JobItemGrid.ErrorCount)
          Else
            .JobItemGrid.SaveErrorMessage = Nothing
          End If
        End If

        If result And Success Then
          'All succeed
          'Refresh main and grid
          _cfg.Refresh()
        ElseIf result Then
          'For now cant partial succeed.. all or nothing
          _cfg.DataBinder.Refresh_JobItemGrid()
          ' On a grid failure only the grid is reloaded, not the whole screen, and the stored
          ' message is shown when the grid reports errors.
          If .JobItemGrid.HasError Then MessageBoxHelper.ShowOK(.JobItemGrid.SaveErrorMessage, False)
        End If
      End With
    End Sub

    ''' <summary>
    ''' Saves only the JobOption grid; no main-record save runs first. result keeps its initial
    ''' True, so the ElseIf branch applies whenever the grid save fails.
    ''' </summary>
    Public Sub JobOptionSaveButton_Click(ByVal sender As Object, ByVal e As EventArgs)
      Dim result As Boolean = True
      Dim Success As Boolean = True
      Dim IsPartialSuccess As Boolean = False

      'ESSENTIAL AS SOME VALDN IS PERFORMED DURING REFRESH
      With _cfg.Fields
        If .JobOptionSaveButton.ControlPermissions.CurrentPermissionType <> WinForms.Security.PermissionType.Allow Then Return

        If result Then
          If Success Then
            Success = _cfg.DataBinder.JobOptionGrid_Save()
          End If
          If .JobOptionGrid.IsPartialSuccess Then IsPartialSuccess = True
          If .JobOptionGrid.HasError Then
            ' The error text uses the same format as the item grid, with the option grid's
            ' ErrorCount.
            .JobOptionGrid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .JobOptionGrid.ErrorCount)
          Else
            .JobOptionGrid.SaveErrorMessage = Nothing
          End If
        End If

        If result And Success Then
          'All succeed
          'Refresh main and grid
          _cfg.Refresh()
        ElseIf result Then
          'For now cant partial succeed.. all or nothing
          _cfg.DataBinder.Refresh_JobOptionGrid()
          ' As for items, a failed option save reloads only the grid and then shows the row-error
          ' summary.
          If .JobOptionGrid.HasError Then MessageBoxHelper.ShowOK(.JobOptionGrid.SaveErrorMessage, False)
        End If
      End With
    End Sub

#End Region

#Region "Cancel Button Handlers"
    ''' <summary>
    ''' For a new job, Cancel discards the screen. IsDirty is cleared first so the CancelClick
    ''' refresh sees a clean state, flips out of modal mode and releases other windows before the
    ''' screen closes. For an existing job, Cancel reloads it through _cfg.Refresh().
    ''' </summary>
    Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As EventArgs)
      With _cfg.Fields
        If Not .JobID.HasValue Then
          _cfg.DataBinder.IsDirty = False
          Main_RefreshControlPermissions(WinForms.Constants.UserInteractionType.CancelClick)
          App.MainForm.CloseScreen(_cfg)
        Else
          _cfg.Refresh()
        End If
      End With
    End Sub
#End Region

#Region "Delete Button Handlers"
    ''' <summary>
    ''' Deletes only after a Yes answer, and closes the screen only when DataBinder.Delete reports
    ''' success. A failed delete leaves the screen open.
    ''' </summary>
    Public Sub DeleteButton_Click(ByVal sender As Object, ByVal e As EventArgs)
      With _cfg.Fields
        Dim result As DialogResult = MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?", False)
        If result = DialogResult.Yes Then
          Dim success As Boolean = False
          success = _cfg.DataBinder.Delete()
          If success Then
            App.MainForm.CloseScreen(_cfg)
          End If
        End If
      End With
    End Sub

#End Region

    ''' <summary>
    ''' The Nothing check on the current row comes first, so an empty grid or one with no current
    ''' row is left alone.
    ''' </summary>
    Friend Sub JobItemGrid_Leave(sender As Object, e As EventArgs)
      With _cfg.Fields
        ' When focus leaves the grid, an invalid unsaved new current row is dropped so it cannot
        ' hold back the save.
        If .JobItemGrid.CurrentRow(False) IsNot Nothing _
          AndAlso .JobItemGrid.CurrentRow(False).IsNewRow AndAlso Not JobItemGrid_RowIsValid(.JobItemGrid.CurrentRow(True)) Then .JobItemGrid.DeleteCurrentRow()
      End With
    End Sub
    ''' <summary>
    ''' Same drop rule for options. Example: a new row left with a negative or missing price is
    ''' removed when focus leaves the grid.
    ''' </summary>
    Friend Sub JobOptionGrid_Leave(sender As Object, e As EventArgs)
      With _cfg.Fields
        If .JobOptionGrid.CurrentRow(False) IsNot Nothing _
          AndAlso .JobOptionGrid.CurrentRow(False).IsNewRow AndAlso Not JobOptionGrid_RowIsValid(.JobOptionGrid.CurrentRow(True)) Then .JobOptionGrid.DeleteCurrentRow()
      End With
    End Sub

    ''' <summary>
    ''' Colours the job status box. It starts from a cleared foreground and the background for the
    ''' fixed index 12. For a saved job with loaded data and a TRAFFICLIGHTID, both colours are then
    ''' taken from that ID.
    ''' </summary>
    Friend Sub ApplyTrafficLight()
      With _cfg.Fields
        .JobStatusNameTextBox.ForeColor = Nothing
        .JobStatusNameTextBox.ReadOnlyBackColor = Common.Helpers.TrafficLightHelper.TrafficLightBGColour(12)
        If .JobID IsNot Nothing Then
          ' Both conditions must hold; a saved job with no loaded data, or with no traffic-light
          ' ID, keeps the default colours.
          If Common.Helpers.GeneralHelpers.IsNotEmpty(SCREENDATA.CacheItem.Data) AndAlso SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.Job.Fields.TRAFFICLIGHTID, True).HasValue Then
            .JobStatusNameTextBox.ForeColor = Common.Helpers.TrafficLightHelper.TrafficLightFGColour(SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.Job.Fields.TRAFFICLIGHTID, True).Value)
            .JobStatusNameTextBox.ReadOnlyBackColor = Common.Helpers.TrafficLightHelper.TrafficLightBGColour(SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.Job.Fields.TRAFFICLIGHTID, True).Value)
          End If
        End If
        ' Permissions are reapplied after the colours change.
        .JobStatusNameTextBox.ControlPermissions.ApplyPermissionType()
      End With
    End Sub

    ''' <summary>
    ''' Puts row counts into the JobItem and JobOption tab captions for a saved job. For example, a
    ''' JOBITEMCOUNT of 3 gives "Job Items (3)". A Nothing count concatenates as an empty string,
    ''' giving "Job Items ()". A new job shows the plain names.
    ''' </summary>
    Friend Sub ApplyTabCount()
      With _cfg.Fields
        If .JobID IsNot Nothing Then
          .Tabs.SetCaption("JobItem", "Job Items (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.Job.Fields.JOBITEMCOUNT, True) & ")")
          .Tabs.SetCaption("JobOption", "Job Options (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.Job.Fields.JOBOPTIONCOUNT, True) & ")")
        Else
          .Tabs.SetCaption("JobItem", "Job Items")
          .Tabs.SetCaption("JobOption", "Job Options")
        End If
      End With
    End Sub

    ''' <summary>
    ''' Confirms with the user, runs Job_Cancel and then Job_CalcTotals, shows each failure, and
    ''' refreshes. Answering No exits before any call, and the function then returns its default of
    ''' False.
    ''' </summary>
    Friend Function CancelJob() As Boolean
      With _cfg.Fields
        Dim message As String = "Are you sure you want to cancel this Job?"
        ' The message is a fixed non-empty literal, so the confirmation is always shown.
        If Not String.IsNullOrEmpty(message) Then
          If MessageBoxHelper.ShowYesNo(message, False) = DialogResult.No Then
            Exit Function
          End If
        End If

        Dim pr As Common.DAL.Framework.ProcResult
        Dim Success As Boolean = True

        ' Validation failures are shown without being logged; other failures are logged under
        ' "CancelJob" and shown as well.
        pr = Common.Helpers.RENNONOR.DataLayer.Job_Cancel.Execute(.JobID)
        If Not pr.Success Then
          Success = False
          If pr.IsNotValidation Then MainForm.LogScreenProcResultError(pr, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Job\Job.Details\BusinessLogic.vb", "CancelJob")
          MessageBoxHelper.ShowOK(pr.UserErrorMessage, False)
        End If

        ' Totals are recalculated even when the cancel call failed; either failure makes the
        ' function return False.
        pr = Common.Helpers.RENNONOR.DataLayer.Job_CalcTotals.Execute(.JobID)
        If Not pr.Success Then
          Success = False
          If pr.IsNotValidation Then MainForm.LogScreenProcResultError(pr, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Job\Job.Details\BusinessLogic.vb", "CancelJob")
          MessageBoxHelper.ShowOK(pr.UserErrorMessage, False)
        End If

        ' Refresh runs whatever the outcome, so status-driven permissions such as the
        ' mark-as-complete inhibit for cancelled jobs take effect at once.
        _cfg.Refresh()

        Return Success
      End With
    End Function

    ''' <summary>
    ''' Runs after a successful Main save to recalculate the job's totals. A Nothing JobID shows a
    ''' message and returns False without calling the data layer.
    ''' </summary>
    Friend Function Main_PostSave() As Boolean
      With _cfg.Fields
        If .JobID Is Nothing Then MessageBoxHelper.ShowOK("Post Save Field JobID is NULL", False) : Return False
        Dim Success As Boolean = True
        Dim pr As Common.DAL.Framework.ProcResult

        ' Only non-validation failures are logged; every failure shows its user message.
        pr = Common.Helpers.RENNONOR.DataLayer.Job_CalcTotals.Execute(.JobID)
        If Not pr.Success Then
          Success = False
          If pr.IsNotValidation Then MainForm.LogScreenProcResultError(pr, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Job\Job.Details\BusinessLogic.vb", "Main_PostSave")
          MessageBoxHelper.ShowOK(pr.UserErrorMessage, False)
        End If

        Return Success
      End With
    End Function

    ''' <summary>
    ''' Toggles completion. The prompt depends on IsComplete: True asks whether to "un-mark this Job
    ''' as complete", while False or Nothing asks whether to "mark" it. Yes runs the matching
    ''' procedure, then Job_CalcTotals, then a refresh. No exits and returns False.
    ''' </summary>
    Friend Function MarkAsComplete() As Boolean
      With _cfg.Fields
        Dim message As String = String.Format("Are you sure you want to {0}mark this Job as complete?", If(.IsComplete.GetValueOrDefault(), "un-", ""))
        If Not String.IsNullOrEmpty(message) Then
          If MessageBoxHelper.ShowYesNo(message, False) = DialogResult.No Then
            Exit Function
          End If
        End If

        Dim pr As Common.DAL.Framework.ProcResult
        Dim Success As Boolean = True


        ' The field flags select the procedure: IsNotComplete calls Job_MarkAsComplete and
        ' IsComplete calls Job_UnMarkAsComplete.
        If .IsNotComplete Then
          pr = Common.Helpers.RENNONOR.DataLayer.Job_MarkAsComplete.Execute(.JobID)
          If Not pr.Success Then
            Success = False
            If pr.IsNotValidation Then MainForm.LogScreenProcResultError(pr, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Job\Job.Details\BusinessLogic.vb", "MarkAsComplete")
            MessageBoxHelper.ShowOK(pr.UserErrorMessage, False)
          End If
        End If

        If .IsComplete Then
          pr = Common.Helpers.RENNONOR.DataLayer.Job_UnMarkAsComplete.Execute(.JobID)
          If Not pr.Success Then
            Success = False
            If pr.IsNotValidation Then MainForm.LogScreenProcResultError(pr, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Job\Job.Details\BusinessLogic.vb", "MarkAsComplete")
            MessageBoxHelper.ShowOK(pr.UserErrorMessage, False)
          End If
        End If
        ' Totals are recalculated after either procedure, and also when it failed; any failure
        ' makes the result False.
        pr = Common.Helpers.RENNONOR.DataLayer.Job_CalcTotals.Execute(.JobID)

        If Not pr.Success Then
          Success = False
          If pr.IsNotValidation Then MainForm.LogScreenProcResultError(pr, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Job\Job.Details\BusinessLogic.vb", "MarkAsComplete")
          MessageBoxHelper.ShowOK(pr.UserErrorMessage, False)
        End If

        ' The refresh reloads the job, so the new completion status and the permissions it drives
        ' appear immediately.
        _cfg.Refresh()

        Return Success
      End With
    End Function

  End Class

End Namespace
