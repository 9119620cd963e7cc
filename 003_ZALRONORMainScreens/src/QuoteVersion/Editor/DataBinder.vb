' Moves data between the data layer and the editor fields. It loads the source quote into
' SCREENDATA.CacheItem, fills the user combo and the date picker, validates the date, and saves by
' executing Quote_Copy with the field values. Configuration.Refresh calls RefreshControls, and
' ShowScreen calls SetControlInitialValues. The save path runs Main_PreSave and then Main_Save.
' IsDirty is cleared after each rebind and each successful save, and Configuration.Refresh reads
' it.
Imports ZALRONOR.Common
Imports ZALRONOR.Common.DAL
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Structures
Imports ZALRONOR.Main.Controls
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings


Namespace QuoteVersion.Editor

	Public Class DataBinder

#Region " Field Initialisation "

		Private ReadOnly _cfg As Configuration

		Public Property IsDirty As Boolean = False

		Public Sub New(configuration As Configuration)
			_cfg = configuration
			IsDirty = False
		End Sub

#End Region


#Region " Common and Update Required Properties "

		''' <summary>
		''' Throws ScreenDataException when the fetch fails or does not return a single row, passing
		''' True in the row-count case. When there is no QuoteID, the cache is cleared.
		''' </summary>
		Private Sub LoadScreenData()

			With _cfg.Fields
				If .QuoteID.HasValue Then
					Dim cache As CacheItem = RENNONOR.DataLayer.Quote_Editor.Get(.QuoteID)

					If Not cache.Success Then Throw New ScreenDataException(cache)
					If Not cache.IsSingleRow Then Throw New ScreenDataException(cache, True)

					SCREENDATA.CacheItem = cache
				Else
					SCREENDATA.CacheItem = Nothing
				End If
			End With
		End Sub

		Public Sub RefreshControls()

			With _cfg.Fields
				WFSV.IsSuppressEvents = True
				Try

				' Only the first refresh resets the fields and takes QuoteID from the spawn
				' parameters. Later refreshes keep the current QuoteID, which after a save is the
				' new copy's ID.
				If Not _cfg.IsInitialised Then
					.QuoteID = Nothing
					.IsNewQuoteNo = False
					.NewQuoteID = Nothing
					.QuoteByUIDComboBox.SelectedValue = Nothing
					.QuoteDateDatePicker.Value = Nothing

					.QuoteID = _cfg.SpawnParameters.QuoteID
				End If

				LoadScreenData()
				If _cfg.IsAbortAndClose Then
					Return
				End If
				' Both branches set IsNewQuoteNo to False, so after the first refresh it is False
				' whether or not a quote was loaded.
				If .QuoteID.HasValue Then

					If Not _cfg.IsInitialised Then
						
						.IsNewQuoteNo = False
						
					End If
				End If
				If .QuoteID Is Nothing Then

					If Not _cfg.IsInitialised Then
						
						.IsNewQuoteNo = False
						
					End If
				End If
				' The second argument is True only when no quote is loaded.
				SCREENDATA.QuoteByUIDComboBox_CACHEITEM = RENNONOR.DataLayer.DBUser_List.[Get](Nothing, .QuoteID Is Nothing, True, Nothing)

				If Not SCREENDATA.QuoteByUIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.QuoteByUIDComboBox_CACHEITEM)
				' The combo's value is DBUSERID and its displayed text is DISPLAYNAME.
				.QuoteByUIDComboBox.Initialize(SCREENDATA.QuoteByUIDComboBox_CACHEITEM.Data, ZALRONOR.Common.DAL.Silos.DBUser_List.Fields.DBUSERID, ZALRONOR.Common.DAL.Silos.DBUser_List.Fields.DISPLAYNAME)

				'Common
				If .QuoteID.HasValue Then
					' Without a QuoteID, the combo and date keep their current values, which are
					' Nothing after the first reset.
					.QuoteByUIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.Quote_Editor.Fields.QUOTEBYUID)
				End If
				If .QuoteID.HasValue Then
					.QuoteDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(Silos.Quote_Editor.Fields.QUOTEDATE)
				End If

				Finally
				' The Finally block re-enables events even when a ScreenDataException escapes, but
				' IsDirty is cleared only on normal completion.
				WFSV.IsSuppressEvents = False
				End Try
				IsDirty = False
			End With

		End Sub

		Public Sub SetControlInitialValues()
			With _cfg.Fields
				.QuoteDateDatePicker.InitialValue = .QuoteDateDatePicker.Value
			End With

		End Sub

#End Region


#Region " Pre-Save Validation "

		Public Function Main_PreSave() As Boolean

			With _cfg.Fields

				Dim validationList As New List(Of String)

				'Date bounds checking
				If .QuoteDateDatePicker.Value IsNot Nothing AndAlso Not .QuoteDateDatePicker.Value.Equals(.QuoteDateDatePicker.InitialValue) AndAlso .QuoteDateDatePicker.Value < .QuoteDateDatePicker.MinValue Then validationList.Add(String.Format("* Quote Date is before the minimum date ({0:dd/MM/yyyy})", .QuoteDateDatePicker.MinValue))
				If .QuoteDateDatePicker.Value IsNot Nothing AndAlso Not .QuoteDateDatePicker.Value.Equals(.QuoteDateDatePicker.InitialValue) AndAlso .QuoteDateDatePicker.Value > .QuoteDateDatePicker.MaxValue Then validationList.Add(String.Format("* Quote Date is after the maximum date ({0:dd/MM/yyyy})", .QuoteDateDatePicker.MaxValue))
				
				If validationList.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbCrLf, validationList))
				Return validationList.Count = 0
			End With
		End Function

#End Region


#Region " Save "

		Public Function Main_Save() As Boolean
			With _cfg.Fields
				' On success, QuoteID becomes the returned ID, so a later RefreshControls loads
				' the new copy.
				Dim result As ProcResult = RENNONOR.DataLayer.Quote_Copy.Execute(Nothing, Nothing, .IsNewQuoteNo.Value, .NewQuoteID, .QuoteByUIDComboBox.SelectedValue, .QuoteDateDatePicker.Value, .QuoteID)
				If result.Success Then
					.QuoteID = result.ReturnValue
					IsDirty = False
				Else
					' Only non-validation failures are logged, but the user message is shown for
					' every failure.
					If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
					MessageBoxHelper.ShowOK(result.UserErrorMessage)
				End If
				' The row-version flag is copied whether or not the save succeeded.
				_cfg.HasRowVersionValidation = result.HasRowVersionValidation
				Return result.Success
			End With
		End Function

#End Region

	End Class

End Namespace
