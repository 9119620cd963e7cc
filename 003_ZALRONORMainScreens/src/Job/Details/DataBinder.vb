' Moves one job record and its lookup lists between the data layer and the controls held in
' _cfg.Fields, and writes the user's edits back. RefreshControls first has LoadScreenData put the
' job row into SCREENDATA.CacheItem, then fills each combo's list and each control's value from
' it. SetControlInitialValues takes a snapshot of the two date pickers, which Main_PreSave
' compares against before running range checks. The two grid refresh methods rebuild the item and
' option grids and merge back any rows that failed in the matching grid save methods. Those save
' methods send deletes first, then inserts and updates, and collect failed rows in ErrorData for
' the next refresh.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings

Imports ZALRONOR.Common
Imports ZALRONOR.Common.DAL
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Reports.JobCard.Custom
Imports ZALRONOR.Common.Structures

Namespace Job.Details
''' <summary>
''' Every method reads and writes through _cfg.Fields, so that object is the state shared between
''' refresh, validation and save. The order a screen needs is RefreshControls, then
''' SetControlInitialValues, then the grid refreshes; pre-save checks come before the matching save.
''' </summary>
Public Class DataBinder

    ''' <summary>
    ''' Assigned once in the constructor. The JobID, the controls, IsInitialised, IsAbortAndClose,
    ''' SpawnParameters and HasRowVersionValidation are all reached through it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Cleared by the constructor, by a RefreshControls run that reaches its end, and by a
    ''' successful Main_Save or JobItem_Save. Nothing in this class sets it to True.
    ''' </summary>
    Public Property IsDirty As Boolean = False
    Public Sub New(configuration As Configuration)
        _cfg = configuration
        IsDirty = False
    End Sub

#Region "LoadScreenData()"

    ''' <summary>
    ''' Loads the job row for .JobID into SCREENDATA.CacheItem. A failed read throws
    ''' ScreenDataException with False. A read that succeeds but does not return exactly one row
    ''' throws it with True. With no JobID the cached item is set to Nothing, which is why
    ''' RefreshControls guards every read of SCREENDATA.CacheItem with a JobID check.
    ''' </summary>
    Private Sub LoadScreenData()
        With _cfg.Fields
            If .JobID.HasValue Then
                Dim jobCacheItem As CacheItem = RENNONOR.DataLayer.Job.Get(.JobID)
                If Not jobCacheItem.Success Then Throw New ScreenDataException(jobCacheItem, False)
                ' The row count is checked only after Success, so a failed read always takes the
                ' first exception.
                If Not jobCacheItem.IsSingleRow Then Throw New ScreenDataException(jobCacheItem, True)
                ' Kept in SCREENDATA so RefreshControls can read every job field from the same
                ' single row.
                SCREENDATA.CacheItem = jobCacheItem
            Else
                SCREENDATA.CacheItem = Nothing
            End If
        End With
    End Sub

#End Region

#Region "RefreshControls()"

    ''' <summary>
    ''' Loads every control from the job record and reloads all lookup lists on each call. Events
    ''' stay suppressed while values are assigned. They are switched back on at the abort exit and
    ''' at the end, also when a ScreenDataException is thrown in between.
    ''' </summary>
    Public Sub RefreshControls()
        With _cfg.Fields
            ' Set before the Try so that the Finally below is the one place that clears it,
            ' whichever way the method exits.
            WFSV.IsSuppressEvents = True
            Try
            ' On a screen that is not yet initialised, every flag and control is blanked first, so
            ' no value from an earlier job survives. The JobID is then taken from SpawnParameters.
            ' Whether that ID is Nothing decides the rest of the refresh: new-job mode with no
            ' record reads, or existing-job mode where everything comes from the record.
            If Not _cfg.IsInitialised Then
                'If user attempts to Refresh the screen before it has been "Initialised" then re-set values to defaults
                .IsCancelled = False
                .IsComplete = False
                .IsNotComplete = False
                .JobFullName = Nothing
                .JobID = Nothing
                .QuoteID = Nothing
                .AddedByUserDisplayNameTextBox.Value = Nothing
                .AddedDateTimeTextBox.Value = Nothing
                .BuildTypeIDComboBox.SelectedValue = Nothing
                .CabTypeIDComboBox.SelectedValue = Nothing
                .ChassisColourTextBox.Value = Nothing
                .ChassisNoTextBox.Value = Nothing
                .ClientIDComboBox.SelectedValue = Nothing
                .CompletionDateTextBox.Value = Nothing
                .EndClientIDComboBox.SelectedValue = Nothing
                .FileLocationTextBox.Value = Nothing
                .GVWTextBox.Value = Nothing
                .HeightDimensionTypeIDComboBox.SelectedValue = Nothing
                .IsNextJobBatchCheckBox.IsChecked = False
                .IsReadyToPurchaseCheckBox.IsChecked = False
                .IsVehicleOnSiteCheckBox.IsChecked = False
                .JobByUIDComboBox.SelectedValue = Nothing
                .JobNoTextBox.Value = Nothing
                .JobPriceTextBox.Value = Nothing
                .JobStatusNameTextBox.Value = Nothing
                .LengthDimensionTypeIDComboBox.SelectedValue = Nothing
                .ManufacturerIDComboBox.SelectedValue = Nothing
                .NoOfAxlesTextBox.Value = Nothing
                .NotesTextBox.Value = Nothing
                .PORefTextBox.Value = Nothing
                .ProductionYearTextBox.Value = Nothing
                .QuoteNoTextTextBox.Value = Nothing
                .QuotePriceTextBox.Value = Nothing
                .StartDateDatePicker.Value = Nothing
                .TargetCompletionDateDatePicker.Value = Nothing
                .TotalOptionPriceExcVATTextBox.Value = Nothing
                .VehicleHeightTextBox.Value = Nothing
                .VehicleLengthTextBox.Value = Nothing
                .VehicleWidthTextBox.Value = Nothing
                .WidthDimensionTypeIDComboBox.SelectedValue = Nothing
                .ClientContactIDComboBox.SelectedValue = Nothing
                .VehicleModelIDComboBox.SelectedValue = Nothing
                .AdditionalNotesTextBox.Value = Nothing
                ' .JobID is cleared to Nothing above and set here. Every later step of the
                ' refresh, and LoadScreenData, keys off this value.
                .JobID = _cfg.SpawnParameters.JobID
            End If

            ' Must follow the JobID set-up above because it reads the record for that ID. If it
            ' throws, control leaves through the Finally and IsDirty keeps its old value.
            LoadScreenData()

            ' Exit Sub inside the Try still runs the Finally, so events are switched back on. It
            ' skips the IsDirty reset after End Try.
            If _cfg.IsAbortAndClose Then
                Exit Sub
            End If

            'IsCancelled
            If .JobID IsNot Nothing Then .IsCancelled = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.Job.Fields.ISCANCELLED, True)
            ' This flag and the next two follow one rule with three cases. An existing job takes
            ' the stored value. A new job that is not yet initialised is forced to False. A new
            ' job on an initialised screen keeps whatever the flag already holds, so refreshing an
            ' unsaved screen does not wipe it.
            If .JobID Is Nothing AndAlso Not _cfg.IsInitialised Then .IsCancelled = False
            'IsComplete
            If .JobID IsNot Nothing Then .IsComplete = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.Job.Fields.ISCOMPLETE, True)
            ' Same three-case rule as IsCancelled above.
            If .JobID Is Nothing AndAlso Not _cfg.IsInitialised Then .IsComplete = False
            'IsNotComplete
            If .JobID IsNot Nothing Then .IsNotComplete = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.Job.Fields.ISNOTCOMPLETE, True)
            ' Same three-case rule as IsCancelled above.
            If .JobID Is Nothing AndAlso Not _cfg.IsInitialised Then .IsNotComplete = False
            'JobFullName
            If .JobID IsNot Nothing Then .JobFullName = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.Job.Fields.JOBFULLNAME, True)
            'QuoteID
            If .JobID IsNot Nothing Then .QuoteID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.Job.Fields.QUOTEID, True)
            'AddedByUserDisplayNameTextBox
            If .JobID IsNot Nothing Then .AddedByUserDisplayNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.Job.Fields.ADDEDBYUSERDISPLAYNAME, True)
            'AddedDateTimeTextBox
            If .JobID IsNot Nothing Then .AddedDateTimeTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of DateTime?)(DAL.Silos.Job.Fields.ADDEDDATETIME, True)
            'BuildTypeIDComboBox
            SCREENDATA.BuildTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.BuildType.Get(.JobID Is Nothing)
            ' Most lookup lists are fetched with .JobID Is Nothing as the argument, which is True
            ' only for a new job. A failed fetch aborts the whole refresh before the combo is
            ' touched.
            If Not SCREENDATA.BuildTypeIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.BuildTypeIDComboBox_CACHEITEM, False)
            ' The list is bound first, with the ID column as the value and the name column as the
            ' display text. The stored ID is assigned on the next line, so the combo already holds
            ' its list when the selection is set.
            .BuildTypeIDComboBox.Initialize(SCREENDATA.BuildTypeIDComboBox_CACHEITEM.Data, DAL.Silos.BuildType.Fields.BUILDTYPEID, DAL.Silos.BuildType.Fields.BUILDTYPENAME)
            ' For a new job no selection is assigned here. After the first-load reset above, that
            ' leaves it at Nothing.
            If .JobID IsNot Nothing Then .BuildTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.Job.Fields.BUILDTYPEID, True)
            'CabTypeIDComboBox
            SCREENDATA.CabTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.CabType.Get(.JobID Is Nothing)
            If Not SCREENDATA.CabTypeIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.CabTypeIDComboBox_CACHEITEM, False)
            ' Same fetch, check, bind and select order as the build type combo.
            .CabTypeIDComboBox.Initialize(SCREENDATA.CabTypeIDComboBox_CACHEITEM.Data, DAL.Silos.CabType.Fields.CABTYPEID, DAL.Silos.CabType.Fields.CABTYPENAME)
            If .JobID IsNot Nothing Then .CabTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.Job.Fields.CABTYPEID, True)
            'ChassisColourTextBox
            If .JobID IsNot Nothing Then .ChassisColourTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.Job.Fields.CHASSISCOLOUR, True)
            'ChassisNoTextBox
            If .JobID IsNot Nothing Then .ChassisNoTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.Job.Fields.CHASSISNO, True)
            'ClientIDComboBox
            SCREENDATA.ClientIDComboBox_CACHEITEM = RENNONOR.DataLayer.Client_SimpleList.Get(.JobID Is Nothing)
            ' Client_SimpleList gets the same new-job flag. The client chosen here later decides
            ' which contacts are loaded further down.
            If Not SCREENDATA.ClientIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.ClientIDComboBox_CACHEITEM, False)
            .ClientIDComboBox.Initialize(SCREENDATA.ClientIDComboBox_CACHEITEM.Data, DAL.Silos.Client_SimpleList.Fields.CLIENTID, DAL.Silos.Client_SimpleList.Fields.CLIENTNAME)
            ' Must be assigned before the contact block below, which reads this SelectedValue to
            ' pick the contact list.
            If .JobID IsNot Nothing Then .ClientIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.Job.Fields.CLIENTID, True)
            'CompletionDateTextBox
            If .JobID IsNot Nothing Then .CompletionDateTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of DateTime?)(DAL.Silos.Job.Fields.COMPLETIONDATE, True)
            'EndClientIDComboBox
            SCREENDATA.EndClientIDComboBox_CACHEITEM = RENNONOR.DataLayer.EndClient.Get(.JobID Is Nothing)
            If Not SCREENDATA.EndClientIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.EndClientIDComboBox_CACHEITEM, False)
            ' Same fetch, check, bind and select order as the build type combo.
            .EndClientIDComboBox.Initialize(SCREENDATA.EndClientIDComboBox_CACHEITEM.Data, DAL.Silos.EndClient.Fields.ENDCLIENTID, DAL.Silos.EndClient.Fields.ENDCLIENTNAME)
            If .JobID IsNot Nothing Then .EndClientIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.Job.Fields.ENDCLIENTID, True)
            'FileLocationTextBox
            If .JobID IsNot Nothing Then .FileLocationTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.Job.Fields.FILELOCATION, True)
            'GVWTextBox
            If .JobID IsNot Nothing Then .GVWTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(DAL.Silos.Job.Fields.GVW, True)
            'HeightDimensionTypeIDComboBox
            SCREENDATA.HeightDimensionTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.DimensionType.Get()
            ' DimensionType is fetched separately for height, length and width, and each fetch is
            ' checked on its own. It is called without the new-job flag the other lookups pass.
            If Not SCREENDATA.HeightDimensionTypeIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.HeightDimensionTypeIDComboBox_CACHEITEM, False)
            .HeightDimensionTypeIDComboBox.Initialize(SCREENDATA.HeightDimensionTypeIDComboBox_CACHEITEM.Data, DAL.Silos.DimensionType.Fields.DIMENSIONTYPEID, DAL.Silos.DimensionType.Fields.DIMENSIONTYPENAME)
            ' The height, length and width unit selections each come from their own record field,
            ' though the three combos share one list source.
            If .JobID IsNot Nothing Then .HeightDimensionTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.Job.Fields.HEIGHTDIMENSIONTYPEID, True)
            'IsNextJobBatchCheckBox
            If .JobID IsNot Nothing Then .IsNextJobBatchCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.Job.Fields.ISNEXTJOBBATCH, True)
            ' Same three-case rule as the IsCancelled flag: stored value, forced False, or kept.
            If .JobID Is Nothing AndAlso Not _cfg.IsInitialised Then .IsNextJobBatchCheckBox.IsChecked = False
            'IsReadyToPurchaseCheckBox
            If .JobID IsNot Nothing Then .IsReadyToPurchaseCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.Job.Fields.ISREADYTOPURCHASE, True)
            ' Same three-case rule as the IsCancelled flag.
            If .JobID Is Nothing AndAlso Not _cfg.IsInitialised Then .IsReadyToPurchaseCheckBox.IsChecked = False
            'IsVehicleOnSiteCheckBox
            If .JobID IsNot Nothing Then .IsVehicleOnSiteCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.Job.Fields.ISVEHICLEONSITE, True)
            ' Same three-case rule as the IsCancelled flag.
            If .JobID Is Nothing AndAlso Not _cfg.IsInitialised Then .IsVehicleOnSiteCheckBox.IsChecked = False
            'JobByUIDComboBox
            SCREENDATA.JobByUIDComboBox_CACHEITEM = RENNONOR.DataLayer.DBUser_List.Get(Nothing, .JobID Is Nothing, True, Nothing, False, False)
            ' DBUser_List.Get takes six arguments. Only the second depends on the screen: True for
            ' a new job.
            If Not SCREENDATA.JobByUIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.JobByUIDComboBox_CACHEITEM, False)
            .JobByUIDComboBox.Initialize(SCREENDATA.JobByUIDComboBox_CACHEITEM.Data, DAL.Silos.DBUser_List.Fields.DBUSERID, DAL.Silos.DBUser_List.Fields.DISPLAYNAME)
            ' The user list is bound before this stored user ID is selected, as with the other
            ' combos.
            If .JobID IsNot Nothing Then .JobByUIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.Job.Fields.JOBBYUID, True)
            'JobNoTextBox
            If .JobID IsNot Nothing Then .JobNoTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.Job.Fields.JOBNO, True)
            'JobPriceTextBox
            If .JobID IsNot Nothing Then .JobPriceTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(DAL.Silos.Job.Fields.JOBPRICE, True)
            'JobStatusNameTextBox
            If .JobID IsNot Nothing Then .JobStatusNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.Job.Fields.JOBSTATUSNAME, True)
            'LengthDimensionTypeIDComboBox
            SCREENDATA.LengthDimensionTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.DimensionType.Get()
            If Not SCREENDATA.LengthDimensionTypeIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.LengthDimensionTypeIDComboBox_CACHEITEM, False)
            ' Second DimensionType fetch, same shape as the height unit block.
            .LengthDimensionTypeIDComboBox.Initialize(SCREENDATA.LengthDimensionTypeIDComboBox_CACHEITEM.Data, DAL.Silos.DimensionType.Fields.DIMENSIONTYPEID, DAL.Silos.DimensionType.Fields.DIMENSIONTYPENAME)
            If .JobID IsNot Nothing Then .LengthDimensionTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.Job.Fields.LENGTHDIMENSIONTYPEID, True)
            'ManufacturerIDComboBox
            SCREENDATA.ManufacturerIDComboBox_CACHEITEM = RENNONOR.DataLayer.Manufacturer.Get(.JobID Is Nothing)
            If Not SCREENDATA.ManufacturerIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.ManufacturerIDComboBox_CACHEITEM, False)
            .ManufacturerIDComboBox.Initialize(SCREENDATA.ManufacturerIDComboBox_CACHEITEM.Data, DAL.Silos.Manufacturer.Fields.MANUFACTURERID, DAL.Silos.Manufacturer.Fields.MANUFACTURERNAME)
            ' Must be set before the vehicle model block below, which reads this SelectedValue.
            If .JobID IsNot Nothing Then .ManufacturerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.Job.Fields.MANUFACTURERID, True)
            'NoOfAxlesTextBox
            If .JobID IsNot Nothing Then .NoOfAxlesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.Job.Fields.NOOFAXLES, True)
            'NotesTextBox
            If .JobID IsNot Nothing Then .NotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.Job.Fields.NOTES, True)
            'PORefTextBox
            If .JobID IsNot Nothing Then .PORefTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.Job.Fields.POREF, True)
            'ProductionYearTextBox
            If .JobID IsNot Nothing Then .ProductionYearTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.Job.Fields.PRODUCTIONYEAR, True)
            'QuoteNoTextTextBox
            If .JobID IsNot Nothing Then .QuoteNoTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.Job.Fields.QUOTENOTEXT, True)
            'QuotePriceTextBox
            If .JobID IsNot Nothing Then .QuotePriceTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(DAL.Silos.Job.Fields.QUOTEPRICE, True)
            'StartDateDatePicker
            If .JobID IsNot Nothing Then .StartDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of DateTime?)(DAL.Silos.Job.Fields.STARTDATE, True)
            'TargetCompletionDateDatePicker
            If .JobID IsNot Nothing Then .TargetCompletionDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of DateTime?)(DAL.Silos.Job.Fields.TARGETCOMPLETIONDATE, True)
            'TotalOptionPriceExcVATTextBox
            If .JobID IsNot Nothing Then .TotalOptionPriceExcVATTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(DAL.Silos.Job.Fields.TOTALOPTIONPRICEEXCVAT, True)
            'VehicleHeightTextBox
            If .JobID IsNot Nothing Then .VehicleHeightTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(DAL.Silos.Job.Fields.VEHICLEHEIGHT, True)
            'VehicleLengthTextBox
            If .JobID IsNot Nothing Then .VehicleLengthTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(DAL.Silos.Job.Fields.VEHICLELENGTH, True)
            'VehicleWidthTextBox
            If .JobID IsNot Nothing Then .VehicleWidthTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(DAL.Silos.Job.Fields.VEHICLEWIDTH, True)
            'WidthDimensionTypeIDComboBox
            SCREENDATA.WidthDimensionTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.DimensionType.Get()
            ' Third DimensionType fetch, same shape as the height unit block.
            If Not SCREENDATA.WidthDimensionTypeIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.WidthDimensionTypeIDComboBox_CACHEITEM, False)
            .WidthDimensionTypeIDComboBox.Initialize(SCREENDATA.WidthDimensionTypeIDComboBox_CACHEITEM.Data, DAL.Silos.DimensionType.Fields.DIMENSIONTYPEID, DAL.Silos.DimensionType.Fields.DIMENSIONTYPENAME)
            ' Width unit selection from the record, as with height and length.
            If .JobID IsNot Nothing Then .WidthDimensionTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.Job.Fields.WIDTHDIMENSIONTYPEID, True)
            'AdditionalNotesTextBox
            If .JobID IsNot Nothing Then .AdditionalNotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.Job.Fields.ADDITIONALNOTES, True)
            '. . . . . . . . 
            ' ClientContactIDComboBox
            If .ClientIDComboBox.SelectedValue IsNot Nothing Then
                ' The contact combo depends on the client, so this block runs after the client
                ' value is in place. For example, an existing job with client 12 loads the
                ' contacts of client 12 and marks the combo Enabled. With no client selected the
                ' combo is marked Disabled and its list is not reloaded on this refresh.
                .ClientContactIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                ' The client ID goes first and the new-job flag third; the other two arguments are
                ' Nothing.
                SCREENDATA.ClientContactIDComboBox_CACHEITEM = RENNONOR.DataLayer.Contact_SimpleList.Get(.ClientIDComboBox.SelectedValue, Nothing, .JobID Is Nothing, Nothing)
                If Not SCREENDATA.ClientContactIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.ClientContactIDComboBox_CACHEITEM, False)
                .ClientContactIDComboBox.Initialize(SCREENDATA.ClientContactIDComboBox_CACHEITEM.Data, DAL.Silos.Contact_SimpleList.Fields.CONTACTID, DAL.Silos.Contact_SimpleList.Fields.CONTACTSHORTNAME)
            Else
                .ClientContactIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
            End If
            ' Sits outside the If, so an existing job assigns its stored contact ID even when no
            ' client is selected and the combo was marked Disabled.
            If .JobID IsNot Nothing Then .ClientContactIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.Job.Fields.CLIENTCONTACTID, True)


            ' VehicleModelIDComboBox
            If .ManufacturerIDComboBox.SelectedValue IsNot Nothing Then
                ' The same dependency as the contact combo, this time on the manufacturer. With a
                ' manufacturer the combo is Enabled and its models are loaded; without one it is
                ' Disabled and its list is not reloaded.
                .VehicleModelIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                ' Argument order differs from the contact fetch: the new-job flag comes first,
                ' then the manufacturer ID.
                SCREENDATA.VehicleModelIDComboBox_CACHEITEM = RENNONOR.DataLayer.VehicleModel.Get(.JobID Is Nothing, .ManufacturerIDComboBox.SelectedValue)
                If Not SCREENDATA.VehicleModelIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.VehicleModelIDComboBox_CACHEITEM, False)
                .VehicleModelIDComboBox.Initialize(SCREENDATA.VehicleModelIDComboBox_CACHEITEM.Data, DAL.Silos.VehicleModel.Fields.VEHICLEMODELID, DAL.Silos.VehicleModel.Fields.VEHICLEMODELNAME)
            Else
                .VehicleModelIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
            End If
            ' Like the contact ID, the stored model ID is assigned whether or not a manufacturer
            ' is selected.
            If .JobID IsNot Nothing Then .VehicleModelIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.Job.Fields.VEHICLEMODELID, True)


            Finally
            ' Runs on every exit: the normal end, the abort Exit Sub, and any ScreenDataException
            ' thrown by a fetch.
            WFSV.IsSuppressEvents = False
            End Try
            ' Reached only when the refresh completes. Values just loaded from the record count as
            ' unedited.
            IsDirty = False
        End With
    End Sub

#End Region

#Region "SetControlInitialValues()"

    ''' <summary>
    ''' Records the current start and target completion dates as their InitialValue. Main_PreSave
    ''' runs min/max checks on a date only when it differs from this snapshot, so a stored date
    ''' outside the allowed range can be saved unchanged. Call it after RefreshControls so the
    ''' snapshot holds the loaded values.
    ''' </summary>
    Public Sub SetControlInitialValues()
        With _cfg.Fields
            .StartDateDatePicker.InitialValue = .StartDateDatePicker.Value
            .TargetCompletionDateDatePicker.InitialValue = .TargetCompletionDateDatePicker.Value
        End With
    End Sub

#End Region

#Region "Refresh_JobItemGrid()"

    ''' <summary>
    ''' For a saved job, fetches the item rows, adds the five sync columns and merges in any rows
    ''' left in ErrorData by a failed JobItemGrid_Save. It then passes the table to the grid and
    ''' enables it. For an unsaved job the grid is hidden. Permissions are applied in both cases.
    ''' </summary>
    Public Sub Refresh_JobItemGrid()
        With _cfg.Fields
            ' The ItemTypeID column's list is set whatever the JobID, and before any grid data is
            ' loaded.
            RefreshGridCombos_JobItemGrid()
            If .JobID IsNot Nothing Then
                ' . . . . . . . . . . . . . . . . . . . . . . .
                'If there is an ErrorData table then an attempt has
                'already been made to save this grid but some errors occured
                RefreshGridCombos_JobItemGrid()
                ' Item rows for this job only. A failed fetch throws before any grid state
                ' changes.
                JobItemGrid_DATA.CacheItem = RENNONOR.DataLayer.JobItem.Get(.JobID)
                If Not JobItemGrid_DATA.CacheItem.Success Then Throw New ScreenDataException(JobItemGrid_DATA.CacheItem, False)

                .JobItemGrid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                ' GridData is the table held by the cache item, so the columns below are added to
                ' that table.
                Dim GridData As DataTable = JobItemGrid_DATA.CacheItem.Data
                ' ADD Sync columns
                GridData.Columns.Add(New DataColumn(Fields.JobItemGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                ' With these defaults, each loaded row starts as valid, not deleted, unchanged,
                ' unflagged and with empty error text. Together with the column on the line above,
                ' these are the columns the save method filters on and writes errors into.
                GridData.Columns.Add(New DataColumn(Fields.JobItemGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                GridData.Columns.Add(New DataColumn(Fields.JobItemGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                GridData.Columns.Add(New DataColumn(Fields.JobItemGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                GridData.Columns.Add(New DataColumn(Fields.JobItemGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})
                ' ErrorData is filled by JobItemGrid_Save with the rows whose delete or save
                ' failed. If it holds rows, the user's failed edits are laid back over the fresh
                ' data so they can be corrected.
                If .JobItemGrid.ErrorData IsNot Nothing Then
                    ' ADD ROWS from ErrorData grid
                    Dim rowData As New List(Of String)
                    For Each errorRow As DataRow In .JobItemGrid.ErrorData.Rows
                        ' A row with a JobItemID came from an existing record. A row without one
                        ' was a new row that failed to insert.
                        Dim nullable = errorRow.Field(Of Integer?)(Fields.JobItemGrid_Columns.JobItemID.ColumnName)
                        If nullable.HasValue Then
                            ' MATCH THE ROWS AND UPDATE THE DATA GRID WITH THE INFO FROM THE ERROR GRID
                            Dim MatchingRows = From row As DataRow In GridData.Rows Select row Where (row.Field(Of Integer?)(Fields.JobItemGrid_Columns.JobItemID.ColumnName) = nullable)
                            Dim updatedErrorRows = From row In MatchingRows Select row
                            ' ItemArray copies values by position, so this relies on ErrorData
                            ' having the same column order as GridData. The save method builds it
                            ' by cloning the grid's table. The fresh row then carries the user's
                            ' values, error flag and error text.
                            If Not updatedErrorRows.Any Then rowData.Add($"{Fields.JobItemGrid_Columns.JobItemID.ColumnName}: {nullable}{vbNewLine}{errorRow.Field(Of String)(Fields.JobItemGrid_Columns.COLUMN_ERRORTEXT.ColumnName)}") Else GridData.Rows(GridData.Rows.IndexOf(updatedErrorRows(0))).ItemArray = errorRow.ItemArray
                        Else
                            ' A new row has nothing to match, so it is re-added as a fresh row.
                            ' InsertAt 0 puts each one at the top, which reverses their order:
                            ' failed new rows A then B end up as B, A.
                            Dim newrow As DataRow = GridData.NewRow
                            newrow.ItemArray = errorRow.ItemArray
                            GridData.Rows.InsertAt(newrow, 0)
                        End If
                    Next
                    ' One message lists every unmatched error as the ID, then its error text, with
                    ' entries separated by new lines.
                    If rowData.Count > 0 Then MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine}{vbNewLine}Rows affected:{vbNewLine}{vbNewLine}{String.Join(vbNewLine, rowData.ToArray())}", False)
                    ' Compares the error rows shown on the grid with those that could not be
                    ' matched. With 3 error rows and 1 unmatched, 3 > 1, so the error button
                    ' column is Disabled and the grid stays dirty. With all 3 unmatched, 3 > 3 is
                    ' False, so the column is Hidden and the grid is clean.
                    If .JobItemGrid.ErrorData.Rows.Count > rowData.Count Then
                        Fields.JobItemGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                    Else
                        Fields.JobItemGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
                    End If
                    ' Adding rows is switched off while failed rows are on display; the branch
                    ' without errors switches it back on.
                    .JobItemGrid.IsInsertable = False
                    ' A dirty grid means the next JobItemGrid_Save runs again for the merged rows.
                    .JobItemGrid.IsDirty = .JobItemGrid.ErrorData.Rows.Count > rowData.Count
                Else
                    ' With no failed save to show, the error button column is hidden, inserting is
                    ' allowed and the grid starts clean.
                    Fields.JobItemGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
                    .JobItemGrid.IsInsertable = True
                    .JobItemGrid.IsDirty = False
                End If
                ' Cleared once merged, so a later refresh shows plain data unless another save
                ' fails.
                .JobItemGrid.ErrorData = Nothing
                .JobItemGrid.RefreshGrid(GridData, Nothing) ' This takes care of checking and setting permissions as well
                ' Set after RefreshGrid. This Enabled and the Hidden of the unsaved-job branch
                ' decide what ApplyPermissionType applies at the end.
                .JobItemGrid.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
            Else
                ' . . . . .
                'Record hasn't been saved yet
                .JobItemGrid.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
            End If
            ' APPLY PERMISSIONS
            .JobItemGrid.ControlPermissions.ApplyPermissionType()
        End With
    End Sub

#End Region

#Region "Refresh_JobOptionGrid()"

    ''' <summary>
    ''' Follows the same flow as Refresh_JobItemGrid for the option grid, matching rows by
    ''' JobOptionID. It sets no combo column data before loading.
    ''' </summary>
    Public Sub Refresh_JobOptionGrid()
        With _cfg.Fields
            If .JobID IsNot Nothing Then
                ' . . . . . . . . . . . . . . . . . . . . . . .
                'If there is an ErrorData table then an attempt has
                'already been made to save this grid but some errors occured
                JobOptionGrid_DATA.CacheItem = RENNONOR.DataLayer.JobOption.Get(.JobID)
                ' A failed fetch throws before any permission or grid state changes.
                If Not JobOptionGrid_DATA.CacheItem.Success Then Throw New ScreenDataException(JobOptionGrid_DATA.CacheItem, False)

                .JobOptionGrid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                ' As in the item grid, the sync columns are added to the cache item's own table.
                Dim GridData As DataTable = JobOptionGrid_DATA.CacheItem.Data
                ' ADD Sync columns
                GridData.Columns.Add(New DataColumn(Fields.JobOptionGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                GridData.Columns.Add(New DataColumn(Fields.JobOptionGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                GridData.Columns.Add(New DataColumn(Fields.JobOptionGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                GridData.Columns.Add(New DataColumn(Fields.JobOptionGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                GridData.Columns.Add(New DataColumn(Fields.JobOptionGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})
                ' ErrorData here holds option rows whose delete or save failed in
                ' JobOptionGrid_Save.
                If .JobOptionGrid.ErrorData IsNot Nothing Then
                    ' ADD ROWS from ErrorData grid
                    Dim rowData As New List(Of String)
                    For Each errorRow As DataRow In .JobOptionGrid.ErrorData.Rows
                        ' A row with a JobOptionID came from an existing record. A row without one
                        ' was a new row that failed to insert.
                        Dim nullable = errorRow.Field(Of Integer?)(Fields.JobOptionGrid_Columns.JobOptionID.ColumnName)
                        If nullable.HasValue Then
                            ' MATCH THE ROWS AND UPDATE THE DATA GRID WITH THE INFO FROM THE ERROR GRID
                            Dim MatchingRows = From row As DataRow In GridData.Rows Select row Where (row.Field(Of Integer?)(Fields.JobOptionGrid_Columns.JobOptionID.ColumnName) = nullable)
                            Dim updatedErrorRows = From row In MatchingRows Select row
                            ' A matched row takes all values of the error row by position. An
                            ' unmatched one is queued with its ID and error text for the message.
                            If Not updatedErrorRows.Any Then rowData.Add($"{Fields.JobOptionGrid_Columns.JobOptionID.ColumnName}: {nullable}{vbNewLine}{errorRow.Field(Of String)(Fields.JobOptionGrid_Columns.COLUMN_ERRORTEXT.ColumnName)}") Else GridData.Rows(GridData.Rows.IndexOf(updatedErrorRows(0))).ItemArray = errorRow.ItemArray
                        Else
                            Dim newrow As DataRow = GridData.NewRow
                            newrow.ItemArray = errorRow.ItemArray
                            ' Failed new rows go to the top, in reverse of their ErrorData order.
                            GridData.Rows.InsertAt(newrow, 0)
                        End If
                    Next
                    If rowData.Count > 0 Then MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine}{vbNewLine}Rows affected:{vbNewLine}{vbNewLine}{String.Join(vbNewLine, rowData.ToArray())}", False)
                    ' As in the item grid: the error button column is Disabled and the grid dirty
                    ' only if at least one error row was placed on the grid.
                    If .JobOptionGrid.ErrorData.Rows.Count > rowData.Count Then
                        Fields.JobOptionGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                    Else
                        Fields.JobOptionGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
                    End If
                    .JobOptionGrid.IsInsertable = False
                    ' True only when some error rows were matched or re-added, so a following save
                    ' retries them.
                    .JobOptionGrid.IsDirty = .JobOptionGrid.ErrorData.Rows.Count > rowData.Count
                Else
                    Fields.JobOptionGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
                    .JobOptionGrid.IsInsertable = True
                    .JobOptionGrid.IsDirty = False
                End If
                ' Cleared after the merge so the same errors are not merged a second time.
                .JobOptionGrid.ErrorData = Nothing
                .JobOptionGrid.RefreshGrid(GridData, Nothing) ' This takes care of checking and setting permissions as well
                ' Enabled only for a saved job. The else branch hides the grid until the job has
                ' an ID.
                .JobOptionGrid.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
            Else
                ' . . . . .
                'Record hasn't been saved yet
                .JobOptionGrid.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
            End If
            ' APPLY PERMISSIONS
            .JobOptionGrid.ControlPermissions.ApplyPermissionType()
        End With
    End Sub

#End Region

#Region "RefreshGridCombos_JobItemGrid()"

    ''' <summary>
    ''' Fetches item types with False as the one argument and sets them as the list for the grid's
    ''' ItemTypeID column. A failed fetch throws before the grid is touched.
    ''' </summary>
    Private Sub RefreshGridCombos_JobItemGrid()
        With _cfg.Fields
            'ItemTypeID
            JobItemGrid_DATA.ItemTypeID_CACHEITEM = RENNONOR.DataLayer.ItemType.Get(False)
            If Not JobItemGrid_DATA.ItemTypeID_CACHEITEM.Success Then Throw New ScreenDataException(JobItemGrid_DATA.ItemTypeID_CACHEITEM, False)
            ' A failed cache item has already thrown above, so this passes the fetched table.
            .JobItemGrid.SetComboData(Fields.JobItemGrid_Columns.ItemTypeID, JobItemGrid_DATA.ItemTypeID_CACHEITEM?.Data)
        End With
    End Sub

#End Region

#Region "GetScreenSubTitle()"

    ''' <summary>
    ''' Returns the JobFullName read from the record during RefreshControls. For a new job it is
    ''' Nothing after the first-load reset.
    ''' </summary>
    Public Function GetScreenSubTitle() As String
        Return _cfg.Fields.JobFullName
    End Function

#End Region

#Region "JobCardTab_BindReport()"

    ''' <summary>
    ''' Builds the job card report for the current JobID. A CacheItemException during construction
    ''' is caught here: the report is left as Nothing and the exception's user message is shown
    ''' instead of being raised.
    ''' </summary>
    Public Sub JobCardTab_BindReport()
        With _cfg.Fields
            Try
                ' Passes .JobID as it stands, including Nothing for an unsaved job.
                .JobCard_TabReport = New Report(.JobID)
            Catch ex As CacheItemException
                .JobCard_TabReport = Nothing
                MessageBoxHelper.ShowOK(ex.UserErrorMessage, False)
            End Try
        End With
    End Sub

#End Region

#Region "Main_PreSave()"

    ''' <summary>
    ''' Runs every range check before showing anything, so all problems appear in one message box.
    ''' Returns True only when no message was added. A blank field skips both of its checks, so
    ''' empty values always pass.
    ''' </summary>
    Public Function Main_PreSave() As Boolean
        With _cfg.Fields
            Dim userErrorMessages As New List(Of String)
            ' Each numeric field is tested against its own control's MinValue and MaxValue. A
            ' value can fail at most one of the pair.
            If .GVWTextBox.Value IsNot Nothing AndAlso .GVWTextBox.Value < .GVWTextBox.MinValue Then userErrorMessages.Add($"* GVW (tonnes) is less than the minimum value ({.GVWTextBox.MinValue})")
            If .GVWTextBox.Value IsNot Nothing AndAlso .GVWTextBox.Value > .GVWTextBox.MaxValue Then userErrorMessages.Add($"* GVW (tonnes) is greater than the maximum value ({.GVWTextBox.MaxValue})")
            If .JobPriceTextBox.Value IsNot Nothing AndAlso .JobPriceTextBox.Value < .JobPriceTextBox.MinValue Then userErrorMessages.Add($"* Current Price is less than the minimum value ({.JobPriceTextBox.MinValue})")
            If .JobPriceTextBox.Value IsNot Nothing AndAlso .JobPriceTextBox.Value > .JobPriceTextBox.MaxValue Then userErrorMessages.Add($"* Current Price is greater than the maximum value ({.JobPriceTextBox.MaxValue})")
            If .NoOfAxlesTextBox.Value IsNot Nothing AndAlso .NoOfAxlesTextBox.Value < .NoOfAxlesTextBox.MinValue Then userErrorMessages.Add($"* No Of Axles is less than the minimum value ({.NoOfAxlesTextBox.MinValue})")
            If .NoOfAxlesTextBox.Value IsNot Nothing AndAlso .NoOfAxlesTextBox.Value > .NoOfAxlesTextBox.MaxValue Then userErrorMessages.Add($"* No Of Axles is greater than the maximum value ({.NoOfAxlesTextBox.MaxValue})")
            If .ProductionYearTextBox.Value IsNot Nothing AndAlso .ProductionYearTextBox.Value < .ProductionYearTextBox.MinValue Then userErrorMessages.Add($"* Production Year is less than the minimum value ({.ProductionYearTextBox.MinValue})")
            If .ProductionYearTextBox.Value IsNot Nothing AndAlso .ProductionYearTextBox.Value > .ProductionYearTextBox.MaxValue Then userErrorMessages.Add($"* Production Year is greater than the maximum value ({.ProductionYearTextBox.MaxValue})")
            ' Dates are checked only when they differ from the InitialValue snapshot. A stored
            ' start date below MinValue passes if left untouched. Changing it to another date
            ' below MinValue adds this message.
            If .StartDateDatePicker.Value IsNot Nothing AndAlso Not .StartDateDatePicker.Value.Equals(.StartDateDatePicker.InitialValue) AndAlso .StartDateDatePicker.Value < .StartDateDatePicker.MinValue Then userErrorMessages.Add($"* Start Date is before the minimum date ({.StartDateDatePicker.MinValue:dd/MM/yyyy})")
            If .StartDateDatePicker.Value IsNot Nothing AndAlso Not .StartDateDatePicker.Value.Equals(.StartDateDatePicker.InitialValue) AndAlso .StartDateDatePicker.Value > .StartDateDatePicker.MaxValue Then userErrorMessages.Add($"* Start Date is after the maximum date ({.StartDateDatePicker.MaxValue:dd/MM/yyyy})")
            ' Same snapshot rule for the target completion date. Messages show the limit formatted
            ' as day/month/year.
            If .TargetCompletionDateDatePicker.Value IsNot Nothing AndAlso Not .TargetCompletionDateDatePicker.Value.Equals(.TargetCompletionDateDatePicker.InitialValue) AndAlso .TargetCompletionDateDatePicker.Value < .TargetCompletionDateDatePicker.MinValue Then userErrorMessages.Add($"* Completion Date Target is before the minimum date ({.TargetCompletionDateDatePicker.MinValue:dd/MM/yyyy})")
            If .TargetCompletionDateDatePicker.Value IsNot Nothing AndAlso Not .TargetCompletionDateDatePicker.Value.Equals(.TargetCompletionDateDatePicker.InitialValue) AndAlso .TargetCompletionDateDatePicker.Value > .TargetCompletionDateDatePicker.MaxValue Then userErrorMessages.Add($"* Completion Date Target is after the maximum date ({.TargetCompletionDateDatePicker.MaxValue:dd/MM/yyyy})")
            If .VehicleHeightTextBox.Value IsNot Nothing AndAlso .VehicleHeightTextBox.Value < .VehicleHeightTextBox.MinValue Then userErrorMessages.Add($"* Height (mm) is less than the minimum value ({.VehicleHeightTextBox.MinValue})")
            If .VehicleHeightTextBox.Value IsNot Nothing AndAlso .VehicleHeightTextBox.Value > .VehicleHeightTextBox.MaxValue Then userErrorMessages.Add($"* Height (mm) is greater than the maximum value ({.VehicleHeightTextBox.MaxValue})")
            If .VehicleLengthTextBox.Value IsNot Nothing AndAlso .VehicleLengthTextBox.Value < .VehicleLengthTextBox.MinValue Then userErrorMessages.Add($"* Length (mm) is less than the minimum value ({.VehicleLengthTextBox.MinValue})")
            If .VehicleLengthTextBox.Value IsNot Nothing AndAlso .VehicleLengthTextBox.Value > .VehicleLengthTextBox.MaxValue Then userErrorMessages.Add($"* Length (mm) is greater than the maximum value ({.VehicleLengthTextBox.MaxValue})")
            If .VehicleWidthTextBox.Value IsNot Nothing AndAlso .VehicleWidthTextBox.Value < .VehicleWidthTextBox.MinValue Then userErrorMessages.Add($"* Width (mm) is less than the minimum value ({.VehicleWidthTextBox.MinValue})")
            If .VehicleWidthTextBox.Value IsNot Nothing AndAlso .VehicleWidthTextBox.Value > .VehicleWidthTextBox.MaxValue Then userErrorMessages.Add($"* Width (mm) is greater than the maximum value ({.VehicleWidthTextBox.MaxValue})")

            ' All messages are joined with new lines into a single box shown before the return.
            If userErrorMessages.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbNewLine, userErrorMessages), False)
            Return userErrorMessages.Count = 0
        End With
    End Function

#End Region

#Region "JobItem_PreSave()"

    ''' <summary>
    ''' Built like Main_PreSave but adds no checks. The list is always empty, so it shows nothing
    ''' and returns True.
    ''' </summary>
    Public Function JobItem_PreSave() As Boolean
        With _cfg.Fields
            Dim userErrorMessages As New List(Of String)
            If userErrorMessages.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbNewLine, userErrorMessages), False)
            Return userErrorMessages.Count = 0
        End With
    End Function

#End Region

#Region "Main_Save()"

    ''' <summary>
    ''' Sends every editable field to Job.Save in one call, with .JobID Nothing for an unsaved job.
    ''' On success the returned value becomes .JobID, so later refreshes and saves treat the screen
    ''' as an existing job. Read-only values such as prices from the quote and totals are not sent.
    ''' </summary>
    Public Function Main_Save() As Boolean
        With _cfg.Fields
            Dim Result As ProcResult = RENNONOR.DataLayer.Job.Save(
            .AdditionalNotesTextBox.Value,
            .BuildTypeIDComboBox.SelectedValue,
            .CabTypeIDComboBox.SelectedValue,
            .ChassisColourTextBox.Value,
            .ChassisNoTextBox.Value,
            .ClientContactIDComboBox.SelectedValue,
            .ClientIDComboBox.SelectedValue,
            .EndClientIDComboBox.SelectedValue,
            .FileLocationTextBox.Value,
            .GVWTextBox.Value,
            .HeightDimensionTypeIDComboBox.SelectedValue,
            .IsNextJobBatchCheckBox.IsChecked.Value,
            .IsReadyToPurchaseCheckBox.IsChecked.Value,
            .IsVehicleOnSiteCheckBox.IsChecked.Value,
            .JobByUIDComboBox.SelectedValue,
            .JobID,
            .JobPriceTextBox.Value,
            .LengthDimensionTypeIDComboBox.SelectedValue,
            .ManufacturerIDComboBox.SelectedValue,
            .NoOfAxlesTextBox.Value,
            .NotesTextBox.Value,
            .PORefTextBox.Value,
            .ProductionYearTextBox.Value,
            .StartDateDatePicker.Value,
            .TargetCompletionDateDatePicker.Value,
            .VehicleHeightTextBox.Value,
            .VehicleLengthTextBox.Value,
            .VehicleModelIDComboBox.SelectedValue,
            .VehicleWidthTextBox.Value,
            .WidthDimensionTypeIDComboBox.SelectedValue)
            If Result.Success Then
                ' Moves the screen from new-job mode to existing-job mode: the grids can now load,
                ' and later saves pass this ID.
                .JobID = Result.ReturnValue
                IsDirty = False
            Else
                ' Only failures flagged as not validation are logged. Every failure shows its user
                ' message and returns False.
                If Result.IsNotValidation Then MainForm.LogScreenProcResultError(Result)
                MessageBoxHelper.ShowOK(Result.UserErrorMessage, False)
            End If
            ' Copied whatever the outcome, so the flag always matches the latest save attempt.
            _cfg.HasRowVersionValidation = Result.HasRowVersionValidation
            Return Result.Success
        End With
    End Function

#End Region

#Region "JobItem_Save()"

    ''' <summary>
    ''' Sends the same job fields to Job.Save as Main_Save and handles failure the same way. It does
    ''' not copy the returned value into .JobID.
    ''' </summary>
    Public Function JobItem_Save() As Boolean
        With _cfg.Fields
            Dim Result As ProcResult = RENNONOR.DataLayer.Job.Save(
            .AdditionalNotesTextBox.Value,
            .BuildTypeIDComboBox.SelectedValue,
            .CabTypeIDComboBox.SelectedValue,
            .ChassisColourTextBox.Value,
            .ChassisNoTextBox.Value,
            .ClientContactIDComboBox.SelectedValue,
            .ClientIDComboBox.SelectedValue,
            .EndClientIDComboBox.SelectedValue,
            .FileLocationTextBox.Value,
            .GVWTextBox.Value,
            .HeightDimensionTypeIDComboBox.SelectedValue,
            .IsNextJobBatchCheckBox.IsChecked.Value,
            .IsReadyToPurchaseCheckBox.IsChecked.Value,
            .IsVehicleOnSiteCheckBox.IsChecked.Value,
            .JobByUIDComboBox.SelectedValue,
            .JobID,
            .JobPriceTextBox.Value,
            .LengthDimensionTypeIDComboBox.SelectedValue,
            .ManufacturerIDComboBox.SelectedValue,
            .NoOfAxlesTextBox.Value,
            .NotesTextBox.Value,
            .PORefTextBox.Value,
            .ProductionYearTextBox.Value,
            .StartDateDatePicker.Value,
            .TargetCompletionDateDatePicker.Value,
            .VehicleHeightTextBox.Value,
            .VehicleLengthTextBox.Value,
            .VehicleModelIDComboBox.SelectedValue,
            .VehicleWidthTextBox.Value,
            .WidthDimensionTypeIDComboBox.SelectedValue)
            If Result.Success Then
                IsDirty = False
            Else
                If Result.IsNotValidation Then MainForm.LogScreenProcResultError(Result)
                MessageBoxHelper.ShowOK(Result.UserErrorMessage, False)
            End If
            ' Copied whatever the outcome, as in Main_Save.
            _cfg.HasRowVersionValidation = Result.HasRowVersionValidation
            Return Result.Success
        End With
    End Function

#End Region

#Region "JobItemGrid_Save()"

    ''' <summary>
    ''' Does nothing unless the grid is dirty. Deletes flagged rows first, then saves changed rows
    ''' not flagged deleted. Each failure gets its error text and flag set and is copied into
    ''' ErrorData, which Refresh_JobItemGrid later merges back. The result is the grid's IsSuccess
    ''' after the counts are tallied.
    ''' </summary>
    Public Function JobItemGrid_Save() As Boolean
        Try
            With _cfg.Fields
                If .JobItemGrid.IsDirty Then
                    ' Counts restart at zero on each save, so SuccessCount and ErrorCount cover
                    ' only this attempt.
                    .JobItemGrid.ResetCounts()

                    ' Delete removed rows
                    For Each deletedRow As DataRow In From row As DataRow In .JobItemGrid.Data Where row.Field(Of Boolean?)(Fields.JobItemGrid_Columns.COLUMN_ISDELETED.ColumnName) Select row
                        ' Runs before the save loop, whose filter skips rows flagged deleted. A
                        ' row that was both changed and deleted is therefore only deleted.
                        Dim ProcResult As ProcResult = RENNONOR.DataLayer.JobItem.Delete(deletedRow.Field(Of Integer?)(DAL.Silos.JobItem.Fields.JOBITEMID))
                        If Not ProcResult.Success Then
                            If ProcResult.IsNotValidation Then MainForm.LogScreenProcResultError(ProcResult)
                            ' The error text and flag are written on the grid row before it is
                            ' imported, so the copy in ErrorData carries them.
                            deletedRow.SetField(Fields.JobItemGrid_Columns.COLUMN_ERRORTEXT.ColumnName, ProcResult.UserErrorMessage)
                            deletedRow.SetField(Fields.JobItemGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                            ' ErrorData is created on the first failure as an empty clone with the
                            ' grid's columns. Each failed row is then imported with its values.
                            If .JobItemGrid.ErrorData Is Nothing Then .JobItemGrid.ErrorData = .JobItemGrid.Data.Clone()
                            .JobItemGrid.ErrorData.ImportRow(deletedRow)
                            .JobItemGrid.ErrorCount += 1
                        Else
                            .JobItemGrid.SuccessCount += 1
                        End If
                    Next deletedRow

                    ' Insert/Update remaining rows
                    For Each changedRow As DataRow In From row As DataRow In .JobItemGrid.Data Where row.Field(Of Boolean?)(Fields.JobItemGrid_Columns.COLUMN_HASCHANGED.ColumnName) = True AndAlso row.Field(Of Boolean?)(Fields.JobItemGrid_Columns.COLUMN_ISDELETED.ColumnName) <> True Select row
                        ' JobItemID Nothing is passed for a row that was never saved. The other
                        ' values come from the row as edited in the grid.
                        Dim ProcResult As ProcResult = RENNONOR.DataLayer.JobItem.Save(changedRow.Field(Of Integer?)(DAL.Silos.JobItem.Fields.ITEMTYPEID),
                        changedRow.Field(Of Integer?)(DAL.Silos.JobItem.Fields.JOBID),
                        changedRow.Field(Of Integer?)(DAL.Silos.JobItem.Fields.JOBITEMID),
                        changedRow.Field(Of String)(DAL.Silos.JobItem.Fields.NOTES))
                        If Not ProcResult.Success Then
                            If ProcResult.IsNotValidation Then MainForm.LogScreenProcResultError(ProcResult)
                            changedRow.SetField(Fields.JobItemGrid_Columns.COLUMN_ERRORTEXT.ColumnName, ProcResult.UserErrorMessage)
                            changedRow.SetField(Fields.JobItemGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                            ' Shares the same ErrorData table as the delete failures above, so
                            ' both kinds of failure are merged on the next refresh.
                            If .JobItemGrid.ErrorData Is Nothing Then .JobItemGrid.ErrorData = .JobItemGrid.Data.Clone()
                            .JobItemGrid.ErrorData.ImportRow(changedRow)
                            .JobItemGrid.ErrorCount += 1
                        Else
                            .JobItemGrid.SuccessCount += 1
                        End If
                    Next changedRow

                End If
                ' With a clean grid nothing is sent and IsSuccess is read as it stands.
                Return .JobItemGrid.IsSuccess
            End With
        Finally
            ' Nothing
        End Try
    End Function

#End Region

#Region "JobOptionGrid_Save()"

    ''' <summary>
    ''' Same delete-then-save flow as JobItemGrid_Save for the option grid. Rows are keyed by
    ''' JobOptionID, and the price goes with each save.
    ''' </summary>
    Public Function JobOptionGrid_Save() As Boolean
        Try
            With _cfg.Fields
                If .JobOptionGrid.IsDirty Then
                    .JobOptionGrid.ResetCounts()

                    ' Delete removed rows
                    For Each deletedRow As DataRow In From row As DataRow In .JobOptionGrid.Data Where row.Field(Of Boolean?)(Fields.JobOptionGrid_Columns.COLUMN_ISDELETED.ColumnName) Select row
                        ' Rows flagged deleted are sent first, so a changed row that was also
                        ' deleted is never saved.
                        Dim ProcResult As ProcResult = RENNONOR.DataLayer.JobOption.Delete(deletedRow.Field(Of Integer?)(DAL.Silos.JobOption.Fields.JOBOPTIONID))
                        If Not ProcResult.Success Then
                            If ProcResult.IsNotValidation Then MainForm.LogScreenProcResultError(ProcResult)
                            deletedRow.SetField(Fields.JobOptionGrid_Columns.COLUMN_ERRORTEXT.ColumnName, ProcResult.UserErrorMessage)
                            deletedRow.SetField(Fields.JobOptionGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                            ' Created on the first failure as an empty clone of the grid's table,
                            ' keeping the column order Refresh_JobOptionGrid relies on.
                            If .JobOptionGrid.ErrorData Is Nothing Then .JobOptionGrid.ErrorData = .JobOptionGrid.Data.Clone()
                            .JobOptionGrid.ErrorData.ImportRow(deletedRow)
                            .JobOptionGrid.ErrorCount += 1
                        Else
                            .JobOptionGrid.SuccessCount += 1
                        End If
                    Next deletedRow

                    ' Insert/Update remaining rows
                    For Each changedRow As DataRow In From row As DataRow In .JobOptionGrid.Data Where row.Field(Of Boolean?)(Fields.JobOptionGrid_Columns.COLUMN_HASCHANGED.ColumnName) = True AndAlso row.Field(Of Boolean?)(Fields.JobOptionGrid_Columns.COLUMN_ISDELETED.ColumnName) <> True Select row
                        ' Sends the job ID, the option ID (Nothing for a new row), the notes and
                        ' the price excluding VAT from the edited row.
                        Dim ProcResult As ProcResult = RENNONOR.DataLayer.JobOption.Save(changedRow.Field(Of Integer?)(DAL.Silos.JobOption.Fields.JOBID),
                        changedRow.Field(Of Integer?)(DAL.Silos.JobOption.Fields.JOBOPTIONID),
                        changedRow.Field(Of String)(DAL.Silos.JobOption.Fields.NOTES),
                        changedRow.Field(Of Decimal?)(DAL.Silos.JobOption.Fields.PRICEEXCVAT))
                        If Not ProcResult.Success Then
                            If ProcResult.IsNotValidation Then MainForm.LogScreenProcResultError(ProcResult)
                            changedRow.SetField(Fields.JobOptionGrid_Columns.COLUMN_ERRORTEXT.ColumnName, ProcResult.UserErrorMessage)
                            changedRow.SetField(Fields.JobOptionGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                            ' Failed saves share ErrorData with failed deletes, and both are
                            ' merged back on the next refresh.
                            If .JobOptionGrid.ErrorData Is Nothing Then .JobOptionGrid.ErrorData = .JobOptionGrid.Data.Clone()
                            .JobOptionGrid.ErrorData.ImportRow(changedRow)
                            .JobOptionGrid.ErrorCount += 1
                        Else
                            .JobOptionGrid.SuccessCount += 1
                        End If
                    Next changedRow

                End If
                ' Reports IsSuccess from the counts gathered above, or its existing state if the
                ' grid was clean.
                Return .JobOptionGrid.IsSuccess
            End With
        Finally
            ' Nothing
        End Try
    End Function

#End Region

#Region "Delete()"

    ''' <summary>
    ''' Deletes the job by .JobID and returns True on success. A failure logs only non-validation
    ''' errors, always shows the user message and returns False. Screen fields are left unchanged
    ''' either way.
    ''' </summary>
    Public Function Delete() As Boolean
        Dim Result As ProcResult = RENNONOR.DataLayer.Job.Delete(_cfg.Fields.JobID)
        If Result.Success Then
            Return True
        Else
            If Result.IsNotValidation Then MainForm.LogScreenProcResultError(Result)
            MessageBoxHelper.ShowOK(Result.UserErrorMessage, False)
            Return False
        End If
    End Function

#End Region

End Class
End Namespace
