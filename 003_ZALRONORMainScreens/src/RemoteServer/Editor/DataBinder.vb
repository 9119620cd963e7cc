' Moves one remote server record between the data layer and the editor's controls. RefreshControls
' blanks the controls on first load and calls LoadScreenData to fetch the row for
' Fields.RemoteServerID into SCREENDATA.CacheItem. It then copies each column into its control and
' fills the server type combo box. Main_PreSave checks the port range before Main_Save writes
' every field back. IsDirty is cleared after a completed refresh and after a successful save, and
' Configuration.Refresh reads it to decide whether to reload.
Imports ZALRONOR.Common
Imports ZALRONOR.Common.DAL
Imports ZALRONOR.Common.Structures
Imports ZALRONOR.Common.Helpers
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers

Namespace RemoteServer.Editor
Public Class DataBinder

	Private ReadOnly _cfg As Configuration
	Public Property IsDirty As Boolean = False

	Sub New(ByVal configuration As Configuration)
		_cfg = configuration
		IsDirty = False
	End Sub

	''' <summary>
	''' Without a RemoteServerID the cache is cleared and the screen edits a new record. With one, a
	''' failed fetch throws, and a result that is not exactly one row throws with the second flag
	''' set.
	''' </summary>
	Private Sub LoadScreenData()

		With _cfg.Fields

			If (.RemoteServerID.HasValue) Then
				Dim cacheItem As DAL.Framework.CacheItem = RENNONOR.DataLayer.RemoteServer.Get(.RemoteServerID)

				If (Not cacheItem.Success) Then
					Throw New ScreenDataException(cacheItem)
				ElseIf (Not cacheItem.IsSingleRow) Then
					Throw New ScreenDataException(cacheItem, True)
				Else
					SCREENDATA.CacheItem = cacheItem
				End If

			Else
				SCREENDATA.CacheItem = Nothing
			End If

		End With

	End Sub

	Public Sub RefreshControls()

		With _cfg.Fields

			' Events stay suppressed while values are set here, so the Controller's change
			' handlers do not run for loaded data; the Finally turns them back on even after an
			' exception or the Exit Sub below.
			WFSV.IsSuppressEvents = True
			Try

			' On first load every control is blanked and the ID comes from SpawnParameters, so a
			' missing ID opens an empty form for a new record.
			If (Not _cfg.IsInitialised) Then
				.RemoteServerID = Nothing

				.AdminNameTextBox.Value = Nothing
				.DisplayNameTextBox.Value = Nothing
				.EmailSignatureTextBox.Value = Nothing
				.IsSecureCheckBox.IsChecked = False
				.LoginPasswordTextBox.Value = Nothing
				.PortTextBox.Value = Nothing
				.RootFolderTextBox.Value = Nothing
				.ServerNameTextBox.Value = Nothing
				.ServerTypeIDComboBox.SelectedValue = Nothing
				.UNCFolderTextBox.Value = Nothing
				.UserNameTextBox.Value = Nothing
				.RemoteServerID = _cfg.SpawnParameters.RemoteServerID
			End If

			LoadScreenData()

			' Leaving here skips the IsDirty reset at the end.
			If (_cfg.IsAbortAndClose) Then
				Exit Sub
			End If

			If (.RemoteServerID.HasValue) Then
				.AdminNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.RemoteServer.Fields.ADMINNAME)
			End If

			If (.RemoteServerID.HasValue) Then
				.DisplayNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.RemoteServer.Fields.DISPLAYNAME)
			End If

			If (.RemoteServerID.HasValue) Then
				.EmailSignatureTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.RemoteServer.Fields.EMAILSIGNATURE)
			End If

			If (.RemoteServerID.HasValue) Then
				.IsSecureCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.RemoteServer.Fields.ISSECURE)
			End If

			' A new record starts unchecked only on first load; later refreshes keep the current
			' check state.
			If (Not .RemoteServerID.HasValue) Then
				If (Not _cfg.IsInitialised) Then
					.IsSecureCheckBox.IsChecked = False
				End If
			End If

			If (.RemoteServerID.HasValue) Then
				.LoginPasswordTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.RemoteServer.Fields.LOGINPASSWORD)
			End If

			If (.RemoteServerID.HasValue) Then
				.PortTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.RemoteServer.Fields.PORT)
			End If

			If (.RemoteServerID.HasValue) Then
				.RootFolderTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.RemoteServer.Fields.ROOTFOLDER)
			End If

			If (.RemoteServerID.HasValue) Then
				.ServerNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.RemoteServer.Fields.SERVERNAME)
			End If
			' Get initial the datasource for the ComboBox control
			SCREENDATA.ServerTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.RemoteServerType.Get()
			' Is the ComboBox datasource valid?
			If Not SCREENDATA.ServerTypeIDComboBox_CACHEITEM.Success Then
				Throw New ScreenDataException(SCREENDATA.ServerTypeIDComboBox_CACHEITEM)
			Else
				' Initialise the ComboBox control with the datasource
				.ServerTypeIDComboBox.Initialize(SCREENDATA.ServerTypeIDComboBox_CACHEITEM.Data, Silos.RemoteServerType.Fields.SERVERTYPEID, Silos.RemoteServerType.Fields.SERVERTYPENAME)
			End If
			' The selected value is assigned only after Initialize has filled the list from the
			' server types, which are fetched on every refresh, new record or not.
			If (.RemoteServerID.HasValue) Then
				.ServerTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.RemoteServer.Fields.SERVERTYPEID)
			End If

			If (.RemoteServerID.HasValue) Then
				.UNCFolderTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.RemoteServer.Fields.UNCFOLDER)
			End If

			If (.RemoteServerID.HasValue) Then
				.UserNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.RemoteServer.Fields.USERNAME)
			End If

			Finally
			WFSV.IsSuppressEvents = False
			End Try
			IsDirty = False

		End With

	End Sub

	Public Sub SetControlInitialValues()
	End Sub

	Public Function GetScreenSubTitle() As String
		Return _cfg.Fields.ServerNameTextBox.Value
	End Function

	''' <summary>
	''' An empty port skips both checks. For example, with MinValue 1 and a port of 0, the list gets
	''' the minimum message, the user sees it and the function returns False; an in-range port
	''' returns True with no message.
	''' </summary>
	Public Function Main_PreSave() As Boolean

		With _cfg.Fields
			Dim validationList As New List(Of String)

			If Not .PortTextBox.Value Is Nothing Then
				If (.PortTextBox.Value < .PortTextBox.MinValue) Then
					validationList.Add(String.Format("* Port is less than the minimum value ({0})", .PortTextBox.MinValue))
				End If
			End If
			If Not .PortTextBox.Value Is Nothing Then
				If (.PortTextBox.Value > .PortTextBox.MaxValue) Then
					validationList.Add(String.Format("* Port is greater than the maximum value ({0})", .PortTextBox.MaxValue))
				End If
			End If

			If validationList.Count > 0 Then
				MessageBoxHelper.ShowOK(String.Join(vbNewLine, validationList))
			End If

			Return validationList.Count = 0
		End With

	End Function

	Public Function Main_Save() As Boolean

		With _cfg.Fields

			' RemoteServerID is passed as it stands, which is Nothing for a record not yet saved.
			Dim procResult As DAL.Framework.ProcResult = RENNONOR.DataLayer.RemoteServer.Save(.AdminNameTextBox.Value,
																						  .DisplayNameTextBox.Value,
																						  .EmailSignatureTextBox.Value,
																						  .IsSecureCheckBox.IsChecked,
																						  .LoginPasswordTextBox.Value,
																						  .PortTextBox.Value,
																						  .RemoteServerID,
																						  .RootFolderTextBox.Value,
																						  .ServerNameTextBox.Value,
																						  .ServerTypeIDComboBox.SelectedValue,
																						  .UNCFolderTextBox.Value,
																						  .UserNameTextBox.Value)
			If (procResult.Success) Then
				' Keeping the returned ID means later saves and refreshes work on the stored
				' record.
				.RemoteServerID = procResult.ReturnValue
				IsDirty = False
			Else
				' Only failures not flagged as validation are logged, but the user sees the
				' message in either case.
				If (procResult.IsNotValidation) Then
					MainForm.LogScreenProcResultError(procResult)
				End If
				MessageBoxHelper.ShowOK(procResult.UserErrorMessage)
			End If

			' Copied whether or not the save succeeded.
			_cfg.HasRowVersionValidation = procResult.HasRowVersionValidation
			Return procResult.Success

		End With

	End Function

End Class
End Namespace
