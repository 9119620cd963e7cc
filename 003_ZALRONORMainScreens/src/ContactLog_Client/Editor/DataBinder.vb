' Drives a contact log editor screen: it loads one contact log record and its lookup lists, fills
' the screen's controls from them, checks date ranges before a save, and saves or deletes the
' record. Every method works through the configuration given to the constructor, and record data
' and lookup lists are kept in SCREENDATA between calls. RefreshControls fills the controls by
' first calling LoadScreenData. SetControlInitialValues should then record the date values,
' because Main_PreSave compares against them. After a successful Main_Save, ContactLogID holds the
' returned key, so the next RefreshControls reloads the record as an existing one.
Imports ZALRONOR.Common.Constants
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.DAL.Silos
Imports ZALRONOR.Common.Structures
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings

Namespace ContactLog_Client.Editor
	''' <summary>
	''' Holds no record data itself; everything it binds lives in _cfg.Fields and SCREENDATA, and
	''' IsDirty is its only state apart from _cfg.
	''' </summary>
	Public Class DataBinder

#Region "Private Members"

		''' <summary>
		''' Supplies the controls and IDs (Fields), the IsInitialised and IsAbortAndClose flags,
		''' SpawnParameters and BusinessLogic that every method reads or writes.
		''' </summary>
		Private ReadOnly _cfg As Configuration

#End Region

#Region "Public Properties"

		''' <summary>
		''' Only ever set to False here: by the constructor, after a full refresh and after a
		''' successful save.
		''' </summary>
		Public Property IsDirty As Boolean = False

#End Region

#Region "Constructor"

		Public Sub New(configuration As Configuration)
			_cfg = configuration
			Me.IsDirty = False
		End Sub

#End Region

#Region "Private Methods"

		''' <summary>
		''' Fills SCREENDATA.CacheItem with the record for the current ContactLogID, which
		''' RefreshControls then reads field by field, so ContactLogID must be set before this runs.
		''' </summary>
		Private Sub LoadScreenData() 'Loading and validating the data

			With _cfg.Fields

				If .ContactLogID.HasValue() Then

					'Loading the parent record (ie the screens primary record)

					Dim cacheItem As CacheItem = RENNONOR.DataLayer.ContactLog.Get(Nothing, Nothing, .ContactLogID, Nothing)

					' A failed fetch throws, which leaves SCREENDATA.CacheItem holding whatever it
					' had before.
					If Not cacheItem.Success Then

						Throw New ScreenDataException(cacheItem)

					End If

					' Zero or several rows also throw; the extra True argument distinguishes this
					' case from a failed fetch.
					If Not cacheItem.IsSingleRow Then

						Throw New ScreenDataException(cacheItem, True)

					End If

					SCREENDATA.CacheItem = cacheItem

				Else

					' Cleared for a new record so RefreshControls never reads values left over
					' from an earlier record.
					SCREENDATA.CacheItem = Nothing

				End If

			End With

		End Sub

#End Region

#Region "Public Methods"

		Public Sub RefreshControls()

			With _cfg.Fields

				' Events stay suppressed while values are assigned so change handlers don't run
				' mid-load; the Catch below turns them back on before rethrowing so a failure
				' cannot leave them off.
				WFSV.IsSuppressEvents = True
				Try

				' Only on the first refresh are all fields cleared and the ID taken from the spawn
				' parameters; later refreshes keep the current ContactLogID, such as the one
				' Main_Save stores.
				If Not _cfg.IsInitialised Then

					.ClientID = Nothing
					.ContactLogID = Nothing
					.ActionByUIDComboBox.SelectedValue = Nothing
					.ActionDateDatePicker.Value = Nothing
					.ActionPriorityIDComboBox.SelectedValue = Nothing
					.AddedByUIDComboBox.SelectedValue = Nothing
					.AddedDateTimeDateTimePicker.Value = Nothing
					.CompletedByUIDComboBox.SelectedValue = Nothing
					.CompletedDateTimeDateTimePicker.Value = Nothing
					.NotesTextBox.Value = Nothing
					.SubjectTextBox.Value = Nothing
					.ClientNameTextBox.Value = Nothing
					.ContactIDComboBox.SelectedValue = Nothing
					.ContactLogID = _cfg.SpawnParameters.ContactLogID

				End If

				LoadScreenData()

				' Only events are restored here; binding is skipped and IsDirty is left as it was.
				If _cfg.IsAbortAndClose Then

					WFSV.IsSuppressEvents = False

				Else

					'Initialising all the autocomplete and combolists, along with loading them with the correct values

					If .ContactLogID.HasValue() Then

						' An existing record takes ClientID from the record, a new record on its
						' first load takes it from the spawn parameters, and a later refresh of an
						' unsaved record keeps the ClientID it already has.
						.ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(ContactLog.Fields.CLIENTID, True)

					End If

					If Not .ContactLogID.HasValue() AndAlso Not _cfg.IsInitialised Then

						.ClientID = _cfg.SpawnParameters.ClientID

					End If

					' Each of the three user combos fetches its own list, each checked for
					' success, with Not .ContactLogID.HasValue() passed as the second argument,
					' which is True for a new record.
					SCREENDATA.ActionByUIDComboBox_CACHEITEM = RENNONOR.DataLayer.DBUser_List.Get(Nothing, Not .ContactLogID.HasValue(), True)

					If Not SCREENDATA.ActionByUIDComboBox_CACHEITEM.Success Then

						Throw New ScreenDataException(SCREENDATA.ActionByUIDComboBox_CACHEITEM)

					End If

					.ActionByUIDComboBox.Initialize(SCREENDATA.ActionByUIDComboBox_CACHEITEM.Data, DBUser_List.Fields.DBUSERID, DBUser_List.Fields.DISPLAYNAME)

					If .ContactLogID.HasValue() Then

						.ActionByUIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(ContactLog.Fields.ACTIONBYUID, True)

					End If

					'   actionbyuid :: combobox - screendata, loading the combobox with the lookup data, also setting the selected value.

					If .ContactLogID.HasValue() Then

						.ActionDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(ContactLog.Fields.ACTIONDATE, True)

					End If

					' ActionDateDatePicker Action Date : (datepicker)

					'  actiondate :: datepicker - screendata, assigning the value

					If Not .ContactLogID.HasValue() Then

						' Because events are suppressed, the business-logic handler for the action
						' date is called directly so its effect still applies whenever a value is
						' present on a new record.
						If .ActionDateDatePicker.Value IsNot Nothing Then

							_cfg.BusinessLogic.ActionDateDatePicker_ValueChanged_Action()

						End If

					End If

					SCREENDATA.ActionPriorityIDComboBox_CACHEITEM = RENNONOR.DataLayer.ActionPriority.Get
					If Not SCREENDATA.ActionPriorityIDComboBox_CACHEITEM.Success Then

						Throw New ScreenDataException(SCREENDATA.ActionPriorityIDComboBox_CACHEITEM)

					End If

					.ActionPriorityIDComboBox.Initialize(SCREENDATA.ActionPriorityIDComboBox_CACHEITEM.Data, ActionPriority.Fields.ACTIONPRIORITYID, ActionPriority.Fields.ACTIONPRIORITYNAME)

					If .ContactLogID.HasValue() Then

						.ActionPriorityIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(ContactLog.Fields.ACTIONPRIORITYID, True)

					End If

					'   actionpriorityid :: combobox - screendata, loading the combobox with the lookup data, also setting the selected value.

					SCREENDATA.AddedByUIDComboBox_CACHEITEM = RENNONOR.DataLayer.DBUser_List.Get(Nothing, Not .ContactLogID.HasValue(), True)

					If Not SCREENDATA.AddedByUIDComboBox_CACHEITEM.Success Then

						Throw New ScreenDataException(SCREENDATA.AddedByUIDComboBox_CACHEITEM)

					End If

					.AddedByUIDComboBox.Initialize(SCREENDATA.AddedByUIDComboBox_CACHEITEM.Data, DBUser_List.Fields.DBUSERID, DBUser_List.Fields.DISPLAYNAME)

					If .ContactLogID.HasValue() Then

						.AddedByUIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(ContactLog.Fields.ADDEDBYUID, True)

					End If

					If Not .ContactLogID.HasValue() AndAlso Not _cfg.IsInitialised Then

						' A new record on its first load defaults to the current user; on later
						' refreshes the user's own choice is kept.
						.AddedByUIDComboBox.SelectedValue = WFSV.CurrentUser.UserID

					End If

					'   addedbyuid :: combobox - screendata, loading the combobox with the lookup data, also setting the selected value.

					If .ContactLogID.HasValue() Then

						.AddedDateTimeDateTimePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(ContactLog.Fields.ADDEDDATETIME, True)

					End If

					If Not .ContactLogID.HasValue() AndAlso Not _cfg.IsInitialised Then

						' As with the added-by user, RENNONOR.SysDateTime is used only on the
						' first load of a new record.
						.AddedDateTimeDateTimePicker.Value = RENNONOR.SysDateTime

					End If

					'  addeddatetime :: datetimepicker - screendata, assigning the value

					SCREENDATA.CompletedByUIDComboBox_CACHEITEM = RENNONOR.DataLayer.DBUser_List.Get(Nothing, Not .ContactLogID.HasValue(), True)

					If Not SCREENDATA.CompletedByUIDComboBox_CACHEITEM.Success Then

						Throw New ScreenDataException(SCREENDATA.CompletedByUIDComboBox_CACHEITEM)

					End If

					.CompletedByUIDComboBox.Initialize(SCREENDATA.CompletedByUIDComboBox_CACHEITEM.Data, DBUser_List.Fields.DBUSERID, DBUser_List.Fields.DISPLAYNAME)

					If .ContactLogID.HasValue() Then

						.CompletedByUIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(ContactLog.Fields.COMPLETEDBYUID, True)

					End If

					'   completedbyuid :: combobox - screendata, loading the combobox with the lookup data, also setting the selected value.

					If .ContactLogID.HasValue() Then

						.CompletedDateTimeDateTimePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(ContactLog.Fields.COMPLETEDDATETIME, True)

					End If

					'  completeddatetime :: datetimepicker - screendata, assigning the value

					If .ContactLogID.HasValue() Then

						.NotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(ContactLog.Fields.NOTES, True)

					End If

					' Notes : (textbox)

					'   notes :: textbox - screendata, loading the textbox with data

					If .ContactLogID.HasValue() Then

						.SubjectTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(ContactLog.Fields.SUBJECT, True)

					End If

					' Subject : (textbox)

					'   subject :: textbox - screendata, loading the textbox with data

					If .ContactLogID.HasValue() Then

						.ClientNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(ContactLog.Fields.CLIENTNAME, True)

					End If

					If Not .ContactLogID.HasValue AndAlso .ClientID.HasValue() Then

						' For a new record the client name comes from a separate client lookup;
						' its result is not checked for success before the value is read.
						.ClientNameTextBox.Value = RENNONOR.DataLayer.Client.Get(.ClientID).GetSingleValue(Of String)(ZALRONOR.Common.DAL.Silos.Client.Fields.CLIENTNAME, True)

					End If

					' ClientName : (textbox)

					'   clientname :: textbox - screendata, loading the textbox with data

					If .ClientID.HasValue() Then

						' The contact list depends on the client: with a ClientID the combo is
						' made editable and loaded for that client, and without one its permission
						' is set to None and it is not loaded.
						.ContactIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable
						SCREENDATA.ContactIDComboBox_CACHEITEM = RENNONOR.DataLayer.Contact_SimpleList.Get(.ClientID, Nothing, Not .ContactLogID.HasValue())

						If Not SCREENDATA.ContactIDComboBox_CACHEITEM.Success Then

							Throw New ScreenDataException(SCREENDATA.ContactIDComboBox_CACHEITEM)

						End If

						.ContactIDComboBox.Initialize(SCREENDATA.ContactIDComboBox_CACHEITEM.Data, Contact_SimpleList.Fields.CONTACTID, Contact_SimpleList.Fields.CONTACTSHORTNAME)

					Else

						.ContactIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.None

					End If

					If .ContactLogID.HasValue() Then

						' This runs even when the contact combo was not loaded above because
						' ClientID was missing.
						.ContactIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(ContactLog.Fields.CONTACTID, True)

					End If

					'   contactid :: combobox - screendata, loading the combobox with the lookup data, also setting the selected value.

					WFSV.IsSuppressEvents = False

					' Reset after all assignments so values loaded by the screen are not counted
					' as user edits.
					IsDirty = False

				End If
				Catch
				WFSV.IsSuppressEvents = False
				Throw
				End Try

			End With

		End Sub

		''' <summary>
		''' Snapshots the three date values as InitialValue; Main_PreSave skips range checks for any
		''' date still equal to its snapshot, so this belongs after RefreshControls.
		''' </summary>
		Public Sub SetControlInitialValues()

			With _cfg.Fields

				.ActionDateDatePicker.InitialValue = .ActionDateDatePicker.Value
				.AddedDateTimeDateTimePicker.InitialValue = .AddedDateTimeDateTimePicker.Value
				.CompletedDateTimeDateTimePicker.InitialValue = .CompletedDateTimeDateTimePicker.Value

			End With

		End Sub

		''' <summary>
		''' Is Nothing for a new record until a subject is entered.
		''' </summary>
		Public Function GetScreenSubTitle() As String

			Return _cfg.Fields.SubjectTextBox.Value

		End Function

		''' <summary>
		''' A date is range-checked only when it is not Nothing and differs from its InitialValue,
		''' so a stored action date earlier than MinValue passes untouched but fails once it is
		''' changed to another date still below MinValue. All failures are gathered and shown
		''' together in one message, and the result is True only when there are none.
		''' </summary>
		Public Function Main_PreSave() As Boolean

			With _cfg.Fields

				Dim failedValidations As New List(Of String)

				If .ActionDateDatePicker.Value IsNot Nothing AndAlso Not .ActionDateDatePicker.Value.Equals(.ActionDateDatePicker.InitialValue) AndAlso .ActionDateDatePicker.Value < .ActionDateDatePicker.MinValue Then

					failedValidations.Add(String.Format("* Action Date is before the minimum date ({0:dd/MM/yyyy})", .ActionDateDatePicker.MinValue))

				End If

				If .ActionDateDatePicker.Value IsNot Nothing AndAlso Not .ActionDateDatePicker.Value.Equals(.ActionDateDatePicker.InitialValue) AndAlso .ActionDateDatePicker.Value > .ActionDateDatePicker.MaxValue Then

					failedValidations.Add(String.Format("* Action Date is after the maximum date ({0:dd/MM/yyyy})", .ActionDateDatePicker.MaxValue))

				End If

				If .AddedDateTimeDateTimePicker.Value IsNot Nothing AndAlso Not .AddedDateTimeDateTimePicker.Value.Equals(.AddedDateTimeDateTimePicker.InitialValue) AndAlso .AddedDateTimeDateTimePicker.Value < .AddedDateTimeDateTimePicker.MinValue Then

					failedValidations.Add(String.Format("* Log Date is before the minimum date ({0:dd/MM/yyyy})", .AddedDateTimeDateTimePicker.MinValue))

				End If

				If .AddedDateTimeDateTimePicker.Value IsNot Nothing AndAlso Not .AddedDateTimeDateTimePicker.Value.Equals(.AddedDateTimeDateTimePicker.InitialValue) AndAlso .AddedDateTimeDateTimePicker.Value > .AddedDateTimeDateTimePicker.MaxValue Then

					failedValidations.Add(String.Format("* Log Date is after the maximum date ({0:dd/MM/yyyy})", .AddedDateTimeDateTimePicker.MaxValue))

				End If

				If .CompletedDateTimeDateTimePicker.Value IsNot Nothing AndAlso Not .CompletedDateTimeDateTimePicker.Value.Equals(.CompletedDateTimeDateTimePicker.InitialValue) AndAlso .CompletedDateTimeDateTimePicker.Value < .CompletedDateTimeDateTimePicker.MinValue Then

					failedValidations.Add(String.Format("* Completed Date is before the minimum date ({0:dd/MM/yyyy})", .CompletedDateTimeDateTimePicker.MinValue))

				End If

				If .CompletedDateTimeDateTimePicker.Value IsNot Nothing AndAlso Not .CompletedDateTimeDateTimePicker.Value.Equals(.CompletedDateTimeDateTimePicker.InitialValue) AndAlso .CompletedDateTimeDateTimePicker.Value > .CompletedDateTimeDateTimePicker.MaxValue Then

					failedValidations.Add(String.Format("* Completed Date is after the maximum date ({0:dd/MM/yyyy})", .CompletedDateTimeDateTimePicker.MaxValue))

				End If

				If failedValidations.Count > 0 Then

					MessageBoxHelper.ShowOK(String.Join(vbNewLine, failedValidations), False)

				End If

				Return failedValidations.Count = 0

			End With

		End Function

		''' <summary>
		''' Sends every field to the save call. On success the returned value becomes ContactLogID,
		''' so a new record turns into an existing one for the next refresh. On failure, errors
		''' other than validation errors are logged before the user sees the message.
		''' </summary>
		Public Function Main_Save() As Boolean

			With _cfg.Fields

				Dim result As ProcResult

				result = RENNONOR.DataLayer.ContactLog_Client.Save(.ActionByUIDComboBox.SelectedValue, .ActionDateDatePicker.Value, .ActionPriorityIDComboBox.SelectedValue, .AddedByUIDComboBox.SelectedValue, .AddedDateTimeDateTimePicker.Value, .ClientID, .CompletedByUIDComboBox.SelectedValue, .CompletedDateTimeDateTimePicker.Value, .ContactIDComboBox.SelectedValue, .ContactLogID, .NotesTextBox.Value, .SubjectTextBox.Value)

				If result.Success Then

					.ContactLogID = result.ReturnValue
					Me.IsDirty = False

				Else

					If result.IsNotValidation Then

						MainForm.LogScreenProcResultError(result)

					End If

					MessageBoxHelper.ShowOK(result.UserErrorMessage, False)

				End If

				' Copied whether or not the save succeeded, so _cfg always reflects the latest
				' save attempt.
				_cfg.HasRowVersionValidation = result.HasRowVersionValidation

				Return result.Success

			End With

		End Function

		''' <summary>
		''' Deletes the record for the current ContactLogID and reports errors as Main_Save does; it
		''' changes neither the fields nor IsDirty.
		''' </summary>
		Public Function Delete() As Boolean

			Dim result As ProcResult

			result = RENNONOR.DataLayer.ContactLog.Delete(_cfg.Fields.ContactLogID)

			If result.Success Then

				Return True

			Else

				If result.IsNotValidation Then

					MainForm.LogScreenProcResultError(result)

				End If

				MessageBoxHelper.ShowOK(result.UserErrorMessage, False)
				Return False

			End If

		End Function

#End Region

	End Class
End Namespace
