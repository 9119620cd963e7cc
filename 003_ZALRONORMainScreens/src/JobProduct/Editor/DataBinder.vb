' Fills the job product editor's fields and its cascading combo boxes from cached screen data and
' lookup lists. It checks the quantity range and passes the values to the data layer save. Whether
' a value is read from the cache depends on JobProductID: a set value means an existing record,
' and Nothing means a new one. Main_PreSave and Main_Save each return a Boolean and show problems
' in a message box.
Imports ZALRONOR.Common.DAL.Silos
Imports ZALRONOR.Common.License.API

Namespace JobProduct.Editor

Public Class DataBinder

    ''' <summary>
    ''' This is the shared screen configuration, and its Fields member holds the controls and values
    ''' that every method here reads and writes.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' It is cleared at construction, after a refresh that finishes without throwing, and after a
    ''' successful save; nothing here sets it to True.
    ''' </summary>
    Public Property IsDirty As Boolean = False

    Public Sub New(configuration As Configuration)
        _cfg = configuration
        IsDirty = False
    End Sub

#Region " RefreshControls  "

#Region " LoadScreenData "

    Private Sub LoadScreenData()

    End Sub

#End Region

    Public Sub RefreshControls()
        With _cfg.Fields


            ' Suppression is on so that setting values and selections below does not raise the
            ' change handlers the Controller attached. Both exit paths turn it off again: the
            ' early return and the Finally block.
            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True

            ' Until the screen is initialised, every field is cleared so the first refresh starts
            ' empty; later refreshes keep the current values.
            If Not _cfg.IsInitialised Then

                .JobID = Nothing
                .JobProductID = Nothing
                .ProductName = Nothing
                .ItemQtyTextBox.Value = Nothing
                .ProductTypeIDComboBox.SelectedValue = Nothing
                .ProductIDComboBox.SelectedValue = Nothing
                .ProductOptionIDComboBox.SelectedValue = Nothing

            End If

            LoadScreenData()

            ' On abort, the method returns without loading any lists or values and without
            ' clearing IsDirty.
            If _cfg.IsAbortAndClose Then
                RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
                Exit Sub
            End If


            Try
            'JobID - integer (JOBLayerScreen.ppj)
            If .JobProductID IsNot Nothing Then .JobID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(ZALRONOR.Common.DAL.Silos.JobProduct.Fields.JOBID)
            ' For a new record, JobID comes from the spawn parameters on the first refresh only,
            ' and after that the current JobID is kept.
            If .JobProductID Is Nothing Then
                If Not _cfg.IsInitialised Then
                    .JobID = _cfg.SpawnParameters.JobID
                End If
            End If

            'JobProductID - integer (JOBLayerScreen.ppj)

            'ProductName - string (JOBLayerScreen.ppj)
            If .JobProductID IsNot Nothing Then .ProductName = SCREENDATA.CacheItem.GetSingleValue(Of String)(ZALRONOR.Common.DAL.Silos.JobProduct.Fields.PRODUCTNAME)

            'ItemQtyTextBox - decimal (JOBLayerScreen.ppj)
            If .JobProductID IsNot Nothing Then .ItemQtyTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(ZALRONOR.Common.DAL.Silos.JobProduct.Fields.ITEMQTY)

            ' The first argument is True for a new record and False for an existing one.
            SCREENDATA.ProductTypeIDComboBox_CACHEITEM = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductType.Get(.JobProductID Is Nothing)
            ' A failed lookup throws here, which skips the remaining loads and the IsDirty reset;
            ' only the Finally block still runs.
            If Not SCREENDATA.ProductTypeIDComboBox_CACHEITEM.Success Then Throw New ZALRONOR.Common.Structures.ScreenDataException(SCREENDATA.ProductTypeIDComboBox_CACHEITEM)
            .ProductTypeIDComboBox.Initialize(SCREENDATA.ProductTypeIDComboBox_CACHEITEM.Data, ZALRONOR.Common.DAL.Silos.ProductType.Fields.PRODUCTTYPEID, ZALRONOR.Common.DAL.Silos.ProductType.Fields.PRODUCTTYPENAME)
            'ProductTypeIDComboBox - Selected value integer (JOBLayerScreen.ppj)
            If .JobProductID IsNot Nothing Then .ProductTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(ZALRONOR.Common.DAL.Silos.JobProduct.Fields.PRODUCTTYPEID)

            ' The product list is loaded only when a product type is selected, because that type
            ' is passed to the lookup; otherwise the product box's dependency permission is set to
            ' None instead of Design.
            If .ProductTypeIDComboBox.SelectedValue IsNot Nothing Then

                .ProductIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Design

                SCREENDATA.ProductIDComboBox_CACHEITEM = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Product_SimpleList.Get(.JobProductID Is Nothing, .ProductTypeIDComboBox.SelectedValue)
                If Not SCREENDATA.ProductIDComboBox_CACHEITEM.Success Then Throw New ZALRONOR.Common.Structures.ScreenDataException(SCREENDATA.ProductIDComboBox_CACHEITEM)
                .ProductIDComboBox.Initialize(SCREENDATA.ProductIDComboBox_CACHEITEM.Data, ZALRONOR.Common.DAL.Silos.Product_SimpleList.Fields.PRODUCTID, ZALRONOR.Common.DAL.Silos.Product_SimpleList.Fields.PRODUCTNAMEANDCODE)
            Else

                .ProductIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.None

            End If
            'ProductIDComboBox - Selected value integer (JOBLayerScreen.ppj)
            If .JobProductID IsNot Nothing Then .ProductIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(ZALRONOR.Common.DAL.Silos.JobProduct.Fields.PRODUCTID)

            ' This is the same cascade one level down: options are fetched for the selected
            ' product, so the lists must load in the order type, then product, then option.
            If .ProductIDComboBox.SelectedValue IsNot Nothing Then

                .ProductOptionIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Design

                SCREENDATA.ProductOptionIDComboBox_CACHEITEM = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductOption.Get(.JobProductID Is Nothing, .ProductIDComboBox.SelectedValue, Nothing, Nothing)
                If Not SCREENDATA.ProductOptionIDComboBox_CACHEITEM.Success Then Throw New ZALRONOR.Common.Structures.ScreenDataException(SCREENDATA.ProductOptionIDComboBox_CACHEITEM)
                .ProductOptionIDComboBox.Initialize(SCREENDATA.ProductOptionIDComboBox_CACHEITEM.Data, ZALRONOR.Common.DAL.Silos.ProductOption.Fields.PRODUCTOPTIONID, ZALRONOR.Common.DAL.Silos.ProductOption.Fields.PRODUCTOPTIONNAME)
            Else

                .ProductOptionIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.None

            End If
            'ProductOptionIDComboBox - Selected value integer (JOBLayerScreen.ppj)
            If .JobProductID IsNot Nothing Then .ProductOptionIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(ZALRONOR.Common.DAL.Silos.JobProduct.Fields.PRODUCTOPTIONID)

            Finally
            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
            End Try
            Me.IsDirty = False

        End With


    End Sub

#End Region

    Public Sub SetControlInitialValues()

    End Sub

    ''' <summary>
    ''' ProductName is read from the cache only for an existing record, so this returns Nothing on
    ''' the first refresh of a new one.
    ''' </summary>
    Public Function GetScreenSubTitle() As String
        With _cfg.Fields
            Return .ProductName
        End With
    End Function


    ''' <summary>
    ''' An empty quantity skips both range checks. For example, with MinValue 1 and a value of 0,
    ''' one message is shown and False is returned.
    ''' </summary>
    Public Function Main_PreSave() As Boolean

        With _cfg.Fields

            Dim validationErrors As New List(Of String)

            If .ItemQtyTextBox.Value IsNot Nothing Then
                If .ItemQtyTextBox.Value < .ItemQtyTextBox.MinValue Then validationErrors.Add($"* Quantity Required is less than the minimum value ({ .ItemQtyTextBox.MinValue})")
            End If
            If .ItemQtyTextBox.Value IsNot Nothing Then
                If .ItemQtyTextBox.Value > .ItemQtyTextBox.MaxValue Then validationErrors.Add($"* Quantity Required is greater than the maximum value ({ .ItemQtyTextBox.MaxValue})")
            End If

            If validationErrors.Count > 0 Then RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(vbNewLine, validationErrors))
            Return (validationErrors.Count = 0)

        End With

    End Function

    Public Function Main_Save() As Boolean
        With _cfg.Fields

            Dim launchResult As ZALRONOR.Common.DAL.Framework.ProcResult = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.JobProduct.Save(
                .ItemQtyTextBox.Value,
                .JobID,
                .JobProductID,
                .ProductIDComboBox.SelectedValue,
                .ProductOptionIDComboBox.SelectedValue)
            If launchResult.Success Then

                ' The returned value becomes JobProductID, so later refreshes take the
                ' existing-record branches that read from the cache.
                .JobProductID = launchResult.ReturnValue
                Me.IsDirty = False

            Else
                ' Only failures that are not validation failures are logged, but every failure
                ' shows the user message.
                If launchResult.IsNotValidation Then MainForm.LogScreenProcResultError(launchResult)
                RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(launchResult.UserErrorMessage)
            End If
            ' This flag is copied whether or not the save succeeded.
            _cfg.HasRowVersionValidation = launchResult.HasRowVersionValidation
            Return launchResult.Success

        End With
    End Function
End Class

End Namespace
