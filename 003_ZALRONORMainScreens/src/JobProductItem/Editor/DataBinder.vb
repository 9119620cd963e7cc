' Moves the job product item between the data layer and the editor's fields and controls, then
' validates, saves and deletes it. RefreshControls, called from Configuration.Refresh, first
' resets every field from the spawn parameters if the screen isn't initialised. It then loads the
' record into the shared SCREENDATA cache, copies its columns into the fields and fills the
' product option list. A Nothing JobProductItemID means a new item with no record loaded. Data
' layer failures during loading throw ScreenDataException for Configuration.Refresh to catch. Save
' and delete failures show a message, and all but validation failures are logged.
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Structures
Imports RalnoRo.WinForms.Settings

Namespace JobProductItem.Editor
    Public Class DataBinder

#Region "Members"
        ''' <summary>
        ''' The parent configuration supplies Fields, SpawnParameters and the initialised and abort
        ''' flags.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
#End Region

#Region "Constructors"
        Public Sub New(configuration As Configuration)
            ' Set the private reference to the parent
            _cfg = configuration
            IsDirty = False
        End Sub
#End Region

#Region "Properties"
        ''' <summary>
        ''' Configuration.Refresh skips the reload while this is True on an initialised screen with
        ''' valid data; a reload or a successful save sets it back to False.
        ''' </summary>
        Public Property IsDirty As Boolean = False
#End Region

#Region "Methods"
        ''' <summary>
        ''' Load data from the API
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub LoadScreenData()
            With _cfg.Fields
                ' No ID means a new item, so no record is fetched and the cache is cleared.
                If .JobProductItemID Is Nothing Then
                    SCREENDATA.CacheItem = Nothing
                Else
                    Dim jobProductItemCache As CacheItem = RENNONOR.DataLayer.JobProductItem.Get(False, Nothing, .JobProductItemID, Nothing)
                    ' A failed fetch throws, and so does a result that isn't a single row, with
                    ' the second argument set to True.
                    If Not jobProductItemCache.Success Then Throw New ScreenDataException(jobProductItemCache)
                    If Not jobProductItemCache.IsSingleRow Then Throw New ScreenDataException(jobProductItemCache, True)
                    SCREENDATA.CacheItem = jobProductItemCache
                End If
            End With
        End Sub

        ''' <summary>
        ''' Update ui.
        ''' </summary>
        ''' <remarks>[Pull]</remarks>
        Public Sub RefreshControls()
            With _cfg.Fields
                ' Events stay suppressed while controls are filled, and the Finally block turns
                ' them back on even when a load throws.
                WFSV.IsSuppressEvents = True
                Try

                ' Set initial values for some fields to include in parameters etc
                If Not _cfg.IsInitialised Then
                    .HasOpenProductionList = False
                    .IsNotCurrent = False
                    .JobProductID = Nothing
                    .JobProductItemID = Nothing
                    .ProductFullName = Nothing
                    .ProductID = Nothing
                    .ItemQtyTextBox.Value = Nothing
                    .ProductOptionIDComboBox.SelectedValue = Nothing
                    ' A Nothing spawn ID leaves the screen adding a new item.
                    .JobProductItemID = _cfg.SpawnParameters.JobProductItemID
                End If

                LoadScreenData()

                ' Leaving here still runs the Finally block, but IsDirty is left unchanged.
                If _cfg.IsAbortAndClose Then
                    Exit Sub
                End If

                ' Each column is copied only when a record is loaded; for a new item the fields
                ' keep their current values, and HasOpenProductionList is forced False only before
                ' initialisation.
                If .JobProductItemID IsNot Nothing Then .HasOpenProductionList = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(ZALRONOR.Common.DAL.Silos.JobProductItem.Fields.HASOPENPRODUCTIONLIST)
                If .JobProductItemID Is Nothing Then
                    If Not _cfg.IsInitialised Then
                        .HasOpenProductionList = False
                    End If
                End If
                If .JobProductItemID IsNot Nothing Then .IsNotCurrent = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(ZALRONOR.Common.DAL.Silos.JobProductItem.Fields.ISNOTCURRENT)
                If .JobProductItemID IsNot Nothing Then .JobProductID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(ZALRONOR.Common.DAL.Silos.JobProductItem.Fields.JOBPRODUCTID)
                If .JobProductItemID IsNot Nothing Then .ProductFullName = SCREENDATA.CacheItem.GetSingleValue(Of String)(ZALRONOR.Common.DAL.Silos.JobProductItem.Fields.PRODUCTFULLNAME)
                If .JobProductItemID IsNot Nothing Then .ProductID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(ZALRONOR.Common.DAL.Silos.JobProductItem.Fields.PRODUCTID)
                If .JobProductItemID IsNot Nothing Then .ItemQtyTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(ZALRONOR.Common.DAL.Silos.JobProductItem.Fields.ITEMQTY)
                ' The option list is filled only when a product is known. ProductOption.Get gets
                ' True as its first argument only for a new item, and a failed fetch throws.
                If .ProductID IsNot Nothing Then
                    .ProductOptionIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Allowed
                    SCREENDATA.ProductOptionIDComboBox_CACHEITEM = RENNONOR.DataLayer.ProductOption.Get(.JobProductItemID Is Nothing, .ProductID, Nothing, Nothing)
                    If Not SCREENDATA.ProductOptionIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.ProductOptionIDComboBox_CACHEITEM)
                    .ProductOptionIDComboBox.Initialize(SCREENDATA.ProductOptionIDComboBox_CACHEITEM.Data, ZALRONOR.Common.DAL.Silos.ProductOption.Fields.PRODUCTOPTIONID, ZALRONOR.Common.DAL.Silos.ProductOption.Fields.PRODUCTOPTIONNAME)
                Else
                    ' With no product the combo box's dependency permission is Blocked.
                    .ProductOptionIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Blocked
                End If
                ' The stored option is selected only after the list is populated, so its ID can be
                ' matched against the list's entries.
                If .JobProductItemID IsNot Nothing Then .ProductOptionIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(ZALRONOR.Common.DAL.Silos.JobProductItem.Fields.PRODUCTOPTIONID)

                Finally
                WFSV.IsSuppressEvents = False
                End Try
                IsDirty = False
            End With
        End Sub

        Public Sub SetControlInitialValues()

        End Sub

        Public Function GetScreenSubTitle() As String
            ' The subtitle is the product full name, which stays Nothing until a record is loaded.
            Return _cfg.Fields.ProductFullName
        End Function


        Public Function Main_PreSave() As Boolean
            With _cfg.Fields
                Dim validationMessages As New List(Of String)

                ' A Nothing quantity passes both checks. With a minimum of 1, a value of 0.5 adds
                ' only the first message.
                If .ItemQtyTextBox.Value IsNot Nothing AndAlso .ItemQtyTextBox.Value < .ItemQtyTextBox.MinValue Then
                    validationMessages.Add(String.Format("* Quantity Required is less than the minimum value ({0})", .ItemQtyTextBox.MinValue))
                End If

                If .ItemQtyTextBox.Value IsNot Nothing AndAlso .ItemQtyTextBox.Value > .ItemQtyTextBox.MaxValue Then
                    validationMessages.Add(String.Format("* Quantity Required is greater than the maximum value ({0})", .ItemQtyTextBox.MaxValue))
                End If


                ' All messages are shown together, one per line, and True is returned only when
                ' none were added.
                If validationMessages.Count > 0 Then
                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(vbCrLf, validationMessages))
                End If

                Return (validationMessages.Count = 0)
            End With
        End Function

        Public Function Main_Save() As Boolean
            With _cfg.Fields
                ' For a new item JobProductItemID is Nothing here.
                Dim procResult As ProcResult = RENNONOR.DataLayer.JobProductItem.Save(.ItemQtyTextBox.Value, .JobProductID, .JobProductItemID, .ProductID, .ProductOptionIDComboBox.SelectedValue)
                If procResult.Success Then
                    ' The returned ID is kept, so a new item is edited from now on and the next
                    ' refresh loads the saved record.
                    .JobProductItemID = procResult.ReturnValue
                    IsDirty = False
                Else
                    ' Every failure shows its user message, but only non-validation failures are
                    ' logged.
                    If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(procResult.UserErrorMessage)
                End If
                ' The row-version flag is copied to the configuration after success and failure
                ' alike.
                _cfg.HasRowVersionValidation = procResult.HasRowVersionValidation

                Return procResult.Success
            End With
        End Function

        Public Function Delete() As Boolean
            ' The item is deleted by its current ID, and True is returned only on success.
            Dim procResult As ProcResult = RENNONOR.DataLayer.JobProductItem.Delete(_cfg.Fields.JobProductItemID)
            If procResult.Success Then
                Return True
            Else
                If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
                RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(procResult.UserErrorMessage)
                Return False
            End If
        End Function

#End Region

    End Class

End Namespace
