' Builds the job list screen's data from the filter controls held in the configuration's Fields.
' Refresh_Grid queries jobs with the current filter values, adds five state columns, merges any
' rows waiting in the grid's ErrorData back in, and hands the table to the grid.
' RefreshMainFilters loads the lookup lists into the filter combo boxes, resets the filters on
' first load and applies spawn parameters. It then uses Filters_IsValid to decide whether the
' filter button is shown. QuoteIDFilterSelector_SetDisplayValue turns the stored QuoteID into
' display text, and ReportTab_BindReport builds a report from the same filter values.
Imports System.Collections.Generic
Imports System.Data
Imports System.Linq
Imports ZALRONOR.Common
Imports ZALRONOR.Common.Structures
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings

Namespace Job.List
''' <summary>
''' Holds no data of its own beyond the configuration; every method reads and writes controls
''' through _cfg.Fields, so all state is shared with the screen.
''' </summary>
Public Class DataBinder

#Region " Private Fields "

  ''' <summary>
  ''' Set once in the constructor; every method dereferences it, so a Nothing configuration fails on
  ''' the first call.
  ''' </summary>
  Private ReadOnly _cfg As Configuration

#End Region

#Region " Public Properties "

  Public Property IsDirty As Boolean = False

#End Region

#Region " Constructors "

  Public Sub New(configuration As Configuration)
    _cfg = configuration
  End Sub

#End Region

#Region " Screen State Public Methods "

  ''' <summary>
  ''' Any failed data call throws ScreenDataException before the grid is touched, so the grid keeps
  ''' its previous contents in that case.
  ''' </summary>
  Public Sub Refresh_Grid()

    With _cfg.Fields

      ' Arguments are positional and must follow the data layer's parameter order, which differs
      ' from the order used for the report in ReportTab_BindReport.
      Grid_DATA.CacheItem = Helpers.RENNONOR.DataLayer.Job_List.Get( _
         .CompletionDateFromFilterDatePicker.Value, _
         .CompletionDateToFilterDatePicker.Value, _
         .StartDateFromFilterDatePicker.Value, _
         .StartDateToFilterDatePicker.Value, _
         .BuildTypeIDFilterComboBox.SelectedValue, _
         .CabTypeIDFilterComboBox.SelectedValue, _
         .ChassisNoFilterTextBox.Value, _
         .ClientContactIDFilterComboBox.SelectedValue, _
         .ClientIDFilterComboBox.SelectedValue, _
         .EndClientIDFilterComboBox.SelectedValue, _
         False, _
         .JobByUIDFilterComboBox.SelectedValue, _
         .JobNoFilterTextBox.Value, _
         .JobStatusIDFilterComboBox.SelectedValue, _
         .PORefFilterTextBox.Value, _
         .ProductionYearFilterTextBox.Value, _
         .QuoteID, _
         .QuoteNoFilterTextBox.Value)

      If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem, False)
      ' Only sets the value here; it takes effect when ApplyPermissionType runs at the end of this
      ' method.
      .Grid.ControlPermissions.RuntimePermissionType = PermissionType.Full

      Dim _DataTable As DataTable = Grid_DATA.CacheItem.Data
      ' Every fetched row gets IsValid True and the other flags False with empty error text. These
      ' columns must exist before the merge below, because error rows are copied positionally
      ' through ItemArray and need the same column layout.
      _DataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
      _DataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
      _DataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
      _DataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
      _DataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

      If .Grid.ErrorData IsNot Nothing Then
        Dim IDsNotMatchedToDB As New List(Of String)
        Dim JobID As Integer?
        For Each ErrorRow As DataRow In .Grid.ErrorData.Rows
          ' A null JobID marks a row that has no database identity yet.
          JobID = ErrorRow.Field(Of Integer?)(Fields.Grid_Columns.JobID.ColumnName)
          If JobID.HasValue Then
            ' A saved error row is matched to a fetched row by JobID; if none matches, the job was
            ' dropped from the results and its error is reported instead.
            Dim MatchingErrorRows_QUERY = From row As DataRow In _DataTable.Rows Where row.Field(Of Integer?)(Fields.Grid_Columns.JobID.ColumnName) = JobID Select row
            If Not MatchingErrorRows_QUERY.Any Then
              'ERROR: Can't match the error to a row that exists on the grid.
              IDsNotMatchedToDB.Add(String.Format("{0}: {1}{2}", Fields.Grid_Columns.JobID.ColumnName, JobID, vbNewLine & ErrorRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)))
            Else
              'ADD ERROR: Copy the error row's values, including the error flag and text, onto the matching grid row
              _DataTable.Rows(_DataTable.Rows.IndexOf(MatchingErrorRows_QUERY(0))).ItemArray = ErrorRow.ItemArray
            End If
          Else
            'ERROR: Error matches a row that doesn't have a JobID identifier (i.e. a new row that hasn't yet been saved to the database), so it is added to the top of the grid.
            Dim NewRow As DataRow = _DataTable.NewRow
            ' The unsaved row is copied whole and inserted at index 0. With two such error rows A
            ' then B, B ends above A, so they appear in reverse order.
            NewRow.ItemArray = ErrorRow.ItemArray
            _DataTable.Rows.InsertAt(NewRow, 0)
          End If
        Next

        ' Collected misses are shown together in one message after the loop rather than one
        ' message per row.
        If IDsNotMatchedToDB.Count > 0 Then
          MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbNewLine & vbNewLine, vbNewLine & vbNewLine, String.Join(vbNewLine, IDsNotMatchedToDB.ToArray)), False)
        End If
        ' The error button is shown read-only when at least one error row reached the grid. With 3
        ' error rows and 1 unmatched, 3 > 1 gives ReadOnly; with 2 rows both unmatched, 2 > 2 is
        ' false and the button stays hidden.
        If .Grid.ErrorData.Rows.Count > IDsNotMatchedToDB.Count Then
          Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        Else
          Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
        End If
        ' Marked dirty whenever error data was present, even if none of it could be matched.
        .Grid.IsDirty = True
      Else
        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
        .Grid.IsDirty = False
      End If

      ' Cleared so the next refresh does not merge the same errors again.
      .Grid.ErrorData = Nothing
      .Grid.RefreshGrid(_DataTable, Nothing)

      .Grid.ControlPermissions.ApplyPermissionType()
    End With

  End Sub

  ''' <summary>
  ''' Filter values chosen by the user survive later calls, because clearing happens only before the
  ''' configuration is initialised.
  ''' </summary>
  Public Sub RefreshMainFilters()

    With _cfg.Fields

      ' Event suppression covers all combo initialisation and value changes; the Finally block
      ' turns it back off even when a lookup throws.
      WFSV.IsSuppressEvents = True
      Try

      ' On first load every filter is cleared, and the job status and quote are then set from
      ' defaults or spawn parameters further down.
      If Not _cfg.IsInitialised Then
        .ClientIDFilterComboBox.SelectedValue = Nothing
        .ClientContactIDFilterComboBox.SelectedValue = Nothing
        .JobNoFilterTextBox.Value = Nothing
        .JobByUIDFilterComboBox.SelectedValue = Nothing
        .JobStatusIDFilterComboBox.SelectedValue = Nothing
        .QuoteID = Nothing
        .ChassisNoFilterTextBox.Value = Nothing
        .PORefFilterTextBox.Value = Nothing
        .ProductionYearFilterTextBox.Value = Nothing
        .CabTypeIDFilterComboBox.SelectedValue = Nothing
        .BuildTypeIDFilterComboBox.SelectedValue = Nothing
        .EndClientIDFilterComboBox.SelectedValue = Nothing
        .StartDateFromFilterDatePicker.Value = Nothing
        .StartDateToFilterDatePicker.Value = Nothing
        .CompletionDateFromFilterDatePicker.Value = Nothing
        .CompletionDateToFilterDatePicker.Value = Nothing
        .QuoteNoFilterTextBox.Value = Nothing
      End If

      'ClientIDFilterComboBox
      FILTER_PANEL_DATA.ClientID_CACHEITEM = Helpers.RENNONOR.DataLayer.Client_SimpleList.Get(False)
      ' Each lookup throws on failure, which leaves the later combo boxes uninitialised for this
      ' call.
      If Not FILTER_PANEL_DATA.ClientID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ClientID_CACHEITEM, False)
      .ClientIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ClientID_CACHEITEM.Data, DAL.Silos.Client_SimpleList.Fields.CLIENTID, DAL.Silos.Client_SimpleList.Fields.CLIENTNAME)

      'JobByUIDFilterComboBox
      FILTER_PANEL_DATA.JobByUID_CACHEITEM = Helpers.RENNONOR.DataLayer.DBUser_List.Get(Nothing, False, True, Nothing, False, False)
      If Not FILTER_PANEL_DATA.JobByUID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.JobByUID_CACHEITEM, False)
      .JobByUIDFilterComboBox.Initialize(FILTER_PANEL_DATA.JobByUID_CACHEITEM.Data, DAL.Silos.DBUser_List.Fields.DBUSERID, DAL.Silos.DBUser_List.Fields.DISPLAYNAME)

      'JobStatusIDFilterComboBox
      FILTER_PANEL_DATA.JobStatusID_CACHEITEM = Helpers.RENNONOR.DataLayer.JobStatus.Get()
      If Not FILTER_PANEL_DATA.JobStatusID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.JobStatusID_CACHEITEM, False)
      .JobStatusIDFilterComboBox.Initialize(FILTER_PANEL_DATA.JobStatusID_CACHEITEM.Data, DAL.Silos.JobStatus.Fields.JOBSTATUSID, DAL.Silos.JobStatus.Fields.JOBSTATUSNAME)
      If Not _cfg.IsInitialised Then
        ' With no spawn value the status filter defaults to -1; with one, it takes the spawn's
        ' JobStatusID.
        If Not _cfg.SpawnParameters.HasSpawnCallValue Then .JobStatusIDFilterComboBox.SelectedValue = -1
        If _cfg.SpawnParameters.HasSpawnCallValue Then .JobStatusIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.JobStatusID
      End If

      'CabTypeIDFilterComboBox
      FILTER_PANEL_DATA.CabTypeID_CACHEITEM = Helpers.RENNONOR.DataLayer.CabType.Get(False)
      If Not FILTER_PANEL_DATA.CabTypeID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.CabTypeID_CACHEITEM, False)
      .CabTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.CabTypeID_CACHEITEM.Data, DAL.Silos.CabType.Fields.CABTYPEID, DAL.Silos.CabType.Fields.CABTYPENAME)

      'BuildTypeIDFilterComboBox
      FILTER_PANEL_DATA.BuildTypeID_CACHEITEM = Helpers.RENNONOR.DataLayer.BuildType.Get(False)
      If Not FILTER_PANEL_DATA.BuildTypeID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.BuildTypeID_CACHEITEM, False)
      .BuildTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.BuildTypeID_CACHEITEM.Data, DAL.Silos.BuildType.Fields.BUILDTYPEID, DAL.Silos.BuildType.Fields.BUILDTYPENAME)

      'EndClientIDFilterComboBox
      FILTER_PANEL_DATA.EndClientID_CACHEITEM = Helpers.RENNONOR.DataLayer.EndClient.Get(False)
      If Not FILTER_PANEL_DATA.EndClientID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.EndClientID_CACHEITEM, False)
      .EndClientIDFilterComboBox.Initialize(FILTER_PANEL_DATA.EndClientID_CACHEITEM.Data, DAL.Silos.EndClient.Fields.ENDCLIENTID, DAL.Silos.EndClient.Fields.ENDCLIENTNAME)

      'ClientContactIDFilterComboBox
      If .ClientIDFilterComboBox.SelectedValue.HasValue Then
        FILTER_PANEL_DATA.ClientContactID_CACHEITEM = Helpers.RENNONOR.DataLayer.Contact_SimpleList.Get(.ClientIDFilterComboBox.SelectedValue, Nothing, False, Nothing)
        If Not FILTER_PANEL_DATA.ClientContactID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ClientContactID_CACHEITEM, False)
        .ClientContactIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ClientContactID_CACHEITEM.Data, DAL.Silos.Contact_SimpleList.Fields.CONTACTID, DAL.Silos.Contact_SimpleList.Fields.CONTACTSHORTNAME)
        .ClientContactIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Full
      Else
        .ClientContactIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
      End If

      If Not _cfg.IsInitialised Then
        ' QuoteID must be set before the display value is computed on the next step, or the
        ' selector would show the old text.
        If _cfg.SpawnParameters.HasSpawnCallValue Then .QuoteID = _cfg.SpawnParameters.QuoteID
      End If

      Me.QuoteIDFilterSelector_SetDisplayValue()
      Finally
      WFSV.IsSuppressEvents = False
      End Try

      ' Checked after events resume. The button is hidden while any range-checked filter is out of
      ' bounds, so a filter cannot be applied with invalid values.
      If _cfg.DataBinder.Filters_IsValid Then
        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
      Else
        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
      End If

    End With

  End Sub

  ''' <summary>
  ''' Only the job number, production year, quote number and the four date filters are checked. An
  ''' empty value passes, and the first value below its control's MinValue or above its MaxValue
  ''' returns False.
  ''' </summary>
  Public Function Filters_IsValid() As Boolean
    With _cfg.Fields
      If .JobNoFilterTextBox.Value IsNot Nothing AndAlso .JobNoFilterTextBox.Value < .JobNoFilterTextBox.MinValue Then Return False
      If .JobNoFilterTextBox.Value IsNot Nothing AndAlso .JobNoFilterTextBox.Value > .JobNoFilterTextBox.MaxValue Then Return False
      If .ProductionYearFilterTextBox.Value IsNot Nothing AndAlso .ProductionYearFilterTextBox.Value < .ProductionYearFilterTextBox.MinValue Then Return False
      If .ProductionYearFilterTextBox.Value IsNot Nothing AndAlso .ProductionYearFilterTextBox.Value > .ProductionYearFilterTextBox.MaxValue Then Return False
      If .StartDateFromFilterDatePicker.Value IsNot Nothing AndAlso .StartDateFromFilterDatePicker.Value < .StartDateFromFilterDatePicker.MinValue Then Return False
      If .StartDateFromFilterDatePicker.Value IsNot Nothing AndAlso .StartDateFromFilterDatePicker.Value > .StartDateFromFilterDatePicker.MaxValue Then Return False
      If .StartDateToFilterDatePicker.Value IsNot Nothing AndAlso .StartDateToFilterDatePicker.Value < .StartDateToFilterDatePicker.MinValue Then Return False
      If .StartDateToFilterDatePicker.Value IsNot Nothing AndAlso .StartDateToFilterDatePicker.Value > .StartDateToFilterDatePicker.MaxValue Then Return False
      If .CompletionDateFromFilterDatePicker.Value IsNot Nothing AndAlso .CompletionDateFromFilterDatePicker.Value < .CompletionDateFromFilterDatePicker.MinValue Then Return False
      If .CompletionDateFromFilterDatePicker.Value IsNot Nothing AndAlso .CompletionDateFromFilterDatePicker.Value > .CompletionDateFromFilterDatePicker.MaxValue Then Return False
      If .CompletionDateToFilterDatePicker.Value IsNot Nothing AndAlso .CompletionDateToFilterDatePicker.Value < .CompletionDateToFilterDatePicker.MinValue Then Return False
      If .CompletionDateToFilterDatePicker.Value IsNot Nothing AndAlso .CompletionDateToFilterDatePicker.Value > .CompletionDateToFilterDatePicker.MaxValue Then Return False
      If .QuoteNoFilterTextBox.Value IsNot Nothing AndAlso .QuoteNoFilterTextBox.Value < .QuoteNoFilterTextBox.MinValue Then Return False
      If .QuoteNoFilterTextBox.Value IsNot Nothing AndAlso .QuoteNoFilterTextBox.Value > .QuoteNoFilterTextBox.MaxValue Then Return False
      Return True
    End With
  End Function

  ''' <summary>
  ''' Shows the quote's text number for the stored QuoteID; the selector is cleared when there is no
  ''' ID or the search finds no row.
  ''' </summary>
  Public Sub QuoteIDFilterSelector_SetDisplayValue()

    With _cfg.Fields

      If .QuoteID.HasValue Then
        ' Searches by QuoteID alone and reads the first returned row.
        Dim Quote_CACHEITEM = Helpers.RENNONOR.DataLayer.Quote_Search.Get(Nothing, False, .QuoteID, Nothing)
        ' A failed search throws; an empty result is not a failure and falls through to clearing
        ' the value.
        If Not Quote_CACHEITEM.Success Then Throw New ScreenDataException(Quote_CACHEITEM, False)
        Dim _DataTable As DataTable = Quote_CACHEITEM.Data
        If Helpers.GeneralHelpers.IsNotEmpty(_DataTable) Then
          .QuoteIDFilterSelector.Value = _DataTable.Rows(0).Field(Of String)(DAL.Silos.Quote_Search.Fields.QUOTENOTEXT).ToString
        Else
          .QuoteIDFilterSelector.Value = Nothing
        End If
      Else
        .QuoteIDFilterSelector.Value = Nothing
      End If

    End With

  End Sub

  ''' <summary>
  ''' Builds the report from the current filter values. Only a CacheItemException is caught; it
  ''' leaves the report as Nothing and shows the user's error message, while any other exception
  ''' propagates to the caller.
  ''' </summary>
  Public Sub ReportTab_BindReport()

    With _cfg.Fields

      Try
        .Report_TabReport = New ZALRONOR.Common.Reports.Job.Excel.Report( _
           .ClientIDFilterComboBox.SelectedValue, _
           .ClientContactIDFilterComboBox.SelectedValue, _
           .JobNoFilterTextBox.Value, _
           .JobByUIDFilterComboBox.SelectedValue, _
           .JobStatusIDFilterComboBox.SelectedValue, _
           .QuoteID, _
           .ChassisNoFilterTextBox.Value, _
           .PORefFilterTextBox.Value, _
           .ProductionYearFilterTextBox.Value, _
           .CabTypeIDFilterComboBox.SelectedValue, _
           .BuildTypeIDFilterComboBox.SelectedValue, _
           .EndClientIDFilterComboBox.SelectedValue, _
           .StartDateFromFilterDatePicker.Value, _
           .StartDateToFilterDatePicker.Value, _
           .CompletionDateFromFilterDatePicker.Value, _
           .CompletionDateToFilterDatePicker.Value, _
           .QuoteNoFilterTextBox.Value)
      Catch cie As CacheItemException
        ' Cleared so a previous report is not shown after a failed build.
        .Report_TabReport = Nothing
        MessageBoxHelper.ShowOK(cie.UserErrorMessage, False)
      End Try

    End With

  End Sub

#End Region

End Class
End Namespace
