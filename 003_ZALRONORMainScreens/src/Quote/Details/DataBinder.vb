' Binds one quote record to a details screen and writes it back. RefreshControls loads the quote
' named by _cfg.Fields.QuoteID through RENNONOR.DataLayer into SCREENDATA, then fills each lookup
' combo and field, while the two grid refresh methods load the quote's items and options. State is
' shared through the Configuration given to the constructor, and fetched data is parked on
' SCREENDATA, QuoteItemGrid_DATA and QuoteOptionGrid_DATA. Main_PreSave checks value ranges, and
' Main_Save sends the header, whose returned ID becomes the QuoteID for later loads. The grid save
' methods copy failing rows into each grid's ErrorData, which the next grid refresh merges into
' freshly loaded rows and then clears.
Imports ZALRONOR.Common
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Silos
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Main.Screens.Quote.Details.Fields.QuoteItemGrid_Columns
Imports ZALRONOR.Main.Screens.Quote.Details.Fields.QuoteOptionGrid_Columns
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings

Namespace Quote.Details
''' <summary>
''' Keeps no record data of its own: controls, flags and grid state are reached through _cfg.Fields,
''' and loaded cache items are stored on SCREENDATA and the grid _DATA holders, so each method works
''' on whatever the previous call left there.
''' </summary>
Public Class DataBinder

#Region " FIELDS "

	''' <summary>
	''' Set once in the constructor and never replaced, though its Fields, flags and SpawnParameters
	''' are read and written by nearly every method here.
	''' </summary>
	Private ReadOnly _cfg As Configuration

#End Region

#Region " CONSTRUCTOR "

	''' <summary>
	''' Only stores the configuration and clears IsDirty; no data is fetched until RefreshControls
	''' runs.
	''' </summary>
	Public Sub New(configuration As Configuration)
		IsDirty = False
		_cfg = configuration

		IsDirty = False
	End Sub

#End Region

#Region " PROPERTIES "

    ''' <summary>
    ''' Every assignment in this class sets it to False: after a completed RefreshControls and after
    ''' a successful Main_Save or QuoteItem_Save.
    ''' </summary>
    Public Property IsDirty As Boolean

#End Region

#Region " LOAD SCREEN DATA "

	''' <summary>
	''' A missing QuoteID means a new, unsaved quote, so the cached record is cleared rather than
	''' fetched. Otherwise SCREENDATA.CacheItem is assigned only after both checks pass, so whenever
	''' QuoteID is set the later GetSingleValue calls read from a successful result holding exactly
	''' one row.
	''' </summary>
	Private Sub LoadScreenData()

		With _cfg.Fields

		    If .QuoteID Is Nothing Then
		        SCREENDATA.CacheItem = Nothing
		    Else
		        Dim cacheItem As CacheItem = RENNONOR.DataLayer.Quote.Get(.QuoteID)

		        ' The Boolean passed to ScreenDataException tells the two failures apart: False
		        ' for a failed fetch, True for a fetch that succeeded but did not return a single
		        ' row (for example a quote that has since been deleted and returns no rows).
		        If cacheItem.Success = False Then
		            Throw New Structures.ScreenDataException(cacheItem, False)
		        ElseIf cacheItem.IsSingleRow = False Then
		            Throw New Structures.ScreenDataException(cacheItem, True)
		        End If

		        SCREENDATA.CacheItem = cacheItem
		    End If
		End With
	End Sub

#End Region

#Region " REFRESH CONTROLS "

	''' <summary>
	''' Fills every header control in a fixed order: clear values on the first pass, load the quote,
	''' then for each lookup fetch its list, bind it, and select the stored ID. Dependent lists
	''' (contacts, vehicle models) are loaded only after their parent combo's value has been set
	''' earlier in the same pass.
	''' </summary>
	Public Sub RefreshControls()

		With _cfg.Fields

        ' Events are suppressed while values are pushed into the controls; the Finally block
        ' restores the flag even when a ScreenDataException escapes from one of the fetches below.
        WFSV.IsSuppressEvents = True
        Try
			
			' Initialise Values
			If _cfg.IsInitialised = False Then
                .ClientContactName = Nothing
                .IsSent = False
                .NotHasJob = False
                .QuoteFullName = Nothing
                .QuoteID = Nothing
                .QuoteStatusID = Nothing

                .AddedByUserDisplayNameTextBox.Value = Nothing
                .AddedDateTimeTextBox.Value = Nothing
                .BuildTypeIDComboBox.SelectedValue = Nothing
                .CabTypeIDComboBox.SelectedValue = Nothing
                .ClientIDComboBox.SelectedValue = Nothing
                .EndClientIDComboBox.SelectedValue = Nothing
                .FileLocationTextBox.Value = Nothing
                .GVWTextBox.Value = Nothing
                .HeightDimensionTypeIDComboBox.SelectedValue = Nothing
                .IVAPriceTextBox.Value = Nothing
                .LengthDimensionTypeIDComboBox.SelectedValue = Nothing
                .ManufacturerIDComboBox.SelectedValue = Nothing
                .NoOfAxlesTextBox.Value = Nothing
                .NotesTextBox.Value = Nothing
                .ProductionYearTextBox.Value = Nothing
                .QuoteByUIDComboBox.SelectedValue = Nothing
                .QuoteDateDatePicker.Value = Nothing
                .QuoteNoTextBox.Value = Nothing
                .QuoteStatusNameTextBox.Value = Nothing
                .SentDateTimeTextBox.Value = Nothing
                .TotalExcVATTextBox.Value = Nothing
                .VehicleHeightTextBox.Value = Nothing
                .VehicleLengthTextBox.Value = Nothing
                .VehicleQtyTextBox.Value = Nothing
                .VehicleWidthTextBox.Value = Nothing
                .VersionNoTextBox.Value = Nothing
                .WidthDimensionTypeIDComboBox.SelectedValue = Nothing
                .ClientContactIDComboBox.SelectedValue = Nothing
                .VehicleModelIDComboBox.SelectedValue = Nothing
                .EmailAddressTextBox.Value = Nothing
                .AdditionalNotesTextBox.Value = Nothing

				' Nothing here means the screen opens on a new quote, and every later branch tests
				' QuoteID to choose between loading stored values and applying defaults.
				.QuoteID = _cfg.SpawnParameters.QuoteID
			End If

			' Get displayed item
			LoadScreenData()

			' Abort, do not initialise any controls if the form is closing
			If _cfg.IsAbortAndClose Then
				' Leaving here still runs the Finally block that re-enables events, but skips the
				' IsDirty reset at the end of the method.
				Exit Sub
			End If

			' Initialise controls
			If .QuoteID Is Nothing Then
                ' do nothing
            Else
                ' These values are kept on Fields rather than in visible controls; they come from
                ' the same single-row cache item loaded above.
                .ClientContactName = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.Quote.Fields.ClientContactName, True)
                .IsSent = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.Quote.Fields.IsSent, True)
                .NotHasJob = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.Quote.Fields.NotHasJob, True)
            End If
            If .QuoteID Is Nothing Then
                ' A new quote gets its NotHasJob default only on the first pass, so a later
                ' refresh of the still-unsaved quote leaves the value alone.
                If _cfg.IsInitialised = False Then .NotHasJob = False
            End If
            If .QuoteID Is Nothing Then
                ' do nothing
            Else
                .QuoteFullName = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.Quote.Fields.QuoteFullName, True)
                .QuoteStatusID = SCREENDATA.CacheItem.GetSingleValue(Of Int32?)(Common.DAL.Silos.Quote.Fields.QuoteStatusID, True)

                .AddedByUserDisplayNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.Quote.Fields.AddedByUserDisplayName, True)
                .AddedDateTimeTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of DateTime?)(Common.DAL.Silos.Quote.Fields.AddedDateTime, True)
            End If
            ' Passes True only for a new quote, so the list requested can differ between new and
            ' existing quotes. The list is bound with Initialize before the stored ID is selected,
            ' so the selection is made against the loaded items.
            SCREENDATA.BuildTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.BuildType.Get(.QuoteID Is Nothing)
            ' A failed lookup fetch aborts the refresh with the fetch-failure form of
            ' ScreenDataException; every lookup below follows the same fetch, check, Initialize,
            ' select sequence.
            If SCREENDATA.BuildTypeIDComboBox_CACHEITEM.Success = False Then Throw New Structures.ScreenDataException(SCREENDATA.BuildTypeIDComboBox_CACHEITEM, False)

            .BuildTypeIDComboBox.Initialize(SCREENDATA.BuildTypeIDComboBox_CACHEITEM.Data, Common.DAL.Silos.BuildType.Fields.BuildTypeID, Common.DAL.Silos.BuildType.Fields.BuildTypeName)

            If .QuoteID Is Nothing Then
                ' do nothing
            Else
                .BuildTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Int32?)(Common.DAL.Silos.Quote.Fields.BuildTypeID, True)
            End If
            ' Cab types follow the build-type sequence: the new-quote flag goes to the fetch, and
            ' the stored CabTypeID is applied only for an existing quote.
            SCREENDATA.CabTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.CabType.Get(.QuoteID Is Nothing)
            If SCREENDATA.CabTypeIDComboBox_CACHEITEM.Success = False Then Throw New Structures.ScreenDataException(SCREENDATA.CabTypeIDComboBox_CACHEITEM, False)

            .CabTypeIDComboBox.Initialize(SCREENDATA.CabTypeIDComboBox_CACHEITEM.Data, Common.DAL.Silos.CabType.Fields.CabTypeID, Common.DAL.Silos.CabType.Fields.CabTypeName)

            If .QuoteID Is Nothing Then
                ' do nothing
            Else
                .CabTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Int32?)(Common.DAL.Silos.Quote.Fields.CabTypeID, True)
            End If
            ' The client list is loaded and selected here before the contact combo below, because
            ' the contact branch reads ClientIDComboBox.SelectedValue to decide whether to load
            ' contacts at all.
            SCREENDATA.ClientIDComboBox_CACHEITEM = RENNONOR.DataLayer.Client_SimpleList.Get(.QuoteID Is Nothing)
            If SCREENDATA.ClientIDComboBox_CACHEITEM.Success = False Then Throw New Structures.ScreenDataException(SCREENDATA.ClientIDComboBox_CACHEITEM, False)

            .ClientIDComboBox.Initialize(SCREENDATA.ClientIDComboBox_CACHEITEM.Data, Common.DAL.Silos.Client_SimpleList.Fields.ClientID, Common.DAL.Silos.Client_SimpleList.Fields.ClientName)

            If .QuoteID Is Nothing Then
                ' do nothing
            Else
                .ClientIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Int32?)(Common.DAL.Silos.Quote.Fields.ClientID, True)
            End If
            ' End clients use the same new-quote flag and are selected from the quote's
            ' EndClientID when one exists.
            SCREENDATA.EndClientIDComboBox_CACHEITEM = RENNONOR.DataLayer.EndClient.Get(.QuoteID Is Nothing)
            If SCREENDATA.EndClientIDComboBox_CACHEITEM.Success = False Then Throw New Structures.ScreenDataException(SCREENDATA.EndClientIDComboBox_CACHEITEM, False)

            .EndClientIDComboBox.Initialize(SCREENDATA.EndClientIDComboBox_CACHEITEM.Data, Common.DAL.Silos.EndClient.Fields.EndClientID, Common.DAL.Silos.EndClient.Fields.EndClientName)

            If .QuoteID Is Nothing Then
                ' do nothing
            Else
                .EndClientIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Int32?)(Common.DAL.Silos.Quote.Fields.EndClientID, True)
            End If
            If .QuoteID Is Nothing Then
                ' do nothing
            Else
                .FileLocationTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.Quote.Fields.FileLocation, True)
                .GVWTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Common.DAL.Silos.Quote.Fields.GVW, True)
            End If
            ' The dimension-type list is fetched three times, once each for height, length and
            ' width, with no new-quote flag, and each result is kept in its own cache item.
            SCREENDATA.HeightDimensionTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.DimensionType.Get()
            If SCREENDATA.HeightDimensionTypeIDComboBox_CACHEITEM.Success = False Then Throw New Structures.ScreenDataException(SCREENDATA.HeightDimensionTypeIDComboBox_CACHEITEM, False)

            .HeightDimensionTypeIDComboBox.Initialize(SCREENDATA.HeightDimensionTypeIDComboBox_CACHEITEM.Data, Common.DAL.Silos.DimensionType.Fields.DimensionTypeID, Common.DAL.Silos.DimensionType.Fields.DimensionTypeName)

            If .QuoteID Is Nothing Then
                ' do nothing
            Else
                .HeightDimensionTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Int32?)(Common.DAL.Silos.Quote.Fields.HeightDimensionTypeID, True)
                .IVAPriceTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Common.DAL.Silos.Quote.Fields.IVAPrice, True)
            End If
            SCREENDATA.LengthDimensionTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.DimensionType.Get()
            If SCREENDATA.LengthDimensionTypeIDComboBox_CACHEITEM.Success = False Then Throw New Structures.ScreenDataException(SCREENDATA.LengthDimensionTypeIDComboBox_CACHEITEM, False)

            .LengthDimensionTypeIDComboBox.Initialize(SCREENDATA.LengthDimensionTypeIDComboBox_CACHEITEM.Data, Common.DAL.Silos.DimensionType.Fields.DimensionTypeID, Common.DAL.Silos.DimensionType.Fields.DimensionTypeName)

            If .QuoteID Is Nothing Then
                ' do nothing
            Else
                .LengthDimensionTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Int32?)(Common.DAL.Silos.Quote.Fields.LengthDimensionTypeID, True)
            End If
            ' The manufacturer selection made just below drives the vehicle-model branch later, so
            ' it must be set before that branch runs.
            SCREENDATA.ManufacturerIDComboBox_CACHEITEM = RENNONOR.DataLayer.Manufacturer.Get(.QuoteID Is Nothing)
            If SCREENDATA.ManufacturerIDComboBox_CACHEITEM.Success = False Then Throw New Structures.ScreenDataException(SCREENDATA.ManufacturerIDComboBox_CACHEITEM, False)

            .ManufacturerIDComboBox.Initialize(SCREENDATA.ManufacturerIDComboBox_CACHEITEM.Data, Common.DAL.Silos.Manufacturer.Fields.ManufacturerID, Common.DAL.Silos.Manufacturer.Fields.ManufacturerName)

            If .QuoteID Is Nothing Then
                ' do nothing
            Else
                .ManufacturerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Int32?)(Common.DAL.Silos.Quote.Fields.ManufacturerID, True)
            End If
            If .QuoteID Is Nothing Then
                ' do nothing
            Else
                .NoOfAxlesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Int32?)(Common.DAL.Silos.Quote.Fields.NoOfAxles, True)
                .NotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.Quote.Fields.Notes, True)
                .ProductionYearTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Int32?)(Common.DAL.Silos.Quote.Fields.ProductionYear, True)
            End If
            ' The new-quote flag goes in the second argument here; the list binds DBUserID as the
            ' value and DisplayName as the text.
            SCREENDATA.QuoteByUIDComboBox_CACHEITEM = RENNONOR.DataLayer.DBUser_List.Get(Nothing, .QuoteID Is Nothing, True, Nothing, False, False)
            If SCREENDATA.QuoteByUIDComboBox_CACHEITEM.Success = False Then Throw New Structures.ScreenDataException(SCREENDATA.QuoteByUIDComboBox_CACHEITEM, False)

            .QuoteByUIDComboBox.Initialize(SCREENDATA.QuoteByUIDComboBox_CACHEITEM.Data, Common.DAL.Silos.DBUser_List.Fields.DBUserID, Common.DAL.Silos.DBUser_List.Fields.DisplayName)

            If .QuoteID Is Nothing Then
                ' do nothing
            Else
                .QuoteByUIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Int32?)(Common.DAL.Silos.Quote.Fields.QuoteByUID, True)
            End If
            If .QuoteID Is Nothing Then
                ' A new quote defaults to the current user as the quoting user, on the first pass
                ' only, so a user changed by hand survives later refreshes.
                If _cfg.IsInitialised = False Then .QuoteByUIDComboBox.SelectedValue = WFSV.CurrentUser.UserID
            End If
            If .QuoteID Is Nothing Then
                ' do nothing
            Else
                .QuoteDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of DateTime?)(Common.DAL.Silos.Quote.Fields.QuoteDate, True)
            End If
            If .QuoteID Is Nothing Then
                ' Same first-pass rule as the user default: a new quote's date starts at
                ' RENNONOR.SysDateTime and is not reset by later refreshes.
                If _cfg.IsInitialised = False Then .QuoteDateDatePicker.Value = RENNONOR.SysDateTime
            End If
            If .QuoteID Is Nothing Then
                ' do nothing
            Else
                ' Read-only quote values such as number, status, sent time and version are loaded
                ' only for a saved quote; for a new quote they stay as cleared on the first pass.
                .QuoteNoTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Int32?)(Common.DAL.Silos.Quote.Fields.QuoteNo, True)
                .QuoteStatusNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.Quote.Fields.QuoteStatusName, True)
                .SentDateTimeTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of DateTime?)(Common.DAL.Silos.Quote.Fields.SentDateTime, True)
                .TotalExcVATTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Common.DAL.Silos.Quote.Fields.TotalExcVat, True)
                .VehicleHeightTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Common.DAL.Silos.Quote.Fields.VehicleHeight, True)
                .VehicleLengthTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Common.DAL.Silos.Quote.Fields.VehicleLength, True)
                .VehicleQtyTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Int32?)(Common.DAL.Silos.Quote.Fields.VehicleQty, True)
                .VehicleWidthTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Common.DAL.Silos.Quote.Fields.VehicleWidth, True)
                .VersionNoTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Int32?)(Common.DAL.Silos.Quote.Fields.VersionNo, True)
            End If
            ' Width uses a third, separate fetch of dimension types, bound and selected in the
            ' same way as height and length.
            SCREENDATA.WidthDimensionTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.DimensionType.Get()
            If SCREENDATA.WidthDimensionTypeIDComboBox_CACHEITEM.Success = False Then Throw New Structures.ScreenDataException(SCREENDATA.WidthDimensionTypeIDComboBox_CACHEITEM, False)

            .WidthDimensionTypeIDComboBox.Initialize(SCREENDATA.WidthDimensionTypeIDComboBox_CACHEITEM.Data, Common.DAL.Silos.DimensionType.Fields.DimensionTypeID, Common.DAL.Silos.DimensionType.Fields.DimensionTypeName)

            If .QuoteID Is Nothing Then
                ' do nothing
            Else
                .WidthDimensionTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Int32?)(Common.DAL.Silos.Quote.Fields.WidthDimensionTypeID, True)
            End If
            If .QuoteID Is Nothing Then
                ' do nothing
            Else
                .AdditionalNotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.Quote.Fields.AdditionalNotes, True)
            End If
            ' With no client chosen the contact combo becomes read-only and its list is not
            ' reloaded. For example, an existing quote with ClientID 12 makes the combo selectable
            ' and loads contacts filtered on client 12, with the new-quote flag in the third
            ' argument.
            If .ClientIDComboBox.SelectedValue Is Nothing Then
                .ClientContactIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
            Else
                .ClientContactIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Selectable

                SCREENDATA.ClientContactIDComboBox_CACHEITEM = RENNONOR.DataLayer.Contact_SimpleList.Get(.ClientIDComboBox.SelectedValue, Nothing, .QuoteID Is Nothing, Nothing)
                If SCREENDATA.ClientContactIDComboBox_CACHEITEM.Success = False Then Throw New Structures.ScreenDataException(SCREENDATA.ClientContactIDComboBox_CACHEITEM, False)

                .ClientContactIDComboBox.Initialize(SCREENDATA.ClientContactIDComboBox_CACHEITEM.Data, Common.DAL.Silos.Contact_SimpleList.Fields.ContactID, Common.DAL.Silos.Contact_SimpleList.Fields.ContactShortName)

            End If
            ' The stored contact is applied after the client branch, so when a client is set the
            ' ID is chosen from that client's contacts.
            If .QuoteID Is Nothing Then
                ' do nothing
            Else
                .ClientContactIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Int32?)(Common.DAL.Silos.Quote.Fields.ClientContactID, True)
            End If
            ' Vehicle models depend on the manufacturer in the same way contacts depend on the
            ' client: no manufacturer leaves the combo read-only, otherwise models for the
            ' selected manufacturer are fetched.
            If .ManufacturerIDComboBox.SelectedValue Is Nothing Then
                .VehicleModelIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
            Else
                .VehicleModelIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Selectable

                SCREENDATA.VehicleModelIDComboBox_CACHEITEM = RENNONOR.DataLayer.VehicleModel.Get(.QuoteID Is Nothing, .ManufacturerIDComboBox.SelectedValue)
                If SCREENDATA.VehicleModelIDComboBox_CACHEITEM.Success = False Then Throw New Structures.ScreenDataException(SCREENDATA.VehicleModelIDComboBox_CACHEITEM, False)

                .VehicleModelIDComboBox.Initialize(SCREENDATA.VehicleModelIDComboBox_CACHEITEM.Data, Common.DAL.Silos.VehicleModel.Fields.VehicleModelID, Common.DAL.Silos.VehicleModel.Fields.VehicleModelName)

            End If
            ' The stored model is selected after its list is loaded, and the email address comes
            ' from the quote record itself for a saved quote.
            If .QuoteID Is Nothing Then
                ' do nothing
            Else
                .VehicleModelIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Int32?)(Common.DAL.Silos.Quote.Fields.VehicleModelID, True)
                .EmailAddressTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.Quote.Fields.EmailAddress, True)
            End If
            ' For a new quote this runs on every refresh: once a contact has been picked, a
            ' refresh copies that contact's email address into the field, replacing whatever was
            ' typed there. On the first pass the contact was cleared earlier, so nothing is
            ' copied.
            If .QuoteID Is Nothing Then
                If .ClientContactIDComboBox.SelectedValue Is Nothing Then
                    ' do nothing
                Else
                    .EmailAddressTextBox.Value = RENNONOR.DataLayer.Contact_SimpleList.Get(Nothing, .ClientContactIDComboBox.SelectedValue, False, Nothing).GetSingleValue(Of String)(Common.DAL.Silos.Contact_SimpleList.Fields.EmailAddress, True)
                End If
            End If
			Finally
			' Runs on every exit path, including the early Exit Sub and a thrown
			' ScreenDataException.
			WFSV.IsSuppressEvents = False
			End Try
			' Filling controls from the database is not a user edit, so the screen is marked clean
			' once population finishes.
			IsDirty = False
		End With
	End Sub

    ''' <summary>
    ''' Records the quote date as loaded so that Main_PreSave can skip its date range check when the
    ''' user has not changed the date; no other control gets a baseline here.
    ''' </summary>
    Public Sub SetControlInitialValues()

		With _cfg.Fields

			.QuoteDateDatePicker.InitialValue = .QuoteDateDatePicker.Value

		End With
	End Sub

   ''' <summary>
   ''' Binds the item grid's combo column first, then, for a saved quote, loads items, appends five
   ''' helper columns, merges any rows left in ErrorData by the last failed save, clears ErrorData,
   ''' and passes the table to the grid. Permissions are applied at the end on both branches.
   ''' </summary>
   Public Sub Refresh_QuoteItemGrid()

      With _cfg.Fields

         ' Populate combobox columns
         RefreshGridCombos_QuoteItemGrid()

         ' Refresh data
         If .QuoteID Is Nothing Then
             ' An unsaved quote has no items to load, so the grid's design permission is set to
             ' None and no data is fetched.
             .QuoteItemGrid.ControlPermissions.DesignPermissionType = PermissionType.None
         Else
             RefreshGridCombos_QuoteItemGrid()

             ' A failed fetch throws before any grid state is changed, leaving the grid showing
             ' its previous data.
             QuoteItemGrid_DATA.CacheItem = RENNONOR.DataLayer.QuoteItem.Get(.QuoteID)
             If QuoteItemGrid_DATA.CacheItem.Success = False Then Throw New Structures.ScreenDataException(QuoteItemGrid_DATA.CacheItem, False)

             .QuoteItemGrid.ControlPermissions.RuntimePermissionType = PermissionType.Selectable

             ' The fetched table is changed in place: the helper columns and merged rows are added
             ' to the very table stored on QuoteItemGrid_DATA.
             Dim itemTable As DataTable = QuoteItemGrid_DATA.CacheItem.Data
             With itemTable
                 ' Every fetched row starts valid, not deleted, unchanged and without error. Error
                 ' rows are copied below by ItemArray, position by position, so this column layout
                 ' must match, in order, that of the grid data from which ErrorData was cloned.
                 .Columns.Add(New DataColumn(Fields.QuoteItemGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                 .Columns.Add(New DataColumn(Fields.QuoteItemGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                 .Columns.Add(New DataColumn(Fields.QuoteItemGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                 .Columns.Add(New DataColumn(Fields.QuoteItemGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                 .Columns.Add(New DataColumn(Fields.QuoteItemGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                 ' Restore error data
                 If _cfg.Fields.QuoteItemGrid.ErrorData Is Nothing Then
                    Fields.QuoteItemGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.None
                    _cfg.Fields.QuoteItemGrid.IsInsertable = True
                    _cfg.Fields.QuoteItemGrid.IsDirty = False
                 Else
                    ' Collects one message entry for each failed update whose row is no longer
                    ' among the fetched rows.
                    Dim rowsAffected As New List(Of String)

                    For Each error_Row As DataRow In _cfg.Fields.QuoteItemGrid.ErrorData.Rows
                        Dim row_QuoteItemID As Int32? = error_Row.Field(Of Int32?)(Fields.QuoteItemGrid_Columns.QuoteItemID.ColumnName)

                        ' An insert that failed has no QuoteItemID yet, so it cannot match a
                        ' fetched row and is put back at the top of the grid, keeping the user's
                        ' values and its error text.
                        If row_QuoteItemID Is Nothing Then
                            ' Row is an insert that was not completed; append to current insert
                            Dim new_Row As DataRow = .NewRow
                            new_Row.ItemArray = error_Row.ItemArray
                            .Rows.InsertAt(new_Row, 0)
                        Else
                            ' Row is an update; merge with existing changes (assume reported error was unchanged, so keep existing error text and flag)
                            Dim current_Row = From row As DataRow In .Rows
                                              Where row.Field(Of Int32?)(Fields.QuoteItemGrid_Columns.QuoteItemID.ColumnName) = row_QuoteItemID
                                              Select row

                            ' A failed update whose row was not fetched again is not shown; it is
                            ' reported as "QuoteItemID: <id>" followed by its error text on the
                            ' next line.
                            If current_Row.Any = False Then
                                ' row no longer exists in the data table; alert user and skip it
                                rowsAffected.Add($"{Fields.QuoteItemGrid_Columns.QuoteItemID.ColumnName}: {row_QuoteItemID}{vbCrLf}{error_Row.Field(Of String)(Fields.QuoteItemGrid_Columns.COLUMN_ERRORTEXT.ColumnName)}")
                            Else
                                ' Reset changed values to the error row's values
                                .Rows(.Rows.IndexOf(current_Row(0))).ItemArray = error_Row.ItemArray

                            End If
                        End If
                    Next

                    ' All missing rows are reported together in a single message rather than one
                    ' box per row.
                    If rowsAffected.Count > 0 Then
                        MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}{String.Join(vbCrLf, rowsAffected.ToArray)}", False)
                    End If

                    ' The error button stays available only if at least one error row made it onto
                    ' the grid. For example, 3 error rows with 1 missing leaves 2 shown, so the
                    ' button is ReadOnly and the grid dirty; 3 missing of 3 gives None and a clean
                    ' grid.
                    If _cfg.Fields.QuoteItemGrid.ErrorData.Rows.Count > rowsAffected.Count Then
                        Fields.QuoteItemGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
                    Else
                        Fields.QuoteItemGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.None
                    End If

                    ' New rows are blocked while restored error rows are on the grid.
                    _cfg.Fields.QuoteItemGrid.IsInsertable = False
                    _cfg.Fields.QuoteItemGrid.IsDirty = _cfg.Fields.QuoteItemGrid.ErrorData.Rows.Count > rowsAffected.Count
                End If

                ' Cleared after merging so the errors are restored once only; the next refresh
                ' loads plain data unless a later save fails again.
                _cfg.Fields.QuoteItemGrid.ErrorData = Nothing
                _cfg.Fields.QuoteItemGrid.RefreshGrid(itemTable, Nothing)
            End With

             ' Set only on the branch that loaded data; the unsaved-quote branch keeps None.
             .QuoteItemGrid.ControlPermissions.DesignPermissionType = PermissionType.Selectable
         End If

         ' Refresh grid functions
         .QuoteItemGrid.ControlPermissions.ApplyPermissionType()

      End With

   End Sub

   ''' <summary>
   ''' Mirrors Refresh_QuoteItemGrid for quote options, except that it refreshes no combo columns
   ''' and takes insertability on a clean load from CustomMethods rather than always allowing it.
   ''' </summary>
   Public Sub Refresh_QuoteOptionGrid()

      With _cfg.Fields

         ' Refresh data
         If .QuoteID Is Nothing Then
             ' An unsaved quote has no options to load, so the grid gets permission None.
             .QuoteOptionGrid.ControlPermissions.DesignPermissionType = PermissionType.None
         Else
             QuoteOptionGrid_DATA.CacheItem = RENNONOR.DataLayer.QuoteOption.Get(.QuoteID)
             If QuoteOptionGrid_DATA.CacheItem.Success = False Then Throw New Structures.ScreenDataException(QuoteOptionGrid_DATA.CacheItem, False)

             .QuoteOptionGrid.ControlPermissions.RuntimePermissionType = PermissionType.Selectable

             ' As with items, helper columns and merged error rows are added to the table held on
             ' QuoteOptionGrid_DATA.
             Dim optionTable As DataTable = QuoteOptionGrid_DATA.CacheItem.Data
             With optionTable
                 ' Same helper layout and defaults as the item grid; ErrorData rows are copied by
                 ' ItemArray, so the column order must match the grid data they were cloned from.
                 .Columns.Add(New DataColumn(Fields.QuoteOptionGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                 .Columns.Add(New DataColumn(Fields.QuoteOptionGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                 .Columns.Add(New DataColumn(Fields.QuoteOptionGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                 .Columns.Add(New DataColumn(Fields.QuoteOptionGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                 .Columns.Add(New DataColumn(Fields.QuoteOptionGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                 ' Restore error data
                 If _cfg.Fields.QuoteOptionGrid.ErrorData Is Nothing Then
                    Fields.QuoteOptionGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.None
                    ' On a clean load, whether rows may be added is decided by
                    ' CustomMethods.QuoteOptionGrid_IsInsertable rather than being fixed to True.
                    _cfg.Fields.QuoteOptionGrid.IsInsertable = _cfg.CustomMethods.QuoteOptionGrid_IsInsertable()
                    _cfg.Fields.QuoteOptionGrid.IsDirty = False
                 Else
                    Dim rowsAffected As New List(Of String)

                    For Each error_Row As DataRow In _cfg.Fields.QuoteOptionGrid.ErrorData.Rows
                        Dim row_QuoteOptionID As Int32? = error_Row.Field(Of Int32?)(Fields.QuoteOptionGrid_Columns.QuoteOptionID.ColumnName)

                        ' A failed insert has no QuoteOptionID and is re-added at the top with its
                        ' values and error text.
                        If row_QuoteOptionID Is Nothing Then
                            ' Row is an insert that was not completed; append to current insert
                            Dim new_Row As DataRow = .NewRow
                            new_Row.ItemArray = error_Row.ItemArray
                            .Rows.InsertAt(new_Row, 0)
                        Else
                            ' Row is an update; merge with existing changes (assume reported error was unchanged, so keep existing error text and flag)
                            Dim current_Row = From row As DataRow In .Rows
                                              Where row.Field(Of Int32?)(Fields.QuoteOptionGrid_Columns.QuoteOptionID.ColumnName) = row_QuoteOptionID
                                              Select row

                            ' Unmatched failed updates are listed as "QuoteOptionID: <id>" with
                            ' their error text and left off the grid.
                            If current_Row.Any = False Then
                                ' row no longer exists in the data table; alert user and skip it
                                rowsAffected.Add($"{Fields.QuoteOptionGrid_Columns.QuoteOptionID.ColumnName}: {row_QuoteOptionID}{vbCrLf}{error_Row.Field(Of String)(Fields.QuoteOptionGrid_Columns.COLUMN_ERRORTEXT.ColumnName)}")
                            Else
                                ' Reset changed values to the error row's values
                                .Rows(.Rows.IndexOf(current_Row(0))).ItemArray = error_Row.ItemArray

                            End If
                        End If
                    Next

                    If rowsAffected.Count > 0 Then
                        MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}{String.Join(vbCrLf, rowsAffected.ToArray)}", False)
                    End If

                    ' The error button and the dirty flag depend on whether any error row was
                    ' actually placed on the grid, using the same count comparison as the item
                    ' grid.
                    If _cfg.Fields.QuoteOptionGrid.ErrorData.Rows.Count > rowsAffected.Count Then
                        Fields.QuoteOptionGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
                    Else
                        Fields.QuoteOptionGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.None
                    End If

                    _cfg.Fields.QuoteOptionGrid.IsInsertable = False
                    _cfg.Fields.QuoteOptionGrid.IsDirty = _cfg.Fields.QuoteOptionGrid.ErrorData.Rows.Count > rowsAffected.Count
                End If

                ' Clearing ErrorData after the merge means a second refresh without a new failed
                ' save shows only fetched rows.
                _cfg.Fields.QuoteOptionGrid.ErrorData = Nothing
                _cfg.Fields.QuoteOptionGrid.RefreshGrid(optionTable, Nothing)
            End With

             .QuoteOptionGrid.ControlPermissions.DesignPermissionType = PermissionType.Selectable
         End If

         ' Refresh grid functions
         .QuoteOptionGrid.ControlPermissions.ApplyPermissionType()

      End With

   End Sub

#End Region

#Region " REFRESH GRID COMBOS "

   ''' <summary>
   ''' Loads the item types and binds them as the data for the grid's ItemTypeID column; a failed
   ''' fetch throws ScreenDataException before the grid is touched.
   ''' </summary>
   Private Sub RefreshGridCombos_QuoteItemGrid()
      With _cfg.Fields
         QuoteItemGrid_DATA.ItemTypeID_CACHEITEM = RENNONOR.DataLayer.ItemType.Get( )
         If QuoteItemGrid_DATA.ItemTypeID_CACHEITEM.Success = False Then Throw New Structures.ScreenDataException(QuoteItemGrid_DATA.ItemTypeID_CACHEITEM, False)

         .QuoteItemGrid.SetComboData(Fields.QuoteItemGrid_Columns.ItemTypeID, QuoteItemGrid_DATA.ItemTypeID_CACHEITEM?.Data )

      End With
   End Sub

#End Region

#Region " GET SCREEN SUB TITLE "

	''' <summary>
	''' Returns the name loaded by RefreshControls; for a new quote it stays Nothing, as cleared on
	''' the first pass.
	''' </summary>
	Public Function GetScreenSubTitle() As String
		Return _cfg.Fields.QuoteFullName
	End Function

#End Region

#Region " TV TABS "

   ''' <summary>
   ''' Builds the quotation report for the current QuoteID. A CacheItemException leaves the tab with
   ''' no report and shows its user message; any other exception is not caught here.
   ''' </summary>
   Public Sub QuotationTab_BindReport()
      With _cfg.Fields

         Try
             .Quotation_TabReport = New Common.Reports.Quotation.Custom.Report(.QuoteID)
         Catch ex As Common.Structures.CacheItemException
             .Quotation_TabReport = Nothing

             MessageBoxHelper.ShowOK(ex.UserErrorMessage, False)
         End Try

		End With
	End Sub

#End Region

#Region " SAVE "

    ''' <summary>
    ''' Each numeric field is tested against its control's own MinValue and MaxValue, and an empty
    ''' value skips both checks. All failures are gathered and shown in one message, and True is
    ''' returned only when the list is empty; for example an axle count of 0 with a minimum of 1
    ''' adds one line and returns False.
    ''' </summary>
    Public Function Main_PreSave() As Boolean
        With _cfg.Fields

            Dim errors As New List(Of String)

            If .GVWTextBox.Value IsNot Nothing Then
                If .GVWTextBox.Value < .GVWTextBox.MinValue Then
                    errors.Add($"* GVW (tonnes) is less than the minimum value ({.GVWTextBox.MinValue})")
                End If
            End If

            If .GVWTextBox.Value IsNot Nothing Then
                If .GVWTextBox.Value > .GVWTextBox.MaxValue Then
                    errors.Add($"* GVW (tonnes) is greater than the maximum value ({.GVWTextBox.MaxValue})")
                End If
            End If

            If .IVAPriceTextBox.Value IsNot Nothing Then
                If .IVAPriceTextBox.Value < .IVAPriceTextBox.MinValue Then
                    errors.Add($"* Type Approval Exc VAT is less than the minimum value ({.IVAPriceTextBox.MinValue})")
                End If
            End If

            If .IVAPriceTextBox.Value IsNot Nothing Then
                If .IVAPriceTextBox.Value > .IVAPriceTextBox.MaxValue Then
                    errors.Add($"* Type Approval Exc VAT is greater than the maximum value ({.IVAPriceTextBox.MaxValue})")
                End If
            End If

            If .NoOfAxlesTextBox.Value IsNot Nothing Then
                If .NoOfAxlesTextBox.Value < .NoOfAxlesTextBox.MinValue Then
                    errors.Add($"* No Of Axles is less than the minimum value ({.NoOfAxlesTextBox.MinValue})")
                End If
            End If

            If .NoOfAxlesTextBox.Value IsNot Nothing Then
                If .NoOfAxlesTextBox.Value > .NoOfAxlesTextBox.MaxValue Then
                    errors.Add($"* No Of Axles is greater than the maximum value ({.NoOfAxlesTextBox.MaxValue})")
                End If
            End If

            If .ProductionYearTextBox.Value IsNot Nothing Then
                If .ProductionYearTextBox.Value < .ProductionYearTextBox.MinValue Then
                    errors.Add($"* Production Year is less than the minimum value ({.ProductionYearTextBox.MinValue})")
                End If
            End If

            If .ProductionYearTextBox.Value IsNot Nothing Then
                If .ProductionYearTextBox.Value > .ProductionYearTextBox.MaxValue Then
                    errors.Add($"* Production Year is greater than the maximum value ({.ProductionYearTextBox.MaxValue})")
                End If
            End If

            ' When Value is Nothing the ?. chain yields Nothing, which If treats as False, so an
            ' empty date is not checked. A date equal to the baseline from SetControlInitialValues
            ' is also skipped, so an unchanged stored date outside the range still passes.
            If .QuoteDateDatePicker.Value?.Equals(.QuoteDateDatePicker.InitialValue) = False AndAlso .QuoteDateDatePicker.Value < .QuoteDateDatePicker.MinValue Then
                errors.Add($"* Quote Date is before the minimum date ({.QuoteDateDatePicker.MinValue:dd/MM/yyyy})")
            End If

            ' Same rule for the upper bound: only a date that differs from the loaded baseline is
            ' compared with MaxValue.
            If .QuoteDateDatePicker.Value?.Equals(.QuoteDateDatePicker.InitialValue) = False AndAlso .QuoteDateDatePicker.Value > .QuoteDateDatePicker.MaxValue Then
                errors.Add($"* Quote Date is after the maximum date ({.QuoteDateDatePicker.MaxValue:dd/MM/yyyy})")
            End If

            If .TotalExcVATTextBox.Value IsNot Nothing Then
                If .TotalExcVATTextBox.Value < .TotalExcVATTextBox.MinValue Then
                    errors.Add($"* Total Price Exc VAT is less than the minimum value ({.TotalExcVATTextBox.MinValue})")
                End If
            End If

            If .TotalExcVATTextBox.Value IsNot Nothing Then
                If .TotalExcVATTextBox.Value > .TotalExcVATTextBox.MaxValue Then
                    errors.Add($"* Total Price Exc VAT is greater than the maximum value ({.TotalExcVATTextBox.MaxValue})")
                End If
            End If

            If .VehicleHeightTextBox.Value IsNot Nothing Then
                If .VehicleHeightTextBox.Value < .VehicleHeightTextBox.MinValue Then
                    errors.Add($"* Height (mm) is less than the minimum value ({.VehicleHeightTextBox.MinValue})")
                End If
            End If

            If .VehicleHeightTextBox.Value IsNot Nothing Then
                If .VehicleHeightTextBox.Value > .VehicleHeightTextBox.MaxValue Then
                    errors.Add($"* Height (mm) is greater than the maximum value ({.VehicleHeightTextBox.MaxValue})")
                End If
            End If

            If .VehicleLengthTextBox.Value IsNot Nothing Then
                If .VehicleLengthTextBox.Value < .VehicleLengthTextBox.MinValue Then
                    errors.Add($"* Length (mm) is less than the minimum value ({.VehicleLengthTextBox.MinValue})")
                End If
            End If

            If .VehicleLengthTextBox.Value IsNot Nothing Then
                If .VehicleLengthTextBox.Value > .VehicleLengthTextBox.MaxValue Then
                    errors.Add($"* Length (mm) is greater than the maximum value ({.VehicleLengthTextBox.MaxValue})")
                End If
            End If

            If .VehicleQtyTextBox.Value IsNot Nothing Then
                If .VehicleQtyTextBox.Value < .VehicleQtyTextBox.MinValue Then
                    errors.Add($"* Vehicle Qty is less than the minimum value ({.VehicleQtyTextBox.MinValue})")
                End If
            End If

            If .VehicleQtyTextBox.Value IsNot Nothing Then
                If .VehicleQtyTextBox.Value > .VehicleQtyTextBox.MaxValue Then
                    errors.Add($"* Vehicle Qty is greater than the maximum value ({.VehicleQtyTextBox.MaxValue})")
                End If
            End If

            If .VehicleWidthTextBox.Value IsNot Nothing Then
                If .VehicleWidthTextBox.Value < .VehicleWidthTextBox.MinValue Then
                    errors.Add($"* Width (mm) is less than the minimum value ({.VehicleWidthTextBox.MinValue})")
                End If
            End If

            If .VehicleWidthTextBox.Value IsNot Nothing Then
                If .VehicleWidthTextBox.Value > .VehicleWidthTextBox.MaxValue Then
                    errors.Add($"* Width (mm) is greater than the maximum value ({.VehicleWidthTextBox.MaxValue})")
                End If
            End If

            ' The messages are joined one per line, each starting with the "* " prefix written
            ' above.
            If errors.Count > 0 Then
                MessageBoxHelper.ShowOK(String.Join(vbCrLf, errors), False)
            End If

            Return errors.Count = 0
        End With
    End Function

    ''' <summary>
    ''' Built on the same collect-and-report pattern as Main_PreSave; with no checks added under the
    ''' marker comment the list stays empty, so this returns True.
    ''' </summary>
    Public Function QuoteItem_PreSave() As Boolean
        With _cfg.Fields

            Dim errors As New List(Of String)

            ' PRE-SAVE ERRORS

            If errors.Count > 0 Then
                MessageBoxHelper.ShowOK(String.Join(vbCrLf, errors), False)
            End If

            Return errors.Count = 0
        End With
    End Function


		''' <summary>
		''' Sends every header value, plus QuoteID (Nothing for an unsaved quote), in one Quote.Save
		''' call. On success the returned ID becomes QuoteID, so later refreshes and grid loads read
		''' the saved quote; on failure the user sees the message and False is returned.
		''' </summary>
		Public Function Main_Save() As Boolean
			With _cfg.Fields

            Dim result As ProcResult = RENNONOR.DataLayer.Quote.Save(.AdditionalNotesTextBox.Value, .BuildTypeIDComboBox.SelectedValue, .CabTypeIDComboBox.SelectedValue, .ClientContactIDComboBox.SelectedValue, .ClientIDComboBox.SelectedValue, .EndClientIDComboBox.SelectedValue, .FileLocationTextBox.Value, .GVWTextBox.Value, .HeightDimensionTypeIDComboBox.SelectedValue, .IVAPriceTextBox.Value, .LengthDimensionTypeIDComboBox.SelectedValue, .ManufacturerIDComboBox.SelectedValue, .NoOfAxlesTextBox.Value, .NotesTextBox.Value, .ProductionYearTextBox.Value, .QuoteByUIDComboBox.SelectedValue, .QuoteDateDatePicker.Value, .QuoteID, .TotalExcVATTextBox.Value, .VehicleHeightTextBox.Value, .VehicleLengthTextBox.Value, .VehicleModelIDComboBox.SelectedValue, .VehicleQtyTextBox.Value, .VehicleWidthTextBox.Value, .WidthDimensionTypeIDComboBox.SelectedValue)

            If result.Success = True Then
                ' Once set, Refresh_QuoteItemGrid and Refresh_QuoteOptionGrid take their
                ' data-loading branch instead of setting the grids to None.
                .QuoteID = result.ReturnValue
                IsDirty = False
            Else
				' Every failure is shown to the user; only failures that are not validation
				' results are also logged.
				If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                MessageBoxHelper.ShowOK(result.UserErrorMessage, False)
            End If

				' Recorded on success and failure alike, so the flag always reflects the most
				' recent save attempt.
				_cfg.HasRowVersionValidation = result.HasRowVersionValidation
				Return result.Success

			End With
		End Function

    ''' <summary>
    ''' Sends the same header values through Quote.Save as Main_Save; unlike Main_Save it leaves
    ''' QuoteID unchanged on success and only clears IsDirty.
    ''' </summary>
    Public Function QuoteItem_Save() As Boolean
        With _cfg.Fields

            Dim result As ProcResult = RENNONOR.DataLayer.Quote.Save(.AdditionalNotesTextBox.Value, .BuildTypeIDComboBox.SelectedValue, .CabTypeIDComboBox.SelectedValue, .ClientContactIDComboBox.SelectedValue, .ClientIDComboBox.SelectedValue, .EndClientIDComboBox.SelectedValue, .FileLocationTextBox.Value, .GVWTextBox.Value, .HeightDimensionTypeIDComboBox.SelectedValue, .IVAPriceTextBox.Value, .LengthDimensionTypeIDComboBox.SelectedValue, .ManufacturerIDComboBox.SelectedValue, .NoOfAxlesTextBox.Value, .NotesTextBox.Value, .ProductionYearTextBox.Value, .QuoteByUIDComboBox.SelectedValue, .QuoteDateDatePicker.Value, .QuoteID, .TotalExcVATTextBox.Value, .VehicleHeightTextBox.Value, .VehicleLengthTextBox.Value, .VehicleModelIDComboBox.SelectedValue, .VehicleQtyTextBox.Value, .VehicleWidthTextBox.Value, .WidthDimensionTypeIDComboBox.SelectedValue)

            If result.Success = True Then
                IsDirty = False


            Else
                If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                MessageBoxHelper.ShowOK(result.UserErrorMessage, False)

            End If

            _cfg.HasRowVersionValidation = result.HasRowVersionValidation
            Return result.Success

        End With
    End Function


   ''' <summary>
   ''' Does nothing unless the grid is dirty. Deletes are sent first, then inserts and updates; each
   ''' row is sent on its own, so one failure does not stop the rest. A failing row gets its error
   ''' text and flag and is copied into ErrorData for the next Refresh_QuoteItemGrid to restore.
   ''' </summary>
   Public Function QuoteItemGrid_Save() As Boolean
      With _cfg.Fields

         ' Save the grid control
         If .QuoteItemGrid.IsDirty = True Then

             ' Counts are reset before the loops so IsSuccess reflects only this save's row
             ' results.
             .QuoteItemGrid.ResetCounts()

            ' Delete
            For Each deletedRow As DataRow In .QuoteItemGrid.Data.AsEnumerable.Where(Function(r) (r.Field(Of Boolean?)(Fields.QuoteItemGrid_Columns.COLUMN_ISDELETED.ColumnName)).GetValueOrDefault).
                                                                                  Select(Function(r) r)
                    Dim result As ProcResult = RENNONOR.DataLayer.QuoteItem.Delete(deletedRow.Field(Of Int32?)(Common.DAL.Silos.QuoteItem.Fields.QuoteItemID))

                    If result.Success = True Then
                        .QuoteItemGrid.SuccessCount += 1

                    Else
                        If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)

                        deletedRow.SetField(Fields.QuoteItemGrid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage)
                        deletedRow.SetField(Fields.QuoteItemGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)

                        ' ErrorData is created on the first failure as an empty copy of the grid's
                        ' schema; ImportRow then copies the row with its error text and flag
                        ' already set.
                        If .QuoteItemGrid.ErrorData Is Nothing Then
                            .QuoteItemGrid.ErrorData = .QuoteItemGrid.Data.Clone()
                        End If
                        .QuoteItemGrid.ErrorData.ImportRow(deletedRow)

                        .QuoteItemGrid.ErrorCount += 1
                    End If

            Next

            ' Insert, Update
            For Each changedRow As DataRow In .QuoteItemGrid.Data.AsEnumerable.Where(Function(r) (r.Field(Of Boolean?)(Fields.QuoteItemGrid_Columns.COLUMN_HASCHANGED.ColumnName) AndAlso Not r.Field(Of Boolean?)(Fields.QuoteItemGrid_Columns.COLUMN_ISDELETED.ColumnName)).GetValueOrDefault).
                                                                    Select(Function(r) r)
                ' The row's QuoteItemID, Nothing for a row added in the grid, is sent with the
                ' item type, notes and QuoteID read from the row itself.
                Dim result As ProcResult = RENNONOR.DataLayer.QuoteItem.Save(changedRow.Field(Of Int32?)(Common.DAL.Silos.QuoteItem.Fields.ItemTypeID),
                                    changedRow.Field(Of String)(Common.DAL.Silos.QuoteItem.Fields.Notes),
                                    changedRow.Field(Of Int32?)(Common.DAL.Silos.QuoteItem.Fields.QuoteID),
                                    changedRow.Field(Of Int32?)(Common.DAL.Silos.QuoteItem.Fields.QuoteItemID))

                If result.Success = True Then
                    .QuoteItemGrid.SuccessCount += 1

                Else
                    If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)

                    ' The error text and flag are written to the grid row before it is copied, so
                    ' the ErrorData copy carries them.
                    changedRow.SetField(Fields.QuoteItemGrid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage)
                    changedRow.SetField(Fields.QuoteItemGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)

                    If .QuoteItemGrid.ErrorData Is Nothing Then
                        .QuoteItemGrid.ErrorData = .QuoteItemGrid.Data.Clone()
                    End If
                    .QuoteItemGrid.ErrorData.ImportRow(changedRow)

                    .QuoteItemGrid.ErrorCount += 1
                End If

            Next
         End If

         ' The result comes from the grid's IsSuccess, based on the success and error counts
         ' gathered above.
         Return .QuoteItemGrid.IsSuccess
      End With
   End Function

   ''' <summary>
   ''' Same delete-then-save pass as QuoteItemGrid_Save, applied to quote options, with failures
   ''' kept in the option grid's ErrorData.
   ''' </summary>
   Public Function QuoteOptionGrid_Save() As Boolean
      With _cfg.Fields

         ' Save the grid control
         If .QuoteOptionGrid.IsDirty = True Then

             .QuoteOptionGrid.ResetCounts()

            ' Delete
            For Each deletedRow As DataRow In .QuoteOptionGrid.Data.AsEnumerable.Where(Function(r) (r.Field(Of Boolean?)(Fields.QuoteOptionGrid_Columns.COLUMN_ISDELETED.ColumnName)).GetValueOrDefault).
                                                                                  Select(Function(r) r)
                    ' Each deleted option is removed by its QuoteOptionID; a failure marks the row
                    ' and keeps it for restoration rather than stopping the loop.
                    Dim result As ProcResult = RENNONOR.DataLayer.QuoteOption.Delete(deletedRow.Field(Of Int32?)(Common.DAL.Silos.QuoteOption.Fields.QuoteOptionID))

                    If result.Success = True Then
                        .QuoteOptionGrid.SuccessCount += 1

                    Else
                        If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)

                        deletedRow.SetField(Fields.QuoteOptionGrid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage)
                        deletedRow.SetField(Fields.QuoteOptionGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)

                        ' The first failure creates ErrorData with the grid's schema; later
                        ' failures add rows to it.
                        If .QuoteOptionGrid.ErrorData Is Nothing Then
                            .QuoteOptionGrid.ErrorData = .QuoteOptionGrid.Data.Clone()
                        End If
                        .QuoteOptionGrid.ErrorData.ImportRow(deletedRow)

                        .QuoteOptionGrid.ErrorCount += 1
                    End If

            Next

            ' Insert, Update
            For Each changedRow As DataRow In .QuoteOptionGrid.Data.AsEnumerable.Where(Function(r) (r.Field(Of Boolean?)(Fields.QuoteOptionGrid_Columns.COLUMN_HASCHANGED.ColumnName) AndAlso Not r.Field(Of Boolean?)(Fields.QuoteOptionGrid_Columns.COLUMN_ISDELETED.ColumnName)).GetValueOrDefault).
                                                                    Select(Function(r) r)
                ' A null IsConfirmed is sent as False through GetValueOrDefault, while price,
                ' notes and the IDs are passed as read, nulls included.
                Dim result As ProcResult = RENNONOR.DataLayer.QuoteOption.Save(changedRow.Field(Of Boolean?)(Common.DAL.Silos.QuoteOption.Fields.IsConfirmed).GetValueOrDefault,
                                    changedRow.Field(Of String)(Common.DAL.Silos.QuoteOption.Fields.Notes),
                                    changedRow.Field(Of Decimal?)(Common.DAL.Silos.QuoteOption.Fields.PriceExcVat),
                                    changedRow.Field(Of Int32?)(Common.DAL.Silos.QuoteOption.Fields.QuoteID),
                                    changedRow.Field(Of Int32?)(Common.DAL.Silos.QuoteOption.Fields.QuoteOptionID))

                If result.Success = True Then
                    .QuoteOptionGrid.SuccessCount += 1

                Else
                    If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)

                    changedRow.SetField(Fields.QuoteOptionGrid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage)
                    changedRow.SetField(Fields.QuoteOptionGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)

                    If .QuoteOptionGrid.ErrorData Is Nothing Then
                        .QuoteOptionGrid.ErrorData = .QuoteOptionGrid.Data.Clone()
                    End If
                    .QuoteOptionGrid.ErrorData.ImportRow(changedRow)

                    .QuoteOptionGrid.ErrorCount += 1
                End If

            Next
         End If

         ' Reflects only this pass's row results because the counts were reset at the start.
         Return .QuoteOptionGrid.IsSuccess
      End With
   End Function

#End Region

#Region " DELETE "

	''' <summary>
	''' Deletes the current quote by QuoteID and reports the result as a Boolean; on success no
	''' field or control here is changed, and on failure the user sees the message and, for
	''' non-validation failures, it is logged.
	''' </summary>
	Public Function Delete() As Boolean
		Dim result As ProcResult = RENNONOR.DataLayer.Quote.Delete(_cfg.Fields.QuoteID)
		If result.Success = True Then

			Return True

		Else
			If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
			MessageBoxHelper.ShowOK(result.UserErrorMessage, False)
			Return False
		End If
	End Function

#End Region

End Class
End Namespace
