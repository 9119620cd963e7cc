' Moves location data between the database and the editor's controls. RefreshControls loads the
' location row named by Fields.LocationID into SCREENDATA.CacheItem and copies each column into
' its control with events suppressed. It also fills the default stock-location list and clears
' IsDirty, which Configuration.Refresh checks before rebinding. Main_Save sends the control values
' back through DataLayer.Location.Save and stores the returned ID in Fields.LocationID. Data-layer
' failures during a load are raised as ScreenDataException, which Configuration turns into an
' abort.
Imports ZALRONOR.Common
Imports ZALRONOR.Common.Constants
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Silos
Imports ZALRONOR.Common.Events
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Structures

Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Events
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Services
Imports RalnoRo.WinForms.Settings

Namespace Location.Editor
Public Class DataBinder

    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Cleared after a full bind and after a successful save; while True, the next
    ''' Configuration.Refresh rebinds every control from the database.
    ''' </summary>
    Public Property IsDirty As Boolean = False

    Public Sub New(configuration As Configuration)
        _cfg = configuration
        IsDirty = False
    End Sub

    ''' <summary>
    ''' With no LocationID, as for a new location, the cached row is cleared instead of read. A
    ''' failed read, or a result that is not a single row, throws ScreenDataException. That
    ''' exception leaves RefreshControls through its Finally block and is caught in
    ''' Configuration.Refresh.
    ''' </summary>
    Private Sub LoadScreenData()
        With _cfg.Fields

            If .LocationID IsNot Nothing Then

                Dim cacheItem = RENNONOR.DataLayer.Location.Get(.LocationID)
                If Not cacheItem.Success Then
                    Throw New ScreenDataException(cacheItem, False)
                End If
                If Not cacheItem.IsSingleRow Then
                    Throw New ScreenDataException(cacheItem, True)
                End If
                SCREENDATA.CacheItem = CType(cacheItem, ZALRONOR.Common.DAL.Framework.CacheItem)
            Else
                SCREENDATA.CacheItem = Nothing
            End If

        End With
    End Sub

    Public Sub RefreshControls()
        With _cfg.Fields
            ' Suppressing events keeps the Controller's change handlers from reacting to values
            ' set here; the Finally block lifts it even when a load throws or returns early.
            WFSV.IsSuppressEvents = True
            Try

            ' First bind only: blank every control, then take LocationID from SpawnParameters.
            ' Example: spawned without a LocationID, the controls stay blank and the
            ' stock-location combo ends up ReadOnly; spawned with an ID, that row is read and
            ' copied in.
            If _cfg.IsInitialised = False Then

                .AddressID = New Integer?
                .LocationID = New Integer?

                .PostcodeUrl = Nothing

                .IsActiveCheckBox.IsChecked = False

                .LocationNameTextBox.Value = Nothing

                .NotesTextBox.Value = Nothing

                .PhoneNoTextBox.Value = Nothing

                .Address1TextBox.Value = Nothing

                .Address2TextBox.Value = Nothing

                .Address3TextBox.Value = Nothing

                .CountyTextBox.Value = Nothing

                .DefaultStockLocationIDComboBox.SelectedValue = New Integer?

                .PostcodeTextBox.Value = Nothing

                .TownTextBox.Value = Nothing

                .LocationID = _cfg.SpawnParameters.LocationID


            End If

            LoadScreenData()

            ' Returning here skips the copying and leaves IsDirty unchanged; the Finally block
            ' still lifts event suppression.
            If _cfg.IsAbortAndClose Then
                Return
            End If


            If Not .LocationID Is Nothing Then
                ' AddressID comes from the location row so that Main_Save can pass it back with
                ' the location.
                _cfg.Fields.AddressID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.Location.Fields.ADDRESSID)
            End If

            If Not .LocationID Is Nothing Then
                .PostcodeUrl = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.Location.Fields.POSTCODEURL)
            End If

            If Not .LocationID Is Nothing Then
                .IsActiveCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.Location.Fields.ISACTIVE)
            End If

            If Not .LocationID Is Nothing Then
                .LocationNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.Location.Fields.LOCATIONNAME)
            End If

            If Not .LocationID Is Nothing Then
                .NotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.Location.Fields.NOTES)
            End If

            If Not .LocationID Is Nothing Then
                .PhoneNoTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.Location.Fields.PHONENO)
            End If

            If Not .LocationID Is Nothing Then
                .Address1TextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.Location.Fields.ADDRESS1)
            End If
            ' Reached only on a later rebind: the first bind resets AddressID and sets it only
            ' from a location row. Here there is no location row, so the address columns are read
            ' straight from the Address record for the AddressID already in Fields.
            If .LocationID Is Nothing AndAlso .AddressID IsNot Nothing Then
                .Address1TextBox.value = RENNONOR.DataLayer.Address.Get(.AddressID).GetSingleValue(Of String)(ZALRONOR.Common.DAL.Silos.Address.Fields.ADDRESS1)
            End If

            If Not .LocationID Is Nothing Then
                .Address2TextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.Location.Fields.ADDRESS2)
            End If
            If .LocationID Is Nothing AndAlso .AddressID IsNot Nothing Then
                .Address2TextBox.value = RENNONOR.DataLayer.Address.Get(.AddressID).GetSingleValue(Of String)(ZALRONOR.Common.DAL.Silos.Address.Fields.ADDRESS2)
            End If


            If Not .LocationID Is Nothing Then
                .Address3TextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.Location.Fields.ADDRESS3)
            End If
            If .LocationID Is Nothing AndAlso .AddressID IsNot Nothing Then
                .Address3TextBox.value = RENNONOR.DataLayer.Address.Get(.AddressID).GetSingleValue(Of String)(ZALRONOR.Common.DAL.Silos.Address.Fields.ADDRESS3)
            End If

            If Not .LocationID Is Nothing Then
                .CountyTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.Location.Fields.COUNTY)
            End If
            If .LocationID Is Nothing AndAlso .AddressID IsNot Nothing Then
                .CountyTextBox.value = RENNONOR.DataLayer.Address.Get(.AddressID).GetSingleValue(Of String)(ZALRONOR.Common.DAL.Silos.Address.Fields.COUNTY)
            End If

            If Not .LocationID Is Nothing Then
                ' An existing location gets its stock-location list loaded and the combo enabled
                ' (as LocationID_TextChanged does). A new location leaves it ReadOnly with no list.
                .DefaultStockLocationIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                SCREENDATA.DefaultStockLocationIDComboBox_CACHEITEM = RENNONOR.DataLayer.StockLocation.Get(.LocationID Is Nothing, .LocationID)
                If Not SCREENDATA.DefaultStockLocationIDComboBox_CACHEITEM.Success Then
                    Throw New ScreenDataException(SCREENDATA.DefaultStockLocationIDComboBox_CACHEITEM, False)
                End If
                ' The list is loaded before the saved default is assigned to the combo below.
                .DefaultStockLocationIDComboBox.Initialize(
                    SCREENDATA.DefaultStockLocationIDComboBox_CACHEITEM.Data,
                    DAL.Silos.StockLocation.Fields.STOCKLOCATIONID,
                    DAL.Silos.StockLocation.Fields.STOCKLOCATIONNAME
                )
            Else
                .DefaultStockLocationIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
            End If

            If Not .LocationID Is Nothing Then
                .DefaultStockLocationIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.Location.Fields.DEFAULTSTOCKLOCATIONID)
            End If

            If Not .LocationID Is Nothing Then
                .PostcodeTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.Location.Fields.POSTCODE)
            End If
            If .LocationID Is Nothing AndAlso .AddressID IsNot Nothing Then
                .PostcodeTextBox.Value = RENNONOR.DataLayer.Address.Get(.AddressID).GetSingleValue(Of String)(ZALRONOR.Common.DAL.Silos.Address.Fields.POSTCODE)
            End If

            If Not .LocationID Is Nothing Then
                .TownTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.Location.Fields.TOWN)
            End If
            If .LocationID Is Nothing AndAlso .AddressID IsNot Nothing Then
                .TownTextBox.Value = RENNONOR.DataLayer.Address.Get(.AddressID).GetSingleValue(Of String)(ZALRONOR.Common.DAL.Silos.Address.Fields.TOWN)
            End If

            Finally
            WFSV.IsSuppressEvents = False
            End Try

            ' The controls now match the database, so the next Refresh will not rebind unless the
            ' binder is marked dirty or SCREENDATA stops being valid.
            IsDirty = False

        End With

    End Sub

    Public Sub SetControlInitialValues()
    End Sub

    ''' <summary>
    ''' Configuration.Refresh shows this as the header subtitle, so it is blank for a new location
    ''' until a name is entered.
    ''' </summary>
    Public Function GetScreenSubTitle() As String
        Return _cfg.Fields.LocationNameTextBox.Value
    End Function

    Public Function Main_PreSave() As Boolean


        With _cfg.Fields
            Dim validationMessages As New List(Of String)


            If validationMessages.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbNewLine, validationMessages))

            Return validationMessages.Count = 0

        End With
    End Function

    ''' <summary>
    ''' Saves whatever the controls hold, together with AddressID and LocationID from Fields. On
    ''' success the returned value becomes LocationID, so a later rebind reads the saved row through
    ''' the LocationID branch, and IsDirty is cleared.
    ''' </summary>
    Public Function Main_Save() As Boolean

        With _cfg.Fields
            Dim procResult = RENNONOR.DataLayer.Location.Save(
                    .AddressID,
                    .DefaultStockLocationIDComboBox.SelectedValue,
                    .IsActiveCheckBox.IsChecked.Value,
                    .LocationID,
                    .LocationNameTextBox.value,
                    .NotesTextBox.value,
                    .PhoneNoTextBox.value
                    )

            If (procResult.Success) Then
                .LocationID = procResult.ReturnValue
                IsDirty = False
            Else

                ' Only failures that are not validation failures are logged, but the user message
                ' is shown for every failure.
                If procResult.IsNotValidation Then
                    MainForm.LogScreenProcResultError(procResult)
                End If
                MessageBoxHelper.ShowOK(procResult.UserErrorMessage)
            End If

            ' Copied on success and on failure alike, so Configuration always reflects the outcome
            ' of the latest save.
            _cfg.HasRowVersionValidation = procResult.HasRowVersionValidation
            Return procResult.Success
        End With
    End Function

End Class
End Namespace
