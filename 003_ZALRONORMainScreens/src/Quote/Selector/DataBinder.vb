Imports ZALRONOR.Common
Imports RalnoRo.WinForms.Settings
Imports ZALRONOR.Common.Structures
Imports ZALRONOR.Common.Helpers

Namespace Quote.Selector
	Public Class DataBinder
		Private ReadOnly _cfg As Configuration

		Public Property IsDirty As Boolean = False

		Public Sub New(configuration As Configuration)
			_cfg = configuration
			IsDirty = False
		End Sub

#Region " RefreshData "

		Public Sub Refresh_Grid()
			With _cfg.Fields
				.Grid.ControlPermissions.ResetState()

				' The grid is disabled when there is nothing to search by: no ID, empty text, no
				' filter and not display-on-load.
				If Not .QuoteID.HasValue And .SearchTextBox.Value Is Nothing And Not Filters_IsSelected() And Not _cfg.IsDisplayOnLoad Then
					.Grid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
				Else
					.Grid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Data

					' A query runs only when there is an ID, some text, the screen is already
					' initialised, or display-on-load is set. A failed result throws, and the
					' caller's catch handles it.
					If .QuoteID.HasValue OrElse .SearchTextBox.Value IsNot Nothing OrElse _cfg.IsInitialised OrElse _cfg.IsDisplayOnLoad Then

						Grid_DATA.CacheItem = RENNONOR.DataLayer.Quote_Search.Get(CType(.SearchTextBox.Value, String), False, .QuoteID, .Main_ClientIDFilter)

						If Grid_DATA.CacheItem.Success = False Then
							Throw New ScreenDataException(Grid_DATA.CacheItem, False)
						Else
							.Grid.RefreshGrid(Grid_DATA.CacheItem.Data, Nothing)

							' On first show with a spawned ID, for example 5, the grid selects row
							' 5 and copies that row's quote number into the search box. If there
							' is no current row, the text is cleared and the search is run again.
							If .QuoteID.HasValue AndAlso Not _cfg.IsInitialised Then
								If .Grid.CurrentRow(False) IsNot Nothing Then
									.Grid.SelectRow(.QuoteID.Value)
									.SearchTextBox.Value = .Grid.CurrentRow(False).Value(Fields.Grid_Columns.QuoteNoText)
								Else
									.SearchTextBox.Value = Nothing
									_cfg.BusinessLogic.SearchTextBox_Validated(Nothing, Nothing)
								End If
							End If

						End If
					End If

				End If
				.Grid.ApplyPermissionType()

				' This is cleared after every refresh so the next validation compares against the
				' current filters.
				.HasFiltersChanged = False
			End With
		End Sub

		Public Sub RefreshTabFilters_MainTab()
			Try
				With _cfg.Fields
					' The client filter is reset only before first initialisation. After that, the
					' user's filter survives refreshes.
					If Not _cfg.IsInitialised Then
						.Main_ClientIDFilter = Nothing
					End If

					If _cfg.SpawnParameters.Main_ClientID IsNot Nothing AndAlso Not _cfg.MainTab_IsInitialised Then
						.Main_ClientIDFilter = _cfg.SpawnParameters.Main_ClientID
					End If
				End With

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg, Nothing)
				End If
			End Try

		End Sub


#End Region

#Region " RefreshControls "

		Public Sub RefreshControls()
			With _cfg.Fields
				' Events are suppressed while values are set so that change handlers do not fire.
				WFSV.IsSuppressEvents = True

				If Not _cfg.IsInitialised Then
					.QuoteID = Nothing
					.QuoteNoText = Nothing
					.SearchTextBox.Value = Nothing
				End If

				' This runs even after initialisation, so each refresh restores the spawned ID.
				.QuoteID = _cfg.SpawnParameters.QuoteID


				WFSV.IsSuppressEvents = False

				IsDirty = False
			End With
		End Sub

#End Region

#Region " Filter Logic "

		''' <summary>
		''' This always returns False, so in Refresh_Grid the filter test never enables the grid on
		''' its own.
		''' </summary>
		Public Function Filters_IsSelected() As Boolean
			With _cfg.Fields
				Return False
			End With
		End Function

#End Region

	End Class
End Namespace
