' Moves a product record between the data layer and the detail screen's fields held in the
' Configuration. RefreshControls loads the record into the controls. Refresh_ProductOptionGrid
' loads the product's option rows into the grid. The save and delete methods push edits back.
' Screen data and grid data sit in SCREENDATA and ProductOptionGrid_DATA, which these methods fill
' and then read. Grid save failures are kept in the grid's ErrorData, and the next grid refresh
' merges them over freshly loaded rows so the user sees the failed edits. Main_PreSave checks the
' target quantity range before the main save.
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Structures
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings.WFSV
Imports Silos = ZALRONOR.Common.DAL.Silos

Namespace Product.Details
Public Class DataBinder

#Region " Declarations "
    ''' <summary>
    ''' Holds the screen's fields, spawn parameters and status flags, which every method here reads
    ''' and writes.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
#End Region

#Region " Properties "
    ''' <summary>
    ''' Cleared when a refresh completes and after a successful main save; nothing in this class
    ''' ever sets it True.
    ''' </summary>
    Public Property IsDirty As Boolean = False  ' Auto-Property Initializer
#End Region

#Region " Constructors "

    Public Sub New(configuration As Configuration)
        _cfg = configuration
        Me.IsDirty = False
    End Sub
#End Region

#Region " Refresh Data "

    ''' <summary>
    ''' Fetches the product for the current ProductID into SCREENDATA.CacheItem, or clears it for a
    ''' new record so later reads cannot see a previous product. A failed fetch and a result that is
    ''' not a single row both throw, and the second argument tells the two cases apart.
    ''' </summary>
    Private Sub LoadScreenData()
        With _cfg.Fields
            'Load the main Product record
            If .ProductID.HasValue Then
                Dim cacheItem = RENNONOR.DataLayer.Product.Get(.ProductID)
                If (Not cacheItem.Success) Then Throw New ScreenDataException(cacheItem, False)
                If (Not cacheItem.IsSingleRow) Then Throw New ScreenDataException(cacheItem, True)
                SCREENDATA.CacheItem = cacheItem
            Else
                SCREENDATA.CacheItem = Nothing
            End If
        End With
    End Sub

    Public Sub RefreshControls()
        With _cfg.Fields
            ' Events are suppressed while controls are filled from code; the Finally resets the
            ' flag even when the method exits early or throws.
            IsSuppressEvents = True
            Try

            'Set default values for new records
            If (Not _cfg.IsInitialised) Then
                .ClientID = Nothing
                .EndClientID = Nothing
                .HasProductOption = False
                .ProductFullName = Nothing
                .ProductID = Nothing
                .DefaultStockLocationIDComboBox.SelectedValue = Nothing
                .IsActiveCheckBox.IsChecked = False
                .IsConsumableCheckBox.IsChecked = False
                .NotesTextBox.Value = Nothing
                .ProductCodeTextBox.Value = Nothing
                .ProductNameTextBox.Value = Nothing
                .ProductNoTextBox.Value = Nothing
                .ProductTypeIDComboBox.SelectedValue = Nothing
                .TargetQtyTextBox.Value = Nothing
                .ProductID = _cfg.SpawnParameters.ProductID 'Set Record ID from initial Spawn parameters
            End If

            ' Must run after ProductID is set so that the right record is fetched.
            LoadScreenData()

            'Even if no data was retrieved we'll still want the screen to load for new records
            If (_cfg.IsAbortAndClose) Then
                Exit Sub
            End If

            'Main Record

            'Fields vfp
            If (.ProductID.HasValue) Then .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.Product.Fields.CLIENTID, True)

            'Fields vfp
            If (.ProductID.HasValue) Then .EndClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.Product.Fields.ENDCLIENTID, True)

            'Fields vfp
            If (.ProductID.HasValue) Then .HasProductOption = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.Product.Fields.HASPRODUCTOPTION, True)
            'Fields vfp
            If (Not .ProductID.HasValue) AndAlso (Not _cfg.IsInitialised) Then .HasProductOption = False

            'Fields vfp
            If (.ProductID.HasValue) Then .ProductFullName = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Product.Fields.PRODUCTFULLNAME, True)

            'Fields vfp
            SCREENDATA.DefaultStockLocationIDComboBox_CACHEITEM = RENNONOR.DataLayer.StockLocation.Get((Not .ProductID.HasValue), Nothing)
            If (Not SCREENDATA.DefaultStockLocationIDComboBox_CACHEITEM.Success) Then Throw New ScreenDataException(SCREENDATA.DefaultStockLocationIDComboBox_CACHEITEM, False)
            .DefaultStockLocationIDComboBox.Initialize(SCREENDATA.DefaultStockLocationIDComboBox_CACHEITEM.Data, Silos.StockLocation.Fields.STOCKLOCATIONID, Silos.StockLocation.Fields.STOCKLOCATIONNAME)

            'Fields vfp
            If (.ProductID.HasValue) Then .DefaultStockLocationIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.Product.Fields.DEFAULTSTOCKLOCATIONID, True)

            'Fields vfp
            If (.ProductID.HasValue) Then .IsActiveCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.Product.Fields.ISACTIVE, True)
            'Fields vfp
            If (Not .ProductID.HasValue) AndAlso (Not _cfg.IsInitialised) Then .IsActiveCheckBox.IsChecked = True

            'Fields vfp
            If (.ProductID.HasValue) Then .IsConsumableCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.Product.Fields.ISCONSUMABLE, True)
            'Fields vfp
            If (Not .ProductID.HasValue) AndAlso (Not _cfg.IsInitialised) Then .IsConsumableCheckBox.IsChecked = False

            'Fields txt
            If (.ProductID.HasValue) Then .NotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Product.Fields.NOTES, True)
            'Fields txt
            If (.ProductID.HasValue) Then .ProductCodeTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Product.Fields.PRODUCTCODE, True)

            'Fields txt
            If (.ProductID.HasValue) Then .ProductNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Product.Fields.PRODUCTNAME, True)

            'Fields nbr
            If (.ProductID.HasValue) Then .ProductNoTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.Product.Fields.PRODUCTNO, True)

            'Fields vfp
            SCREENDATA.ProductTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.ProductType.Get(Not .ProductID.HasValue, True)
            If (Not SCREENDATA.ProductTypeIDComboBox_CACHEITEM.Success) Then Throw New ScreenDataException(SCREENDATA.ProductTypeIDComboBox_CACHEITEM, False)
            .ProductTypeIDComboBox.Initialize(SCREENDATA.ProductTypeIDComboBox_CACHEITEM.Data, Silos.ProductType.Fields.PRODUCTTYPEID, Silos.ProductType.Fields.PRODUCTTYPENAME)

            'Fields vfp
            If (.ProductID.HasValue) Then .ProductTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.Product.Fields.PRODUCTTYPEID, True)

            'Fields nbr
            If (.ProductID.HasValue) Then .TargetQtyTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.Product.Fields.TARGETQTY, True)

            Finally
            IsSuppressEvents = False
            End Try
            ' Reached only when the method ran to the end, so the controls just loaded count as
            ' unchanged.
            Me.IsDirty = False
        End With
    End Sub

    ''' <summary>
    ''' New-record defaults are set in RefreshControls instead.
    ''' </summary>
    Public Sub SetControlInitialValues()
        'No default values set on this screen
    End Sub
#End Region

#Region " Refresh Grids "

    ''' <summary>
    ''' Loads the current product's options into the grid and overlays any rows that failed in the
    ''' last ProductOptionGrid_Save. With no ProductID the grid gets no data and only its design
    ''' permission is changed.
    ''' </summary>
    Public Sub Refresh_ProductOptionGrid()
        With _cfg.Fields
            If (.ProductID.HasValue) Then
                'Load the grid data cache
                ProductOptionGrid_DATA.CacheItem = RENNONOR.DataLayer.ProductOption.Get(False, .ProductID, Nothing, Nothing)
                If (Not ProductOptionGrid_DATA.CacheItem.Success) Then Throw New ScreenDataException(ProductOptionGrid_DATA.CacheItem, False)
                .ProductOptionGrid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
                Dim tbl As DataTable = ProductOptionGrid_DATA.CacheItem.Data

                'Add special columns
                Dim colError As DataColumn
                ' Status columns are appended after the loaded columns in a fixed order. Error
                ' rows are copied by ItemArray below, which relies on ErrorData having this same
                ' column layout, as it does when cloned from the grid's data during a save.
                tbl.Columns.Add(New DataColumn(Fields.ProductOptionGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                tbl.Columns.Add(New DataColumn(Fields.ProductOptionGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                tbl.Columns.Add(New DataColumn(Fields.ProductOptionGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                colError = New DataColumn(Fields.ProductOptionGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False}
                tbl.Columns.Add(colError)
                tbl.Columns.Add(New DataColumn(Fields.ProductOptionGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = String.Empty})

                'Merge the error data back into the current data (replace fresh data with the related error data if it exists)
                If (.ProductOptionGrid.ErrorData IsNot Nothing) Then
                    Dim errorsNotDisplayed As New List(Of String)
                    For Each rowError As DataRow In .ProductOptionGrid.ErrorData.Rows
                        Dim productOptionID As Integer? = rowError.Field(Of Integer?)(Fields.ProductOptionGrid_Columns.ProductOptionID.ColumnName)
                        If (productOptionID.HasValue) Then
                            'Find the related fresh data row and replace it with the error data row (copies all data)
                            Dim rowsExisting = From row As DataRow In tbl.Rows Where row.Field(Of Integer?)(Fields.ProductOptionGrid_Columns.ProductOptionID.ColumnName) = productOptionID
                            If (Not rowsExisting.Any) Then
                                errorsNotDisplayed.Add(String.Format("{0}: {1}{2}", Fields.ProductOptionGrid_Columns.ProductOptionID.ColumnName, productOptionID, ControlChars.NewLine & rowError.Field(Of String)(Fields.ProductOptionGrid_Columns.COLUMN_ERRORTEXT.ColumnName)))
                            Else
                                ' Only the first matching row is replaced; ItemArray copies every
                                ' column, including the error flag and error text.
                                tbl.Rows(tbl.Rows.IndexOf(rowsExisting(0))).ItemArray = rowError.ItemArray
                            End If
                        Else
                            'No ID means the error data row refers to a new data row to insert at the top which could not be saved
                            Dim r = tbl.NewRow()
                            r.ItemArray = rowError.ItemArray
                            tbl.Rows.InsertAt(r, 0)
                        End If
                    Next
                    If (errorsNotDisplayed.Count > 0) Then
                        MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", ControlChars.NewLine & ControlChars.NewLine, ControlChars.NewLine & ControlChars.NewLine, String.Join(ControlChars.NewLine, errorsNotDisplayed.ToArray)), False)
                    End If
                    ' Example: three error rows with one missing from the fresh data gives 3 > 1,
                    ' so the error button is enabled and the grid stays dirty. Two error rows that
                    ' are both missing gives 2 > 2, which is false, so neither happens.
                    If (.ProductOptionGrid.ErrorData.Rows.Count > errorsNotDisplayed.Count) Then
                        Fields.ProductOptionGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Active
                    Else
                        Fields.ProductOptionGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Design
                    End If
                    ' Inserting is blocked while failed rows are on show.
                    .ProductOptionGrid.IsInsertable = False
                    .ProductOptionGrid.IsDirty = .ProductOptionGrid.ErrorData.Rows.Count > errorsNotDisplayed.Count
                Else
                    Fields.ProductOptionGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Design
                    .ProductOptionGrid.IsInsertable = True
                    .ProductOptionGrid.IsDirty = False
                End If
                ' Cleared once merged, so a later refresh with no new failed save loads plain
                ' data.
                .ProductOptionGrid.ErrorData = Nothing

                'Attach the grid data cache to the screen grid
                .ProductOptionGrid.RefreshGrid(tbl, Nothing)

                .ProductOptionGrid.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
            Else
                .ProductOptionGrid.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Design
            End If
            .ProductOptionGrid.ControlPermissions.ApplyPermissionType()
        End With
    End Sub
#End Region

#Region " Accessors "
    ''' <summary>
    ''' Returns the name read in RefreshControls, which stays Nothing for a new record until a saved
    ''' product is loaded.
    ''' </summary>
    Public Function GetScreenSubTitle() As String
        Return _cfg.Fields.ProductFullName
    End Function
#End Region

#Region " Save and Delete Methods "
    ''' <summary>
    ''' Checks the target quantity against the text box's own range; an empty value passes. Example:
    ''' with MinValue 0, a value of -5 adds the first message. All messages are shown together in
    ''' one box and False is returned.
    ''' </summary>
    Public Function Main_PreSave() As Boolean
        With _cfg.Fields

            Dim msgs As New List(Of String)

            'Ensure the provided value is within the defined min max range
            If (.TargetQtyTextBox.Value IsNot Nothing AndAlso .TargetQtyTextBox.Value < .TargetQtyTextBox.MinValue) Then msgs.Add(String.Format("* Target Stock Qty is less than the minimum value ({0})", .TargetQtyTextBox.MinValue))
            If (.TargetQtyTextBox.Value IsNot Nothing AndAlso .TargetQtyTextBox.Value > .TargetQtyTextBox.MaxValue) Then msgs.Add(String.Format("* Target Stock Qty is greater than the maximum value ({0})", .TargetQtyTextBox.MaxValue))

            If (msgs.Count > 0) Then MessageBoxHelper.ShowOK(String.Join(ControlChars.NewLine, msgs), False)
            Return (msgs.Count = 0)
        End With
    End Function

    ''' <summary>
    ''' Sends the main fields to the data layer. On success ProductID takes the returned value, so
    ''' the screen then refers to the saved record.
    ''' </summary>
    Public Function Main_Save() As Boolean
        With _cfg.Fields
            Dim result = RENNONOR.DataLayer.Product.Save(.ClientID, .DefaultStockLocationIDComboBox.SelectedValue, .EndClientID, .IsActiveCheckBox.IsChecked.Value, .IsConsumableCheckBox.IsChecked.Value, .NotesTextBox.Value, .ProductID, .ProductNameTextBox.Value, .ProductTypeIDComboBox.SelectedValue, .TargetQtyTextBox.Value)
            If (result.Success) Then
                .ProductID = result.ReturnValue
                Me.IsDirty = False
            Else
                ' Only non-validation failures are logged, but every failure is shown to the user.
                If (result.IsNotValidation) Then MainForm.LogScreenProcResultError(result)
                MessageBoxHelper.ShowOK(result.UserErrorMessage, False)
            End If
            ' Copied whether or not the save succeeded.
            _cfg.HasRowVersionValidation = result.HasRowVersionValidation
            Return result.Success
        End With
    End Function

    ''' <summary>
    ''' Does nothing when the grid is unchanged. Otherwise deletes run first, then saves for changed
    ''' rows not marked deleted. Each outcome adds to SuccessCount or ErrorCount, after ResetCounts
    ''' has cleared them.
    ''' </summary>
    Public Function ProductOptionGrid_Save() As Boolean
        With _cfg.Fields
            If (.ProductOptionGrid.IsDirty) Then
                .ProductOptionGrid.ResetCounts()
                For Each rowdeleted As DataRow In (From deletedRow In .ProductOptionGrid.Data Where deletedRow.Field(Of Boolean?)(Fields.ProductOptionGrid_Columns.COLUMN_ISDELETED.ColumnName).GetValueOrDefault)
                    Dim result = RENNONOR.DataLayer.ProductOption.Delete(rowdeleted.Field(Of Integer?)(Silos.ProductOption.Fields.PRODUCTOPTIONID))
                    If (Not result.Success) Then
                        If (result.IsNotValidation) Then MainForm.LogScreenProcResultError(result)
                        rowdeleted.SetField(Of String)(Fields.ProductOptionGrid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage)
                        rowdeleted.SetField(Of Boolean)(Fields.ProductOptionGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                        ' Clone copies only the table structure, so ErrorData starts empty with
                        ' the grid's columns. ImportRow then adds the failed row with its error
                        ' text, ready for Refresh_ProductOptionGrid to merge back.
                        If (.ProductOptionGrid.ErrorData Is Nothing) Then .ProductOptionGrid.ErrorData = .ProductOptionGrid.Data.Clone
                        .ProductOptionGrid.ErrorData.ImportRow(rowdeleted)
                        .ProductOptionGrid.ErrorCount += 1
                    Else
                        .ProductOptionGrid.SuccessCount += 1
                    End If
                Next
                ' Rows marked deleted are left out here because the delete loop already handled
                ' them.
                For Each rowchanged As DataRow In (From changedRow In .ProductOptionGrid.Data Where Not changedRow.Field(Of Boolean?)(Fields.ProductOptionGrid_Columns.COLUMN_HASCHANGED.ColumnName).GetValueOrDefault = False AndAlso Not changedRow.Field(Of Boolean?)(Fields.ProductOptionGrid_Columns.COLUMN_ISDELETED.ColumnName) = True)
                    Dim result = RENNONOR.DataLayer.ProductOption.Save(rowchanged.Field(Of Boolean?)(Silos.ProductOption.Fields.ISACTIVE).GetValueOrDefault, rowchanged.Field(Of Integer?)(Silos.ProductOption.Fields.PRODUCTID), rowchanged.Field(Of Integer?)(Silos.ProductOption.Fields.PRODUCTOPTIONID), rowchanged.Field(Of String)(Silos.ProductOption.Fields.PRODUCTOPTIONNAME))
                    If (Not result.Success) Then
                        If (result.IsNotValidation) Then MainForm.LogScreenProcResultError(result)
                        rowchanged.SetField(Of String)(Fields.ProductOptionGrid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage)
                        rowchanged.SetField(Of Boolean)(Fields.ProductOptionGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                        If (.ProductOptionGrid.ErrorData Is Nothing) Then .ProductOptionGrid.ErrorData = .ProductOptionGrid.Data.Clone
                        .ProductOptionGrid.ErrorData.ImportRow(rowchanged)
                        .ProductOptionGrid.ErrorCount += 1
                    Else
                        .ProductOptionGrid.SuccessCount += 1
                    End If
                Next
            End If
            Return (.ProductOptionGrid.IsSuccess)
        End With
    End Function

    ''' <summary>
    ''' Deletes the product for the current ProductID. Failures are shown to the user, logged unless
    ''' they are validation failures, and return False.
    ''' </summary>
    Public Function Delete() As Boolean
        Dim result = RENNONOR.DataLayer.Product.Delete(_cfg.Fields.ProductID)
        If (result.Success) Then
            Return True
        Else
            If (result.IsNotValidation) Then MainForm.LogScreenProcResultError(result)
            MessageBoxHelper.ShowOK(result.UserErrorMessage, False)
            Return False
        End If
    End Function
#End Region

End Class
End Namespace
