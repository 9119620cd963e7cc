' Loads and binds the data for a quote list screen. It fills the filter combo lists, checks the
' filter ranges, and fetches the quote grid rows using the current filter values. Before binding,
' it merges any pending error rows into that data, and it builds the Excel report from the same
' filters. Every method reaches the screen's controls through the Fields of the Configuration
' given to the constructor, and data results are stored in Grid_DATA and FILTER_PANEL_DATA. A
' failed data fetch throws ScreenDataException; a failed report build is caught and shown to the
' user instead.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Settings
Imports ZALRONOR.Common
Imports ZALRONOR.Common.DAL
Imports ZALRONOR.Common.DAL.Silos
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Structures

Namespace Quote.List

Public Class DataBinder

    ''' <summary>
    ''' Set once in the constructor; it supplies the controls, the IsInitialised flag, the spawn
    ''' parameters and the DataBinder that RefreshMainFilters validates through.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Set to False in the constructor and not changed elsewhere in this class; the grid's own
    ''' IsDirty, set in Refresh_Grid, is a separate flag.
    ''' </summary>
    Public Property IsDirty As Boolean

    Public Sub New(configuration As Configuration)
        Me.IsDirty = False

        _cfg = configuration
    End Sub

    ''' <summary>
    ''' Order matters: fetch and check, add the helper columns, merge pending error rows, clear
    ''' ErrorData, bind, then apply permissions. Error rows must be merged before RefreshGrid, or
    ''' the grid would show only fresh data and the pending values would be lost once ErrorData is
    ''' cleared.
    ''' </summary>
    Public Sub Refresh_Grid()
        With _cfg.Fields
            'Get data
            Grid_DATA.CacheItem = RENNONOR.DataLayer.Quote_List.Get( _
                .QuoteDateFromFilterDatePicker.Value, _
                .QuoteDateToFilterDatePicker.Value, _
                .BuildTypeIDFilterComboBox.SelectedValue, _
                .CabTypeIDFilterComboBox.SelectedValue, _
                .ClientIDFilterComboBox.SelectedValue, _
                .EndClientIDFilterComboBox.SelectedValue, _
                .ManufacturerIDFilterComboBox.SelectedValue, _
                .ProductionYearFilterTextBox.Value, _
                .QuoteByUIDFilterComboBox.SelectedValue, _
                .QuoteNoFilterTextBox.Value, _
                .QuoteStatusIDFilterComboBox.SelectedValue, _
                .VehicleModelIDFilterComboBox.SelectedValue)
            ' Throwing here happens before any grid or ErrorData change, so the grid keeps its
            ' previous binding and its pending error rows.
            If Not Grid_DATA.CacheItem.Success Then
                Throw New ScreenDataException(Grid_DATA.CacheItem, False)
            End If

            'Set permissions
            .Grid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled

            Dim dt As DataTable = Grid_DATA.CacheItem.Data

            'Add custom table columns ....
            dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
            dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            ' With these five columns appended, dt has the layout the error rows are copied into.
            ' ItemArray assignment below works by position, so ErrorData must hold its columns in
            ' this same order.
            dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

            'If there are error rows then apply them to the data BEFORE binding the grid
            If Not .Grid.ErrorData Is Nothing Then
                ' Collects a readable line for each error row whose QuoteID is set but is no
                ' longer present in the fetched data.
                Dim errorRowsNotMatched As New List(Of String)

                For Each errRow As DataRow In .Grid.ErrorData.Rows
                    ' A null QuoteID marks a row that has no saved identity yet, so it is treated
                    ' as a new row rather than matched.
                    Dim errPK = errRow.Field(Of Integer?)(Fields.Grid_Columns.QuoteID.ColumnName)

                    If errPK.HasValue Then
                        ' Scans every data row once per error row. A data row whose QuoteID is
                        ' null never matches, because the nullable comparison yields Nothing,
                        ' which the Where clause treats as false.
                        Dim rows = From row In dt.Rows.Cast(Of Object) Select matchRow = DirectCast(row, DataRow) Where matchRow.Field(Of Integer?)(Fields.Grid_Columns.QuoteID.ColumnName) = errPK Select matchRow
                        If Not rows.Any Then
                            'DISCRETE INSERT
                            'an active error row has no matching parent data row using the identity field
                            errorRowsNotMatched.Add($"{Fields.Grid_Columns.QuoteID.ColumnName}: {errPK}{vbCrLf & errRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)}")
                        Else
                            'DISCRETE UPDATE
                            'update the data row with the error row values (including error flag and text)
                            Dim index As Integer = dt.Rows.IndexOf(rows(0))
                            ' Replaces the whole fetched row, including the error flag and text,
                            ' so the user's unsaved values are shown over the fresh data for that
                            ' QuoteID.
                            dt.Rows(index).ItemArray = errRow.ItemArray
                        End If
                    Else
                        'COPY ROW FROM ERROR TABLE TO DATA TABLE
                        Dim row As DataRow = dt.NewRow
                        row.ItemArray = errRow.ItemArray
                        ' Each new row goes to the top, so several of them end up in reverse
                        ' order. For example, ErrorData rows A then B, both without a QuoteID,
                        ' display as B, A.
                        dt.Rows.InsertAt(row, 0)
                    End If
                Next

                If errorRowsNotMatched.Count > 0 Then
                    ' The first two placeholders each add a blank line, and the third lists each
                    ' unmatched row on its own line as "QuoteID: n" followed by its error text.
                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbCrLf & vbCrLf, vbCrLf & vbCrLf, String.Join(vbCrLf, errorRowsNotMatched.ToArray)), False)
                End If

                ' Rows without a QuoteID count as placed on the grid. Example: 3 error rows with 1
                ' unmatched gives 3 > 1, so the button is ReadOnly; 2 error rows that are both
                ' unmatched gives 2 > 2, false, so it is Disabled.
                If .Grid.ErrorData.Rows.Count > errorRowsNotMatched.Count Then
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
                Else
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                End If

                ' The grid is marked dirty even if every error row went unmatched, since the
                ' condition checks only that ErrorData existed.
                .Grid.IsDirty = True
            Else
                Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                .Grid.IsDirty = False
            End If
            ' Cleared on both branches so the next refresh binds fresh data only, unless new error
            ' data is assigned in between.
            .Grid.ErrorData = Nothing

            'Bind
            .Grid.RefreshGrid(dt, Nothing)

            'Apply permissions
            .Grid.ControlPermissions.ApplyPermissionType()
        End With
    End Sub

    ''' <summary>
    ''' The Manufacturer combo must be initialised before the VehicleModel block, which reads its
    ''' selected value to choose the model list. Each list fetch that fails throws
    ''' ScreenDataException and leaves the later combos as they were.
    ''' </summary>
    Public Sub RefreshMainFilters()
        With _cfg.Fields
            'Called on entry and exit of each row edit
            WFSV.IsSuppressEvents = True
            ' The Finally re-enables events even when a fetch throws, so a failed load does not
            ' leave the screen with events switched off.
            Try

            'Reset on screen first entry
            If Not _cfg.IsInitialised Then
                ' Runs only before the screen is initialised; later calls keep whatever filter
                ' values the user has chosen.
                .ClientIDFilterComboBox.SelectedValue = Nothing
                .QuoteNoFilterTextBox.Value = Nothing
                .QuoteByUIDFilterComboBox.SelectedValue = Nothing
                .QuoteStatusIDFilterComboBox.SelectedValue = Nothing
                .ManufacturerIDFilterComboBox.SelectedValue = Nothing
                .VehicleModelIDFilterComboBox.SelectedValue = Nothing
                .ProductionYearFilterTextBox.Value = Nothing
                .CabTypeIDFilterComboBox.SelectedValue = Nothing
                .BuildTypeIDFilterComboBox.SelectedValue = Nothing
                .EndClientIDFilterComboBox.SelectedValue = Nothing
                .QuoteDateFromFilterDatePicker.Value = Nothing
                .QuoteDateToFilterDatePicker.Value = Nothing
            End If

            'Client
            FILTER_PANEL_DATA.ClientID_CACHEITEM = RENNONOR.DataLayer.Client_SimpleList.Get(False)
            If Not FILTER_PANEL_DATA.ClientID_CACHEITEM.Success Then
                Throw New ScreenDataException(FILTER_PANEL_DATA.ClientID_CACHEITEM, False)
            End If
            .ClientIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ClientID_CACHEITEM.Data, _
                                        ZALRONOR.Common.DAL.Silos.Client_SimpleList.Fields.CLIENTID, _
                                        ZALRONOR.Common.DAL.Silos.Client_SimpleList.Fields.CLIENTNAME)

            'QuoteByUID
            FILTER_PANEL_DATA.QuoteByUID_CACHEITEM = RENNONOR.DataLayer.DBUser_List.Get(Nothing, False, True, Nothing, False, False)
            If Not FILTER_PANEL_DATA.QuoteByUID_CACHEITEM.Success Then
                Throw New ScreenDataException(FILTER_PANEL_DATA.QuoteByUID_CACHEITEM, False)
            End If
            .QuoteByUIDFilterComboBox.Initialize(FILTER_PANEL_DATA.QuoteByUID_CACHEITEM.Data, _
                                        ZALRONOR.Common.DAL.Silos.DBUser_List.Fields.DBUSERID, _
                                        ZALRONOR.Common.DAL.Silos.DBUser_List.Fields.DISPLAYNAME)

            'QuoteStatusID
            FILTER_PANEL_DATA.QuoteStatusID_CACHEITEM = RENNONOR.DataLayer.QuoteStatus.Get()
            If Not FILTER_PANEL_DATA.QuoteStatusID_CACHEITEM.Success Then
                Throw New ScreenDataException(FILTER_PANEL_DATA.QuoteStatusID_CACHEITEM, False)
            End If
            .QuoteStatusIDFilterComboBox.Initialize(FILTER_PANEL_DATA.QuoteStatusID_CACHEITEM.Data, _
                                        ZALRONOR.Common.DAL.Silos.QuoteStatus.Fields.QUOTESTATUSID, _
                                        ZALRONOR.Common.DAL.Silos.QuoteStatus.Fields.QUOTESTATUSNAME)
            'Make a sensible select
            If Not _cfg.IsInitialised Then
                'Filter by waiting
                If Not _cfg.SpawnParameters.HasSpawnCallValue Then
                    ' Set only on first entry and only when the screen was not opened with a spawn
                    ' call value; with one, the status filter stays cleared.
                    .QuoteStatusIDFilterComboBox.SelectedValue = -1
                End If
            End If

            'ManufacturerID
            FILTER_PANEL_DATA.ManufacturerID_CACHEITEM = RENNONOR.DataLayer.Manufacturer.Get(False)
            If Not FILTER_PANEL_DATA.ManufacturerID_CACHEITEM.Success Then
                Throw New ScreenDataException(FILTER_PANEL_DATA.ManufacturerID_CACHEITEM, False)
            End If
            .ManufacturerIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ManufacturerID_CACHEITEM.Data, _
                                        ZALRONOR.Common.DAL.Silos.Manufacturer.Fields.MANUFACTURERID, _
                                        ZALRONOR.Common.DAL.Silos.Manufacturer.Fields.MANUFACTURERNAME)

            'Get CabTypeID
            FILTER_PANEL_DATA.CabTypeID_CACHEITEM = RENNONOR.DataLayer.CabType.Get(False)
            If Not FILTER_PANEL_DATA.CabTypeID_CACHEITEM.Success Then
                Throw New ScreenDataException(FILTER_PANEL_DATA.CabTypeID_CACHEITEM, False)
            End If

            .CabTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.CabTypeID_CACHEITEM.Data, _
                                        ZALRONOR.Common.DAL.Silos.CabType.Fields.CABTYPEID, _
                                        ZALRONOR.Common.DAL.Silos.CabType.Fields.CABTYPENAME)

            'Get BuildTypeID
            FILTER_PANEL_DATA.BuildTypeID_CACHEITEM = RENNONOR.DataLayer.BuildType.Get(False)
            If Not FILTER_PANEL_DATA.BuildTypeID_CACHEITEM.Success Then
                Throw New ScreenDataException(FILTER_PANEL_DATA.BuildTypeID_CACHEITEM, False)
            End If

            .BuildTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.BuildTypeID_CACHEITEM.Data, _
                                        ZALRONOR.Common.DAL.Silos.BuildType.Fields.BUILDTYPEID, _
                                        ZALRONOR.Common.DAL.Silos.BuildType.Fields.BUILDTYPENAME)

            'Get EndClientID
            FILTER_PANEL_DATA.EndClientID_CACHEITEM = RENNONOR.DataLayer.EndClient.Get(False)
            If Not FILTER_PANEL_DATA.EndClientID_CACHEITEM.Success Then
                Throw New ScreenDataException(FILTER_PANEL_DATA.EndClientID_CACHEITEM, False)
            End If

            .EndClientIDFilterComboBox.Initialize(FILTER_PANEL_DATA.EndClientID_CACHEITEM.Data, _
                                        ZALRONOR.Common.DAL.Silos.EndClient.Fields.ENDCLIENTID, _
                                        ZALRONOR.Common.DAL.Silos.EndClient.Fields.ENDCLIENTNAME)


            'VehicleModelID
            If .ManufacturerIDFilterComboBox.SelectedValue IsNot Nothing Then
                ' Models are loaded only for the selected manufacturer. On first entry the
                ' manufacturer was just cleared, so the model combo starts ReadOnly and is not
                ' repopulated until a manufacturer is chosen.
                FILTER_PANEL_DATA.VehicleModelID_CACHEITEM = RENNONOR.DataLayer.VehicleModel.Get(False, .ManufacturerIDFilterComboBox.SelectedValue)
                If Not FILTER_PANEL_DATA.VehicleModelID_CACHEITEM.Success Then
                    Throw New ScreenDataException(FILTER_PANEL_DATA.VehicleModelID_CACHEITEM, False)
                End If
                .VehicleModelIDFilterComboBox.Initialize(FILTER_PANEL_DATA.VehicleModelID_CACHEITEM.Data, _
                                        ZALRONOR.Common.DAL.Silos.VehicleModel.Fields.VEHICLEMODELID, _
                                        ZALRONOR.Common.DAL.Silos.VehicleModel.Fields.VEHICLEMODELNAME)
                .VehicleModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled 'activate dependent
            Else
                ' The model list is not cleared here, so any list loaded on an earlier call stays
                ' in the combo while it is read-only.
                .VehicleModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
            End If

            Finally
            WFSV.IsSuppressEvents = False
            End Try

            ' Runs after the Finally, so events are raised again. Validation goes through the
            ' configuration's DataBinder rather than this instance.
            If _cfg.DataBinder.Filters_IsValid Then
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
            Else
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
            End If
        End With
    End Sub

    ''' <summary>
    ''' Returns False at the first filled value outside its control's MinValue to MaxValue range;
    ''' empty values always pass. An empty quote number and empty dates therefore give True. The
    ''' From and To dates are checked separately, and no order between them is required.
    ''' </summary>
    Public Function Filters_IsValid() As Boolean
        With _cfg.Fields
            If .QuoteNoFilterTextBox.Value IsNot Nothing AndAlso .QuoteNoFilterTextBox.Value < .QuoteNoFilterTextBox.MinValue Then : Return False
            ElseIf .QuoteNoFilterTextBox.Value IsNot Nothing AndAlso .QuoteNoFilterTextBox.Value > .QuoteNoFilterTextBox.MaxValue Then : Return False
            ElseIf .ProductionYearFilterTextBox.Value IsNot Nothing AndAlso .ProductionYearFilterTextBox.Value < .ProductionYearFilterTextBox.MinValue Then : Return False
            ElseIf .ProductionYearFilterTextBox.Value IsNot Nothing AndAlso .ProductionYearFilterTextBox.Value > .ProductionYearFilterTextBox.MaxValue Then : Return False
                'beginfilter
            ElseIf .QuoteDateFromFilterDatePicker.Value.HasValue AndAlso .QuoteDateFromFilterDatePicker.Value < .QuoteDateFromFilterDatePicker.MinValue Then : Return False
            ElseIf .QuoteDateFromFilterDatePicker.Value.HasValue AndAlso .QuoteDateFromFilterDatePicker.Value > .QuoteDateFromFilterDatePicker.MaxValue Then : Return False
            ElseIf .QuoteDateToFilterDatePicker.Value.HasValue AndAlso .QuoteDateToFilterDatePicker.Value < .QuoteDateToFilterDatePicker.MinValue Then : Return False
            ElseIf .QuoteDateToFilterDatePicker.Value.HasValue AndAlso .QuoteDateToFilterDatePicker.Value > .QuoteDateToFilterDatePicker.MaxValue Then : Return False
                'endfilter
            Else : Return True
            End If
        End With
    End Function

    ''' <summary>
    ''' Builds the Excel report from the current filter values, passed in a different order than the
    ''' grid query uses. Only CacheItemException is caught here; any other exception propagates to
    ''' the caller.
    ''' </summary>
    Public Sub ReportTab_BindReport()
        With _cfg.Fields
            Try
                .Report_TabReport = New Common.Reports.Quote.Excel.Report(
                    .ClientIDFilterComboBox.SelectedValue,
                    .QuoteNoFilterTextBox.Value,
                    .QuoteByUIDFilterComboBox.SelectedValue,
                    .QuoteStatusIDFilterComboBox.SelectedValue,
                    .ManufacturerIDFilterComboBox.SelectedValue,
                    .VehicleModelIDFilterComboBox.SelectedValue,
                    .ProductionYearFilterTextBox.Value,
                    .CabTypeIDFilterComboBox.SelectedValue,
                    .BuildTypeIDFilterComboBox.SelectedValue,
                    .EndClientIDFilterComboBox.SelectedValue,
                    .QuoteDateFromFilterDatePicker.Value,
                    .QuoteDateToFilterDatePicker.Value)
            Catch ex As CacheItemException
                ' Cleared so a failed build leaves no report from an earlier filter set attached
                ' to the tab.
                .Report_TabReport = Nothing
                RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(ex.UserErrorMessage, False)
            End Try
        End With
    End Sub

End Class

End Namespace
