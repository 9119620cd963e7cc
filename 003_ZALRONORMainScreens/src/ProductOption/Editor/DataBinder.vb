Imports ZALRONOR.Common
Imports ZALRONOR.Common.Helpers
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings

Namespace ProductOption.Editor
	Public Class DataBinder
		Private ReadOnly _cfg As Configuration

		''' <summary>
		''' Gets or sets a value indicating whether this instance is dirty.
		''' </summary>
		''' <value>
		'''   <c>true</c> if this instance is dirty; otherwise, <c>false</c>.
		''' </value>
		''' <remarks>
		''' When IsDirty is True then there is information that is not committed to the database.
		''' </remarks>
		Public Property IsDirty As Boolean = False

		''' <summary>
		''' Initializes a new instance of the <see cref="DataBinder"/> class.
		''' </summary>
		''' <param name="configuration">The configuration.</param>
		Public Sub New(configuration As Configuration)
			_cfg = configuration
			IsDirty = False
		End Sub

		''' <summary>
		''' Loads the screen data.
		''' </summary>
		Private Sub LoadScreenData()
		End Sub

		Public Sub RefreshControls()
			With _cfg.Fields
				' Events stay off while loaded values are written. They must be switched back on
				' at every exit, including the abort exit below.
				WFSV.IsSuppressEvents = True
				' Fields are cleared only on the first load. Later refreshes keep ProductOptionID,
				' so a saved option reloads from the cache.
				If Not _cfg.IsInitialised Then
					.IsActive = False
					.ProductFullName = Nothing
					.ProductID = Nothing
					.ProductOptionID = Nothing
					.ProductOptionNameTextBox.Value = Nothing
				End If

				LoadScreenData()

				If _cfg.IsAbortAndClose Then
					WFSV.IsSuppressEvents = False
					Exit Sub
				End If

				' With an ID, values come from the cache. Without one, a new option defaults to
				' active and takes its ProductID from the spawn parameters.
				If .ProductOptionID IsNot Nothing Then .IsActive = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(ZALRONOR.Common.DAL.Silos.ProductOption.Fields.ISACTIVE, True)
				If .ProductOptionID Is Nothing AndAlso Not _cfg.IsInitialised Then .IsActive = True

				If .ProductOptionID IsNot Nothing Then .ProductFullName = SCREENDATA.CacheItem.GetSingleValue(Of String)(ZALRONOR.Common.DAL.Silos.ProductOption.Fields.PRODUCTFULLNAME, True)
				If .ProductOptionID IsNot Nothing Then .ProductID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(ZALRONOR.Common.DAL.Silos.ProductOption.Fields.PRODUCTID, True)
				If .ProductOptionID Is Nothing AndAlso Not _cfg.IsInitialised Then .ProductID = _cfg.SpawnParameters.ProductID

				If .ProductOptionID IsNot Nothing Then .ProductOptionNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(ZALRONOR.Common.DAL.Silos.ProductOption.Fields.PRODUCTOPTIONNAME, True)

				WFSV.IsSuppressEvents = False
				' Freshly loaded values count as committed.
				IsDirty = False
			End With
		End Sub

		Public Sub SetControlInitialValues()
		End Sub

		Public Function GetScreenSubTitle() As String
			Return _cfg.Fields.ProductFullName
		End Function

		''' <summary>
		''' Returns True only when no messages were collected. Any messages are shown together, one
		''' per line.
		''' </summary>
		Public Function Main_PreSave() As Boolean
			With _cfg.Fields
				Dim messageList As New List(Of String)()

				'If there are messages then show them to the user.
				If messageList.Count > 0 Then
					MessageBoxHelper.ShowOK(String.Join(vbNewLine, messageList), False)
				End If

				Return messageList.Count = 0
			End With
		End Function

		Public Function Main_Save() As Boolean
			With _cfg.Fields

				' IsActive.Value needs IsActive to be set. RefreshControls sets it on the first
				' load, either from the cache or to True.
				Dim ro As DAL.Framework.ProcResult = RENNONOR.DataLayer.ProductOption.Save(.IsActive.Value, .ProductID, .ProductOptionID, CStr(.ProductOptionNameTextBox.Value))

				If ro.Success Then
					' From now on RefreshControls treats the screen as an existing option.
					.ProductOptionID = ro.ReturnValue
					IsDirty = False
				Else
					' Only non-validation failures are logged, but the user message is shown for
					' every failure.
					If ro.IsNotValidation Then
						MainForm.LogScreenProcResultError(ro, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\ProductOption\ProductOption.Editor\" & "DataBinder.vb", "Main_Save")
					End If

					MessageBoxHelper.ShowOK(ro.UserErrorMessage, False)
				End If

				' Copied on both success and failure.
				_cfg.HasRowVersionValidation = ro.HasRowVersionValidation

				Return ro.Success
			End With
		End Function
	End Class
End Namespace
