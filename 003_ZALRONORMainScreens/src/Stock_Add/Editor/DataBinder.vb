' Moves data between the stock-add editor's controls and the data layer. RefreshControls resets
' the controls while the configuration is not initialised and fills each combo from a data-layer
' list. Once a stock ID is held, it also selects the stored values from SCREENDATA.CacheItem; the
' product list depends on the chosen product type, so that combo is handled last. Main_PreSave
' checks the quantity range, and Main_Save runs the stock-add procedure and keeps the returned ID
' in CurrentStockID, so the next refresh treats the row as existing.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.Reporting
Imports ZALRONOR.Common
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Silos
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Structures
Imports Telerik.WinControls.UI


Namespace Stock_Add.Editor
    Public Class DataBinder

        Private ReadOnly _cfg As Configuration

        Public Sub New(ByVal configuration As Configuration)
            'ctor
            IsDirty = False

            _cfg = configuration

            IsDirty = False
        End Sub

        Private Sub LoadScreenData()
        End Sub

        Public Sub RefreshControls()
            With _cfg.Fields

                ' The flag is raised before any control value changes and lowered in the Finally
                ' block. It is restored even when a ScreenDataException is thrown or the method
                ' returns early for IsAbortAndClose.
                WFSV.IsSuppressEvents = True
                Try
                ' Controls and the stock ID are cleared only while the configuration is not
                ' initialised; later refreshes keep whatever the user or Main_Save left there.
                If Not _cfg.IsInitialised Then
                    .CurrentStockID = Nothing
                    .LocationIDComboBox.SelectedValue = Nothing
                    .ProductTypeIDComboBox.SelectedValue = Nothing
                    .StockLocationIDComboBox.SelectedValue = Nothing
                    .StockQtyTextBox.Value = Nothing
                    .ProductIDComboBox.SelectedValue = Nothing
                End If

                LoadScreenData()

                ' Returning here skips the IsDirty reset after the Try block, though the Finally
                ' block still runs.
                If _cfg.IsAbortAndClose Then
                    Return
                End If

                ' Each list fetch passes True as its first argument when no stock ID is held and
                ' False once one is. A failed result is raised as ScreenDataException before its
                ' combo is initialised, which leaves any combos above already filled.
                SCREENDATA.LocationIDComboBox_CACHEITEM = RENNONOR.DataLayer.Location_SimpleList.Get(Not .CurrentStockID.HasValue)
                If Not SCREENDATA.LocationIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.LocationIDComboBox_CACHEITEM, False)
                .LocationIDComboBox.Initialize(SCREENDATA.LocationIDComboBox_CACHEITEM.Data, _
            Location_SimpleList.Fields.LOCATIONID, _
            Location_SimpleList.Fields.LOCATIONNAME)

                'Select an entry in this combo, if relevant field has value and either IsAddMode Or  Dynamic Combo depends on a primary source combo 
                If .CurrentStockID IsNot Nothing Then _
                .LocationIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Nullable(Of Integer))(Movement_CurrentStock.Fields.LocationID, True)


                SCREENDATA.ProductTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.ProductType.Get(Not .CurrentStockID.HasValue, False)
                If Not SCREENDATA.ProductTypeIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.ProductTypeIDComboBox_CACHEITEM, False)
                .ProductTypeIDComboBox.Initialize(SCREENDATA.ProductTypeIDComboBox_CACHEITEM.Data, _
            ZALRONOR.Common.DAL.Silos.ProductType.Fields.ProductTypeID, _
            ZALRONOR.Common.DAL.Silos.ProductType.Fields.ProductTypeName)

                'Select an entry in this combo, if relevant field has value and either IsAddMode Or  Dynamic Combo depends on a primary source combo 
                If .CurrentStockID IsNot Nothing Then _
                .ProductTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Nullable(Of Integer))(Movement_CurrentStock.Fields.ProductTypeID, True)


                SCREENDATA.StockLocationIDComboBox_CACHEITEM = RENNONOR.DataLayer.StockLocation.Get(Not .CurrentStockID.HasValue, Nothing)
                If Not SCREENDATA.StockLocationIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.StockLocationIDComboBox_CACHEITEM, False)
                .StockLocationIDComboBox.Initialize(SCREENDATA.StockLocationIDComboBox_CACHEITEM.Data, _
            ZALRONOR.Common.DAL.Silos.StockLocation.Fields.StockLocationID, _
            ZALRONOR.Common.DAL.Silos.StockLocation.Fields.StockLocationName)

                'Select an entry in this combo, if relevant field has value and either IsAddMode Or  Dynamic Combo depends on a primary source combo 
                If .CurrentStockID IsNot Nothing Then _
                .StockLocationIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Nullable(Of Integer))(Movement_CurrentStock.Fields.StockLocationID, True)


                ' Stored values are selected only when a stock ID is held, so in add mode the
                ' quantity keeps whatever the reset or the user left.
                If .CurrentStockID IsNot Nothing Then _
                .StockQtyTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Nullable(Of Decimal))(Movement_CurrentStock.Fields.StockQty, True)


                ' Reads the product-type selection made above, so this block must stay after it.
                ' For example, on an uninitialised refresh the type combo was just cleared, so the
                ' product combo is marked Hidden and its list is not fetched. A chosen type sets
                ' Edit instead and filters the product list by that type.
                If .ProductTypeIDComboBox.SelectedValue IsNot Nothing Then
                    .ProductIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Edit
                    SCREENDATA.ProductIDComboBox_CACHEITEM = RENNONOR.DataLayer.Product_SimpleList.Get(Not .CurrentStockID.HasValue, .ProductTypeIDComboBox.SelectedValue)
                    If Not SCREENDATA.ProductIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.ProductIDComboBox_CACHEITEM, False)
                    .ProductIDComboBox.Initialize(SCREENDATA.ProductIDComboBox_CACHEITEM.Data, _
                Product_SimpleList.Fields.ProductID, _
                Product_SimpleList.Fields.ProductNameAndCode)
                Else
                    .ProductIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
                End If


                'Select an entry in this combo, if relevant field has value and either IsAddMode Or  Dynamic Combo depends on a primary source combo 
                If .CurrentStockID IsNot Nothing Then _
                .ProductIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Nullable(Of Integer))(Movement_CurrentStock.Fields.ProductID, True)

                Finally
                WFSV.IsSuppressEvents = False
                End Try
                IsDirty = False
            End With
        End Sub

        Public Sub SetControlInitialValues()
        End Sub

        ''' <summary>
        ''' Checks only the quantity against the text box's own limits, and an empty value passes
        ''' both tests. With MinValue 0, entering -5 yields the single message "* Stock Qty is less
        ''' than the minimum value (0)". Messages are joined by line breaks into one dialog, and
        ''' True is returned only when there are none.
        ''' </summary>
        Public Function Main_PreSave() As Boolean
            With _cfg.Fields
                Dim vErrors As New List(Of String)

                If .StockQtyTextBox.Value IsNot Nothing AndAlso .StockQtyTextBox.Value < .StockQtyTextBox.MinValue Then _
                vErrors.Add(String.Format("* Stock Qty is less than the minimum value ({0})", .StockQtyTextBox.MinValue))

                If .StockQtyTextBox.Value IsNot Nothing AndAlso .StockQtyTextBox.Value > .StockQtyTextBox.MaxValue Then _
                vErrors.Add(String.Format("* Stock Qty is greater than the maximum value ({0})", .StockQtyTextBox.MaxValue))

                If vErrors.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbCrLf, vErrors), False)

                Return vErrors.Count = 0
            End With
        End Function

        Public Property IsDirty As Boolean

        ''' <summary>
        ''' The procedure receives the selected product, stock location and quantity in its third,
        ''' fifth and sixth positions, with Nothing in the others.
        ''' </summary>
        Public Function Main_Save() As Boolean
            With _cfg.Fields
                Dim vResult As ProcResult = RENNONOR.DataLayer.Movement_StockAdd.Execute(
                    Nothing,
                    Nothing,
                    .ProductIDComboBox.SelectedValue,
                    Nothing,
                    .StockLocationIDComboBox.SelectedValue,
                    .StockQtyTextBox.Value)


                If vResult.Success Then
                    ' Storing the returned value gives CurrentStockID a value, so a later
                    ' RefreshControls fetches lists with False and selects the saved values.
                    .CurrentStockID = vResult.ReturnValue

                    IsDirty = False
                Else
                    ' Validation failures go straight to the message box; other failures are also
                    ' logged with the method name before the same message is shown.
                    If vResult.IsNotValidation Then _
                    MainForm.LogScreenProcResultError(vResult, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Stock_Add\Stock_Add.Editor\DataBinder.vb", "Main_Save")
                    MessageBoxHelper.ShowOK(vResult.UserErrorMessage, False)
                End If
                ' Copied on both success and failure, so the configuration reflects the latest
                ' save attempt.
                _cfg.HasRowVersionValidation = vResult.HasRowVersionValidation

                Return vResult.Success

            End With
        End Function

    End Class
End Namespace
