' Exposes one lazily created data-access API object per silo. Each object is built on the first
' read of its property, from DBConnection.AppDbCredentials, and kept in a backing field so every
' later read on the same AppDBService gets it back. Most API properties have a read-only
' _IsInstantiated companion that reports whether the API has been read at least once. Reading that
' flag never builds the object, so a caller can see which silos were used without creating the
' rest. Each getter tests its field, constructs the object if the field is Nothing, raises the
' flag, then returns the field; the silos share only the credentials source.
Imports ZALRONOR.Common.DAL.Silos
Imports Microsoft.SqlServer.Dac
Imports System.Data.SqlClient
Partial Public Class AppDBService


    ''' <summary>
    ''' Unlike the properties below, SQLRoleAll has no companion _IsInstantiated property beside it,
    ''' yet its getter still raises _sQLRoleAll_IsInstantiated.
    ''' </summary>
    Public ReadOnly Property SQLRoleAll As Silos.SQLRoleAll.API
        Get
            ' The Nothing test makes creation happen once per AppDBService; if the API constructor
            ' throws, the field stays Nothing and the next read attempts construction again.
            If _sQLRoleAll Is Nothing Then _sQLRoleAll = New Silos.SQLRoleAll.API(DBConnection.AppDbCredentials)
            ' Reached only after construction succeeds, so a failed constructor leaves the flag
            ' unchanged; on later reads it is assigned True again, which changes nothing.
            _sQLRoleAll_IsInstantiated = True
            Return _sQLRoleAll
        End Get
    End Property

    ''' <summary>
    ''' Returns the stored flag without touching the API field, so checking it never creates
    ''' SQLRoleMember_AddAll as a side effect.
    ''' </summary>
    Public ReadOnly Property SQLRoleMember_AddAll_IsInstantiated As Boolean
        Get
            Return _sQLRoleMember_AddAll_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SQLRoleMember_AddAll As Silos.SQLRoleMember_AddAll.API
        Get
            ' The credentials passed are whatever DBConnection.AppDbCredentials holds at the first
            ' read; the getter never rebuilds the object, so a later reassignment of that property
            ' does not reach this instance.
            If _sQLRoleMember_AddAll Is Nothing Then _sQLRoleMember_AddAll = New Silos.SQLRoleMember_AddAll.API(DBConnection.AppDbCredentials)
            ' Once True the flag stays True, since none of these getters ever assigns False.
            _sQLRoleMember_AddAll_IsInstantiated = True
            Return _sQLRoleMember_AddAll
        End Get
    End Property

    ''' <summary>
    ''' Kept apart from the AddAll flag: reading SQLRoleMember_AddAll does not raise this one,
    ''' because each silo has its own field and flag.
    ''' </summary>
    Public ReadOnly Property SQLRoleMember_DropAll_IsInstantiated As Boolean
        Get
            Return _sQLRoleMember_DropAll_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SQLRoleMember_DropAll As Silos.SQLRoleMember_DropAll.API
        Get
            ' Trace: on the first read the field is Nothing, so one API is built; on the second
            ' the If is skipped and the same object is returned, so both callers share whatever
            ' state it holds.
            If _sQLRoleMember_DropAll Is Nothing Then _sQLRoleMember_DropAll = New Silos.SQLRoleMember_DropAll.API(DBConnection.AppDbCredentials)
            _sQLRoleMember_DropAll_IsInstantiated = True
            Return _sQLRoleMember_DropAll
        End Get
    End Property

    ''' <summary>
    ''' Becomes True on the first successful read of SQLUser_Inactive and stays True for the life of
    ''' this AppDBService object.
    ''' </summary>
    Public ReadOnly Property SQLUser_Inactive_IsInstantiated As Boolean
        Get
            Return _sQLUser_Inactive_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SQLUser_Inactive As Silos.SQLUser_Inactive.API
        Get
            ' Building this API creates no other silo; each property pays only for its own object,
            ' on first use.
            If _sQLUser_Inactive Is Nothing Then _sQLUser_Inactive = New Silos.SQLUser_Inactive.API(DBConnection.AppDbCredentials)
            _sQLUser_Inactive_IsInstantiated = True
            Return _sQLUser_Inactive
        End Get
    End Property

    ''' <summary>
    ''' A caller that wants to know whether SQLUser_Invalid was used earlier must read this before
    ''' the API property, since reading the API property itself sets the flag.
    ''' </summary>
    Public ReadOnly Property SQLUser_Invalid_IsInstantiated As Boolean
        Get
            Return _sQLUser_Invalid_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Written with the fully qualified ZALRONOR.Common.DAL.Silos prefix rather than the short
    ''' Silos one; the getter steps are the same as elsewhere.
    ''' </summary>
    Public ReadOnly Property SQLUser_Invalid As ZALRONOR.Common.DAL.Silos.SQLUser_Invalid.API
        Get
            If _sQLUser_Invalid Is Nothing Then _sQLUser_Invalid = New ZALRONOR.Common.DAL.Silos.SQLUser_Invalid.API(DBConnection.AppDbCredentials)
            _sQLUser_Invalid_IsInstantiated = True
            Return _sQLUser_Invalid
        End Get
    End Property

    ''' <summary>
    ''' SQLUser_IsMissing and SQLUser_Missing below are separate properties with separate fields, so
    ''' reading one does not raise the other's flag.
    ''' </summary>
    Public ReadOnly Property SQLUser_IsMissing_IsInstantiated As Boolean
        Get
            Return _sQLUser_IsMissing_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SQLUser_IsMissing As Silos.SQLUser_IsMissing.API
        Get
            ' Any read counts as use, including one made only to inspect the value, because the
            ' getter itself allocates and sets the flag.
            If _sQLUser_IsMissing Is Nothing Then _sQLUser_IsMissing = New Silos.SQLUser_IsMissing.API(DBConnection.AppDbCredentials)
            _sQLUser_IsMissing_IsInstantiated = True
            Return _sQLUser_IsMissing
        End Get
    End Property

    Public ReadOnly Property SQLUser_Missing_IsInstantiated As Boolean
        Get
            Return _sQLUser_Missing_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Also fully qualified, like SQLUser_Invalid; the same instance is returned on each read after
    ''' the first, so comparing two reads with Is gives True.
    ''' </summary>
    Public ReadOnly Property SQLUser_Missing As ZALRONOR.Common.DAL.Silos.SQLUser_Missing.API
        Get
            If _sQLUser_Missing Is Nothing Then _sQLUser_Missing = New ZALRONOR.Common.DAL.Silos.SQLUser_Missing.API(DBConnection.AppDbCredentials)
            _sQLUser_Missing_IsInstantiated = True
            Return _sQLUser_Missing
        End Get
    End Property

    ''' <summary>
    ''' Reports use of StockAllocation alone; the StockAllocation_ properties that follow have their
    ''' own flags and are not raised by this one.
    ''' </summary>
    Public ReadOnly Property StockAllocation_IsInstantiated As Boolean
        Get
            Return _stockAllocation_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property StockAllocation As Silos.StockAllocation.API
        Get
            ' Construction happens inside the getter, so the first caller to read StockAllocation
            ' pays for creating its API object.
            If _stockAllocation Is Nothing Then _stockAllocation = New Silos.StockAllocation.API(DBConnection.AppDbCredentials)
            _stockAllocation_IsInstantiated = True
            Return _stockAllocation
        End Get
    End Property

    Public ReadOnly Property StockAllocation_Available_IsInstantiated As Boolean
        Get
            Return _stockAllocation_Available_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' StockAllocation_Available and StockAllocation_Available_List are built independently;
    ''' reading either does not create the other.
    ''' </summary>
    Public ReadOnly Property StockAllocation_Available As Silos.StockAllocation_Available.API
        Get
            If _stockAllocation_Available Is Nothing Then _stockAllocation_Available = New Silos.StockAllocation_Available.API(DBConnection.AppDbCredentials)
            _stockAllocation_Available_IsInstantiated = True
            Return _stockAllocation_Available
        End Get
    End Property

    Public ReadOnly Property StockAllocation_Available_List_IsInstantiated As Boolean
        Get
            Return _stockAllocation_Available_List_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property StockAllocation_Available_List As Silos.StockAllocation_Available_List.API
        Get
            ' If the constructor fails here, the assignment to
            ' _stockAllocation_Available_List_IsInstantiated is not reached and the flag stays as
            ' it was.
            If _stockAllocation_Available_List Is Nothing Then _stockAllocation_Available_List = New Silos.StockAllocation_Available_List.API(DBConnection.AppDbCredentials)
            _stockAllocation_Available_List_IsInstantiated = True
            Return _stockAllocation_Available_List
        End Get
    End Property

    ''' <summary>
    ''' Reading this flag never assigns _stockAllocation_Correction, so checking it does not build
    ''' the API.
    ''' </summary>
    Public ReadOnly Property StockAllocation_Correction_IsInstantiated As Boolean
        Get
            Return _stockAllocation_Correction_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property StockAllocation_Correction As Silos.StockAllocation_Correction.API
        Get
            ' Each silo receives the DBConnection.AppDbCredentials value current at its own first
            ' read, so silos first read before and after a reassignment of it are constructed with
            ' different credentials.
            If _stockAllocation_Correction Is Nothing Then _stockAllocation_Correction = New Silos.StockAllocation_Correction.API(DBConnection.AppDbCredentials)
            _stockAllocation_Correction_IsInstantiated = True
            Return _stockAllocation_Correction
        End Get
    End Property

    Public ReadOnly Property StockAllocation_StockDelivery_IsInstantiated As Boolean
        Get
            Return _stockAllocation_StockDelivery_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property StockAllocation_StockDelivery As Silos.StockAllocation_StockDelivery.API
        Get
            ' After the first successful read the field is not set back to Nothing by these
            ' getters, so the Return never yields Nothing once construction has succeeded.
            If _stockAllocation_StockDelivery Is Nothing Then _stockAllocation_StockDelivery = New Silos.StockAllocation_StockDelivery.API(DBConnection.AppDbCredentials)
            _stockAllocation_StockDelivery_IsInstantiated = True
            Return _stockAllocation_StockDelivery
        End Get
    End Property

    ''' <summary>
    ''' The flag is raised only after a successful construction, so it records a completed read of
    ''' StockAllocation_StockRequired, not a failed attempt.
    ''' </summary>
    Public ReadOnly Property StockAllocation_StockRequired_IsInstantiated As Boolean
        Get
            Return _stockAllocation_StockRequired_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property StockAllocation_StockRequired As Silos.StockAllocation_StockRequired.API
        Get
            If _stockAllocation_StockRequired Is Nothing Then _stockAllocation_StockRequired = New Silos.StockAllocation_StockRequired.API(DBConnection.AppDbCredentials)
            _stockAllocation_StockRequired_IsInstantiated = True
            Return _stockAllocation_StockRequired
        End Get
    End Property

    Public ReadOnly Property StockAllocation_Transfer_IsInstantiated As Boolean
        Get
            Return _stockAllocation_Transfer_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property StockAllocation_Transfer As Silos.StockAllocation_Transfer.API
        Get
            ' Reading StockAllocation_Transfer in a debugger watch window also runs this getter,
            ' so it builds the API and sets the flag.
            If _stockAllocation_Transfer Is Nothing Then _stockAllocation_Transfer = New Silos.StockAllocation_Transfer.API(DBConnection.AppDbCredentials)
            _stockAllocation_Transfer_IsInstantiated = True
            Return _stockAllocation_Transfer
        End Get
    End Property

    ''' <summary>
    ''' Keeps its starting value until StockLocation is read, so a caller can tell that
    ''' StockLocation was never opened on this instance.
    ''' </summary>
    Public ReadOnly Property StockLocation_IsInstantiated As Boolean
        Get
            Return _stockLocation_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property StockLocation As Silos.StockLocation.API
        Get
            If _stockLocation Is Nothing Then _stockLocation = New Silos.StockLocation.API(DBConnection.AppDbCredentials)
            _stockLocation_IsInstantiated = True
            Return _stockLocation
        End Get
    End Property

    Public ReadOnly Property StockTake_IsInstantiated As Boolean
        Get
            Return _stockTake_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property StockTake As Silos.StockTake.API
        Get
            ' StockTake and the StockTake_Confirm and StockTake_List properties below each cache
            ' their own object, and none of them builds another.
            If _stockTake Is Nothing Then _stockTake = New Silos.StockTake.API(DBConnection.AppDbCredentials)
            _stockTake_IsInstantiated = True
            Return _stockTake
        End Get
    End Property

    Public ReadOnly Property StockTake_Confirm_IsInstantiated As Boolean
        Get
            Return _stockTake_Confirm_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property StockTake_Confirm As Silos.StockTake_Confirm.API
        Get
            ' Reading StockTake_Confirm before StockTake is fine; no getter here depends on
            ' another having been read first.
            If _stockTake_Confirm Is Nothing Then _stockTake_Confirm = New Silos.StockTake_Confirm.API(DBConnection.AppDbCredentials)
            _stockTake_Confirm_IsInstantiated = True
            Return _stockTake_Confirm
        End Get
    End Property

    Public ReadOnly Property StockTake_List_IsInstantiated As Boolean
        Get
            Return _stockTake_List_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property StockTake_List As Silos.StockTake_List.API
        Get
            If _stockTake_List Is Nothing Then _stockTake_List = New Silos.StockTake_List.API(DBConnection.AppDbCredentials)
            _stockTake_List_IsInstantiated = True
            Return _stockTake_List
        End Get
    End Property

    ''' <summary>
    ''' Note the lowercase t: StocktakeItem is spelt differently from StockTake, and the two have
    ''' unrelated fields and flags.
    ''' </summary>
    Public ReadOnly Property StocktakeItem_IsInstantiated As Boolean
        Get
            Return _stocktakeItem_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property StocktakeItem As Silos.StocktakeItem.API
        Get
            If _stocktakeItem Is Nothing Then _stocktakeItem = New Silos.StocktakeItem.API(DBConnection.AppDbCredentials)
            _stocktakeItem_IsInstantiated = True
            Return _stocktakeItem
        End Get
    End Property

    Public ReadOnly Property StocktakeItem_Totals_IsInstantiated As Boolean
        Get
            Return _stocktakeItem_Totals_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property StocktakeItem_Totals As Silos.StocktakeItem_Totals.API
        Get
            ' StocktakeItem_Totals is cached apart from StocktakeItem, so both can exist at once,
            ' each with its own API object.
            If _stocktakeItem_Totals Is Nothing Then _stocktakeItem_Totals = New Silos.StocktakeItem_Totals.API(DBConnection.AppDbCredentials)
            _stocktakeItem_Totals_IsInstantiated = True
            Return _stocktakeItem_Totals
        End Get
    End Property

    Public ReadOnly Property StocktakeType_IsInstantiated As Boolean
        Get
            Return _stocktakeType_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property StocktakeType As Silos.StocktakeType.API
        Get
            If _stocktakeType Is Nothing Then _stocktakeType = New Silos.StocktakeType.API(DBConnection.AppDbCredentials)
            _stocktakeType_IsInstantiated = True
            Return _stocktakeType
        End Get
    End Property

    ''' <summary>
    ''' Reading Supplier_IsInstantiated has no side effects, unlike reading Supplier, which may
    ''' allocate.
    ''' </summary>
    Public ReadOnly Property Supplier_IsInstantiated As Boolean
        Get
            Return _supplier_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Supplier As Silos.Supplier.API
        Get
            If _supplier Is Nothing Then _supplier = New Silos.Supplier.API(DBConnection.AppDbCredentials)
            _supplier_IsInstantiated = True
            Return _supplier
        End Get
    End Property

    Public ReadOnly Property Supplier_List_IsInstantiated As Boolean
        Get
            Return _supplier_List_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Supplier_List As Silos.Supplier_List.API
        Get
            ' Supplier, Supplier_List and Supplier_SimpleList all follow the same once-only
            ' construction, each using the credentials current at its own first read.
            If _supplier_List Is Nothing Then _supplier_List = New Silos.Supplier_List.API(DBConnection.AppDbCredentials)
            _supplier_List_IsInstantiated = True
            Return _supplier_List
        End Get
    End Property

    Public ReadOnly Property Supplier_SimpleList_IsInstantiated As Boolean
        Get
            Return _supplier_SimpleList_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Supplier_SimpleList As Silos.Supplier_SimpleList.API
        Get
            If _supplier_SimpleList Is Nothing Then _supplier_SimpleList = New Silos.Supplier_SimpleList.API(DBConnection.AppDbCredentials)
            _supplier_SimpleList_IsInstantiated = True
            Return _supplier_SimpleList
        End Get
    End Property

    Public ReadOnly Property SupplierProduct_IsInstantiated As Boolean
        Get
            Return _supplierProduct_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SupplierProduct As Silos.SupplierProduct.API
        Get
            ' The Is Nothing check compares by reference, so an instance is rebuilt only if the
            ' field is Nothing, never because the existing object is in some invalid state.
            If _supplierProduct Is Nothing Then _supplierProduct = New Silos.SupplierProduct.API(DBConnection.AppDbCredentials)
            _supplierProduct_IsInstantiated = True
            Return _supplierProduct
        End Get
    End Property

    Public ReadOnly Property SupplierProduct_BatchPrice_IsInstantiated As Boolean
        Get
            Return _supplierProduct_BatchPrice_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SupplierProduct_BatchPrice As Silos.SupplierProduct_BatchPrice.API
        Get
            ' SupplierProduct_BatchPrice has no link to SupplierProduct's field; building one
            ' leaves the other unbuilt.
            If _supplierProduct_BatchPrice Is Nothing Then _supplierProduct_BatchPrice = New Silos.SupplierProduct_BatchPrice.API(DBConnection.AppDbCredentials)
            _supplierProduct_BatchPrice_IsInstantiated = True
            Return _supplierProduct_BatchPrice
        End Get
    End Property

    Public ReadOnly Property SupplierProduct_SimpleList_IsInstantiated As Boolean
        Get
            Return _supplierProduct_SimpleList_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SupplierProduct_SimpleList As Silos.SupplierProduct_SimpleList.API
        Get
            If _supplierProduct_SimpleList Is Nothing Then _supplierProduct_SimpleList = New Silos.SupplierProduct_SimpleList.API(DBConnection.AppDbCredentials)
            _supplierProduct_SimpleList_IsInstantiated = True
            Return _supplierProduct_SimpleList
        End Get
    End Property

    Public ReadOnly Property SupplierType_IsInstantiated As Boolean
        Get
            Return _supplierType_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SupplierType As Silos.SupplierType.API
        Get
            ' Every API constructor here is given the one argument DBConnection.AppDbCredentials
            ' and nothing from AppDBService itself.
            If _supplierType Is Nothing Then _supplierType = New Silos.SupplierType.API(DBConnection.AppDbCredentials)
            _supplierType_IsInstantiated = True
            Return _supplierType
        End Get
    End Property

    Public ReadOnly Property SysDate_IsInstantiated As Boolean
        Get
            Return _sysDate_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SysDate As Silos.SysDate.API
        Get
            ' SysDate and SysDateTime are separate silos with separate caches; reading one does
            ' not build the other.
            If _sysDate Is Nothing Then _sysDate = New Silos.SysDate.API(DBConnection.AppDbCredentials)
            _sysDate_IsInstantiated = True
            Return _sysDate
        End Get
    End Property

    Public ReadOnly Property SysDateTime_IsInstantiated As Boolean
        Get
            Return _sysDateTime_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SysDateTime As Silos.SysDateTime.API
        Get
            If _sysDateTime Is Nothing Then _sysDateTime = New Silos.SysDateTime.API(DBConnection.AppDbCredentials)
            _sysDateTime_IsInstantiated = True
            Return _sysDateTime
        End Get
    End Property

    Public ReadOnly Property TeamRole_IsInstantiated As Boolean
        Get
            Return _teamRole_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property TeamRole As Silos.TeamRole.API
        Get
            If _teamRole Is Nothing Then _teamRole = New Silos.TeamRole.API(DBConnection.AppDbCredentials)
            _teamRole_IsInstantiated = True
            Return _teamRole
        End Get
    End Property

    ''' <summary>
    ''' Only shows whether Timesheet was read; it says nothing about whether any call on that API
    ''' has been made.
    ''' </summary>
    Public ReadOnly Property Timesheet_IsInstantiated As Boolean
        Get
            Return _timesheet_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Timesheet As Silos.Timesheet.API
        Get
            If _timesheet Is Nothing Then _timesheet = New Silos.Timesheet.API(DBConnection.AppDbCredentials)
            _timesheet_IsInstantiated = True
            Return _timesheet
        End Get
    End Property

    Public ReadOnly Property Title_IsInstantiated As Boolean
        Get
            Return _title_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Title As Silos.Title.API
        Get
            ' The object returned stays in the field for the life of this AppDBService, as nothing
            ' in these getters releases or replaces it.
            If _title Is Nothing Then _title = New Silos.Title.API(DBConnection.AppDbCredentials)
            _title_IsInstantiated = True
            Return _title
        End Get
    End Property

    Public ReadOnly Property TrafficLight_IsInstantiated As Boolean
        Get
            Return _trafficLight_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property TrafficLight As Silos.TrafficLight.API
        Get
            If _trafficLight Is Nothing Then _trafficLight = New Silos.TrafficLight.API(DBConnection.AppDbCredentials)
            _trafficLight_IsInstantiated = True
            Return _trafficLight
        End Get
    End Property

    ''' <summary>
    ''' Like SQLUser_Invalid and SQLUser_Missing, TwoFactorDevice is declared with the full
    ''' namespace; its flag works like the others.
    ''' </summary>
    Public ReadOnly Property TwoFactorDevice_IsInstantiated As Boolean
        Get
            Return _twoFactorDevice_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property TwoFactorDevice As ZALRONOR.Common.DAL.Silos.TwoFactorDevice.API
        Get
            If _twoFactorDevice Is Nothing Then _twoFactorDevice = New ZALRONOR.Common.DAL.Silos.TwoFactorDevice.API(DBConnection.AppDbCredentials)
            _twoFactorDevice_IsInstantiated = True
            Return _twoFactorDevice
        End Get
    End Property

    Public ReadOnly Property UnauthorisedSession_IsInstantiated As Boolean
        Get
            Return _unauthorisedSession_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property UnauthorisedSession As Silos.UnauthorisedSession.API
        Get
            ' A single-line If keeps the check and creation together; the flag assignment after it
            ' runs on every read, whichever branch was taken.
            If _unauthorisedSession Is Nothing Then _unauthorisedSession = New Silos.UnauthorisedSession.API(DBConnection.AppDbCredentials)
            _unauthorisedSession_IsInstantiated = True
            Return _unauthorisedSession
        End Get
    End Property

    Public ReadOnly Property VATRate_IsInstantiated As Boolean
        Get
            Return _vATRate_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property VATRate As Silos.VATRate.API
        Get
            ' VATRate and VATType below each build their own API; neither getter reads the other's
            ' field.
            If _vATRate Is Nothing Then _vATRate = New Silos.VATRate.API(DBConnection.AppDbCredentials)
            _vATRate_IsInstantiated = True
            Return _vATRate
        End Get
    End Property

    Public ReadOnly Property VATType_IsInstantiated As Boolean
        Get
            Return _vATType_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property VATType As Silos.VATType.API
        Get
            If _vATType Is Nothing Then _vATType = New Silos.VATType.API(DBConnection.AppDbCredentials)
            _vATType_IsInstantiated = True
            Return _vATType
        End Get
    End Property

    Public ReadOnly Property VehicleModel_IsInstantiated As Boolean
        Get
            Return _vehicleModel_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property VehicleModel As Silos.VehicleModel.API
        Get
            ' Example: reading VehicleModel twice returns one object and leaves
            ' VehicleModel_IsInstantiated True from the first read on.
            If _vehicleModel Is Nothing Then _vehicleModel = New Silos.VehicleModel.API(DBConnection.AppDbCredentials)
            _vehicleModel_IsInstantiated = True
            Return _vehicleModel
        End Get
    End Property

    Public ReadOnly Property WebsiteAction_IsInstantiated As Boolean
        Get
            Return _websiteAction_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property WebsiteAction As Silos.WebsiteAction.API
        Get
            ' WebsiteAction, the last silo here, follows the same sequence: check the field,
            ' construct if empty, set the flag, return the field.
            If _websiteAction Is Nothing Then _websiteAction = New Silos.WebsiteAction.API(DBConnection.AppDbCredentials)
            _websiteAction_IsInstantiated = True
            Return _websiteAction
        End Get
    End Property

End Class
