' Loads lookup data into the editor's controls and saves the new product through the data layer,
' tracking unsaved changes in IsDirty. Configuration.Refresh calls RefreshControls.
' BusinessLogic.MainSaveButton_Click calls Main_PreSave and then Main_Save, in that order.
Option Explicit On
Option Infer Off

Imports ZALRONOR.Common
Imports ZALRONOR.Common.Helpers
Imports RalnoRo
Imports RalnoRo.WinForms.Settings

Namespace ProductSelection_CreateFromJob.Editor
	''' <summary>
	''' Databinder is System designed to configure all the setup with regards to controls on a screen.
	''' </summary>
	Public Class DataBinder
#Region " Member Variables "

		Private ReadOnly _cfg As Configuration
		''' <summary>
		''' Set True by BusinessLogic's field-change handlers, and cleared by RefreshControls and by
		''' a successful Main_Save.
		''' </summary>
		Public Property IsDirty As Boolean = False

#End Region

#Region " Contructors "

		Public Sub New(ByVal configuration As Configuration)
			_cfg = configuration
			IsDirty = False
		End Sub

#End Region

#Region " Databinding "

		Private Sub LoadScreenData()
		End Sub

		''' <summary>
		''' When the screen is not yet initialised, all fields are cleared first and JobID is taken
		''' from the spawn parameters. Events are suppressed while controls are filled. Every exit
		''' path, including the early abort return and a thrown data error, turns suppression back
		''' off.
		''' </summary>
		Public Sub RefreshControls()
			With _cfg.Fields
				WFSV.IsSuppressEvents = True
				If (Not _cfg.IsInitialised) Then
					.ProductID = Nothing
					.JobID = Nothing
					' Reset Combos and ValueList
					.ClientIDComboBox.SelectedValue = Nothing
					.EndClientIDComboBox.SelectedValue = Nothing
					' Reset Textboxes
					.NewProductNameTextBox.Value = Nothing
				End If

				LoadScreenData()
				' Fetch Data from Layer and Bind
				If _cfg.IsAbortAndClose Then
					WFSV.IsSuppressEvents = False
					Return
				End If

				If Not .ProductID.HasValue Then
					If Not _cfg.IsInitialised Then
						.JobID = _cfg.SpawnParameters.JobID
					End If
				End If

				Try
				' A failed load throws ScreenDataException for the caller to turn into abort and
				' close. When a product exists, the combo selection is read from the cached
				' product row.
				SCREENDATA.ClientIDComboBox_CACHEITEM = RENNONOR.DataLayer.Client_SimpleList.Get(Not .ProductID.HasValue)
				If Not SCREENDATA.ClientIDComboBox_CACHEITEM.Success Then Throw New Structures.ScreenDataException(SCREENDATA.ClientIDComboBox_CACHEITEM, False)
				.ClientIDComboBox.Initialize(SCREENDATA.ClientIDComboBox_CACHEITEM.Data, ZALRONOR.Common.DAL.Silos.Client_SimpleList.Fields.CLIENTID, DAL.Silos.Client_SimpleList.Fields.CLIENTNAME)
				If .ProductID.HasValue Then .ClientIDComboBox.SelectedValue = CType(SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.Product.Fields.CLIENTID, True), Integer?)

				SCREENDATA.EndClientIDComboBox_CACHEITEM = RENNONOR.DataLayer.EndClient.Get(Not .ProductID.HasValue)
				If Not SCREENDATA.EndClientIDComboBox_CACHEITEM.Success Then Throw New Structures.ScreenDataException(SCREENDATA.EndClientIDComboBox_CACHEITEM, False)
				.EndClientIDComboBox.Initialize(SCREENDATA.EndClientIDComboBox_CACHEITEM.Data, ZALRONOR.Common.DAL.Silos.EndClient.Fields.ENDCLIENTID, DAL.Silos.EndClient.Fields.ENDCLIENTNAME)
				If .ProductID.HasValue Then .EndClientIDComboBox.SelectedValue = CType(SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.Product.Fields.ENDCLIENTID, True), Integer?)

				Finally
				WFSV.IsSuppressEvents = False
				End Try

				IsDirty = False
			End With
		End Sub

		Public Sub SetControlInitialValues()
		End Sub

#End Region

#Region " General "

		Public Function Main_PreSave() As Boolean
			With _cfg.Fields
				Dim errorList As New List(Of String)

				' Show Errors
				If errorList.Count > 0 Then
					WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(vbCrLf, errorList), False)
				End If
				Return errorList.Count = 0
			End With
		End Function

		Public Function Main_Save() As Boolean
			Dim result As DAL.Framework.ProcResult

			With _cfg.Fields
				' On success, the returned id becomes ProductID, so GetState then reports Edit. On
				' failure, the message is always shown, but only non-validation errors are logged.
				' HasRowVersionValidation is copied either way.
				result = RENNONOR.DataLayer.ProductSelection_CreateFromJob.Execute(.ClientIDComboBox.SelectedValue, .EndClientIDComboBox.SelectedValue, .JobID, Nothing, CType(.NewProductNameTextBox.Value, String))
				If result.Success Then
					.ProductID = result.ReturnValue
					IsDirty = False
				Else
					If (result.IsNotValidation) Then MainForm.LogScreenProcResultError(result)
					WinForms.Helpers.MessageBoxHelper.ShowOK(result.UserErrorMessage, False)
				End If
				_cfg.HasRowVersionValidation = result.HasRowVersionValidation
			End With

			Return result.Success
		End Function
#End Region

	End Class
End Namespace
