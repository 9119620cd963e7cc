' Hands out data-access API objects, one per area such as stock movements, products, production
' lists, purchase orders, quotes, permissions and server roles, creating each one lazily. On the
' first read, an accessor finds its backing field set to Nothing, builds the API from
' DBConnection.AppDbCredentials, and caches it. Later reads return the cached reference. Each
' accessor getter also sets a matching Boolean flag, and a paired _IsInstantiated property reports
' that flag without creating anything. Callers can therefore ask whether an API has ever been
' requested without triggering its construction.
Partial Public Class AppDBService

	' Sub-API accessor Properties
	' ======================================================
	' Movement_StockAdd API
	' ======================================================
	Public ReadOnly Property Movement_StockAdd() As ZALRONOR.Common.DAL.Silos.Movement_StockAdd.API
		Get
			' The API is built only while the field is still Nothing, so the credentials are read
			' once, at first access. If DBConnection.AppDbCredentials changes later, the cached
			' Movement_StockAdd instance keeps whatever it was built with.
			If _movement_StockAdd Is Nothing Then
				' The constructor gets the application credentials, not an open connection.
				_movement_StockAdd = New ZALRONOR.Common.DAL.Silos.Movement_StockAdd.API(DBConnection.AppDbCredentials)
			End If
			' The flag is set on every read, not only when the object is constructed. True
			' therefore means "this accessor has been read at least once", and reading it again
			' changes nothing.
			_movement_StockAdd_IsInstantiated = True
			' The second and later reads skip the If block and return the reference stored on the
			' first read.
			Return _movement_StockAdd
		End Get
	End Property
	''' <summary>
	''' Reading this never builds the Movement_StockCorrection API. It only reports whether that
	''' accessor's getter has run, so it can be queried without any side effect.
	''' </summary>
	Public ReadOnly Property Movement_StockCorrection_IsInstantiated() As Boolean
		Get
			' The flag stays at its default False until the Movement_StockCorrection getter is
			' first read.
			Return _movement_StockCorrection_IsInstantiated
		End Get
	End Property
	' ======================================================
	' Movement_StockCorrection API
	' ======================================================
	Public ReadOnly Property Movement_StockCorrection() As ZALRONOR.Common.DAL.Silos.Movement_StockCorrection.API
		Get
			' Trace of a first call: the field is Nothing, so one API is created and stored. On a
			' second call the test is False and construction is skipped.
			If _movement_StockCorrection Is Nothing Then
				_movement_StockCorrection = New ZALRONOR.Common.DAL.Silos.Movement_StockCorrection.API(DBConnection.AppDbCredentials)
			End If
			' The flag is raised after the field is guaranteed non-Nothing, so a True flag is
			' always paired with a stored instance.
			_movement_StockCorrection_IsInstantiated = True
			Return _movement_StockCorrection
		End Get
	End Property
	''' <summary>
	''' This is a side-effect-free check. Unlike Movement_StockMove below, it does not construct the
	''' API object.
	''' </summary>
	Public ReadOnly Property Movement_StockMove_IsInstantiated() As Boolean
		Get
			Return _movement_StockMove_IsInstantiated
		End Get
	End Property
	' ======================================================
	' Movement_StockMove API
	' ======================================================
	Public ReadOnly Property Movement_StockMove() As ZALRONOR.Common.DAL.Silos.Movement_StockMove.API
		Get
			' The null test is the only guard against building a second instance. The stored
			' reference is returned unchanged as long as the field stays set.
			If _movement_StockMove Is Nothing Then
				_movement_StockMove = New ZALRONOR.Common.DAL.Silos.Movement_StockMove.API(DBConnection.AppDbCredentials)
			End If
			' The flag is set unconditionally, even when the instance already existed.
			_movement_StockMove_IsInstantiated = True
			Return _movement_StockMove
		End Get
	End Property
	''' <summary>
	''' Reports whether Movement_StockScrap has been read. The value is False until its getter runs.
	''' </summary>
	Public ReadOnly Property Movement_StockScrap_IsInstantiated() As Boolean
		Get
			Return _movement_StockScrap_IsInstantiated
		End Get
	End Property
	' ======================================================
	' Movement_StockScrap API
	' ======================================================
	Public ReadOnly Property Movement_StockScrap() As ZALRONOR.Common.DAL.Silos.Movement_StockScrap.API
		Get
			' The construction is deferred until the first read, so an application that never
			' touches stock scrapping never creates this API object.
			If _movement_StockScrap Is Nothing Then
				_movement_StockScrap = New ZALRONOR.Common.DAL.Silos.Movement_StockScrap.API(DBConnection.AppDbCredentials)
			End If
			_movement_StockScrap_IsInstantiated = True
			Return _movement_StockScrap
		End Get
	End Property
	''' <summary>
	''' This reads _movementType_IsInstantiated only. Checking it does not create the MovementType
	''' API.
	''' </summary>
	Public ReadOnly Property MovementType_IsInstantiated() As Boolean
		Get
			Return _movementType_IsInstantiated
		End Get
	End Property
	' ======================================================
	' MovementType API
	' ======================================================
	Public ReadOnly Property MovementType() As ZALRONOR.Common.DAL.Silos.MovementType.API
		Get
			' The first access creates the MovementType API with the application credentials.
			' Later accesses reuse that cached object.
			If _movementType Is Nothing Then
				_movementType = New ZALRONOR.Common.DAL.Silos.MovementType.API(DBConnection.AppDbCredentials)
			End If
			_movementType_IsInstantiated = True
			Return _movementType
		End Get
	End Property
	''' <summary>
	''' Reports whether the OrderStatus accessor has been read at least once. Reading it creates
	''' nothing.
	''' </summary>
	Public ReadOnly Property OrderStatus_IsInstantiated() As Boolean
		Get
			Return _orderStatus_IsInstantiated
		End Get
	End Property
	' ======================================================
	' OrderStatus API
	' ======================================================
	Public ReadOnly Property OrderStatus() As ZALRONOR.Common.DAL.Silos.OrderStatus.API
		Get
			' Lazily builds the OrderStatus API on first use and then keeps returning the stored
			' reference.
			If _orderStatus Is Nothing Then
				_orderStatus = New ZALRONOR.Common.DAL.Silos.OrderStatus.API(DBConnection.AppDbCredentials)
			End If
			_orderStatus_IsInstantiated = True
			Return _orderStatus
		End Get
	End Property

	''' <summary>
	''' Pairs with Overnight below. It reads the flag that the Overnight getter raises and leaves
	''' the API untouched.
	''' </summary>
	Public ReadOnly Property Overnight_IsInstantiated As Boolean
		Get
			' The flag is False until Overnight has been read, and it is never cleared by the
			' getter.
			Return _overnight_IsInstantiated
		End Get
	End Property

	''' <summary>
	''' Follows the same lazy pattern as the other accessors but uses a single-line If. The
	''' behaviour is identical: build once, then flag, then return.
	''' </summary>
	Public ReadOnly Property Overnight As ZALRONOR.Common.DAL.Silos.Overnight.API
		Get
			' The single-line If builds the API only when the field is Nothing. When the field is
			' already set, the line does nothing.
			If _overnight Is Nothing Then _overnight = New ZALRONOR.Common.DAL.Silos.Overnight.API(DBConnection.AppDbCredentials)
			' The flag is raised on every read, whether or not this call did the construction.
			_overnight_IsInstantiated = True
			' Every caller gets the one cached Overnight API rather than a fresh object.
			Return _overnight
		End Get
	End Property
	''' <summary>
	''' Lets callers check whether Permissions has been requested without forcing construction of
	''' that API.
	''' </summary>
	Public ReadOnly Property Permissions_IsInstantiated() As Boolean
		Get
			Return _permissions_IsInstantiated
		End Get
	End Property
	' ======================================================
	' Permissions API
	' ======================================================
	Public ReadOnly Property Permissions() As ZALRONOR.Common.DAL.Silos.Permissions.API
		Get
			' On the first read the Permissions API is created from the shared application
			' credentials. After that, the cached object is returned.
			If _permissions Is Nothing Then
				_permissions = New ZALRONOR.Common.DAL.Silos.Permissions.API(DBConnection.AppDbCredentials)
			End If
			_permissions_IsInstantiated = True
			Return _permissions
		End Get
	End Property
	''' <summary>
	''' A side-effect-free check on whether Permissions_Web has been read.
	''' </summary>
	Public ReadOnly Property Permissions_Web_IsInstantiated() As Boolean
		Get
			Return _permissions_Web_IsInstantiated
		End Get
	End Property
	' ======================================================
	' Permissions_Web API
	' ======================================================
	Public ReadOnly Property Permissions_Web() As ZALRONOR.Common.DAL.Silos.Permissions_Web.API
		Get
			' Permissions_Web gets its own lazily built API, separate from the Permissions
			' instance above, even though both use the same credentials.
			If _permissions_Web Is Nothing Then
				_permissions_Web = New ZALRONOR.Common.DAL.Silos.Permissions_Web.API(DBConnection.AppDbCredentials)
			End If
			_permissions_Web_IsInstantiated = True
			Return _permissions_Web
		End Get
	End Property
	''' <summary>
	''' Reports the flag raised by the PermissionType getter. It stays False until that getter runs.
	''' </summary>
	Public ReadOnly Property PermissionType_IsInstantiated() As Boolean
		Get
			Return _permissionType_IsInstantiated
		End Get
	End Property
	' ======================================================
	' PermissionType API
	' ======================================================
	Public ReadOnly Property PermissionType() As ZALRONOR.Common.DAL.Silos.PermissionType.API
		Get
			' Constructs the PermissionType API only on first access and then returns the stored
			' reference.
			If _permissionType Is Nothing Then
				_permissionType = New ZALRONOR.Common.DAL.Silos.PermissionType.API(DBConnection.AppDbCredentials)
			End If
			_permissionType_IsInstantiated = True
			Return _permissionType
		End Get
	End Property
	''' <summary>
	''' Checks whether Product has been read. Reading this property does not create the Product API.
	''' </summary>
	Public ReadOnly Property Product_IsInstantiated() As Boolean
		Get
			Return _product_IsInstantiated
		End Get
	End Property
	' ======================================================
	' Product API
	' ======================================================
	Public ReadOnly Property Product() As ZALRONOR.Common.DAL.Silos.Product.API
		Get
			' Example: the first read of Product builds the API and stores it. A second read finds
			' the field set and returns the same reference with no new construction.
			If _product Is Nothing Then
				_product = New ZALRONOR.Common.DAL.Silos.Product.API(DBConnection.AppDbCredentials)
			End If
			_product_IsInstantiated = True
			Return _product
		End Get
	End Property
	''' <summary>
	''' Reports only whether the Product_List accessor has been read.
	''' </summary>
	Public ReadOnly Property Product_List_IsInstantiated() As Boolean
		Get
			Return _product_List_IsInstantiated
		End Get
	End Property
	' ======================================================
	' Product_List API
	' ======================================================
	Public ReadOnly Property Product_List() As ZALRONOR.Common.DAL.Silos.Product_List.API
		Get
			' Product_List keeps its own cached API, independent of the Product instance, so
			' creating one does not create the other.
			If _product_List Is Nothing Then
				_product_List = New ZALRONOR.Common.DAL.Silos.Product_List.API(DBConnection.AppDbCredentials)
			End If
			_product_List_IsInstantiated = True
			Return _product_List
		End Get
	End Property
	''' <summary>
	''' Reading this flag does not build the Product_SimpleList API.
	''' </summary>
	Public ReadOnly Property Product_SimpleList_IsInstantiated() As Boolean
		Get
			Return _product_SimpleList_IsInstantiated
		End Get
	End Property
	' ======================================================
	' Product_SimpleList API
	' ======================================================
	Public ReadOnly Property Product_SimpleList() As ZALRONOR.Common.DAL.Silos.Product_SimpleList.API
		Get
			' The Product_SimpleList API is built once, on first read, from the application
			' credentials.
			If _product_SimpleList Is Nothing Then
				_product_SimpleList = New ZALRONOR.Common.DAL.Silos.Product_SimpleList.API(DBConnection.AppDbCredentials)
			End If
			_product_SimpleList_IsInstantiated = True
			Return _product_SimpleList
		End Get
	End Property
	''' <summary>
	''' The value is False until ProductionList is accessed and True from then on.
	''' </summary>
	Public ReadOnly Property ProductionList_IsInstantiated() As Boolean
		Get
			Return _productionList_IsInstantiated
		End Get
	End Property
	' ======================================================
	' ProductionList API
	' ======================================================
	Public ReadOnly Property ProductionList() As ZALRONOR.Common.DAL.Silos.ProductionList.API
		Get
			' Lazily creates the ProductionList API. Later reads reuse it.
			If _productionList Is Nothing Then
				_productionList = New ZALRONOR.Common.DAL.Silos.ProductionList.API(DBConnection.AppDbCredentials)
			End If
			_productionList_IsInstantiated = True
			Return _productionList
		End Get
	End Property
	''' <summary>
	''' A side-effect-free check for the ProductionList_Confirm accessor.
	''' </summary>
	Public ReadOnly Property ProductionList_Confirm_IsInstantiated() As Boolean
		Get
			Return _productionList_Confirm_IsInstantiated
		End Get
	End Property
	' ======================================================
	' ProductionList_Confirm API
	' ======================================================
	Public ReadOnly Property ProductionList_Confirm() As ZALRONOR.Common.DAL.Silos.ProductionList_Confirm.API
		Get
			' The ProductionList_Confirm API is created only when this getter first runs and the
			' field is still Nothing.
			If _productionList_Confirm Is Nothing Then
				_productionList_Confirm = New ZALRONOR.Common.DAL.Silos.ProductionList_Confirm.API(DBConnection.AppDbCredentials)
			End If
			_productionList_Confirm_IsInstantiated = True
			Return _productionList_Confirm
		End Get
	End Property
	''' <summary>
	''' Reports whether ProductionList_Generate has been requested.
	''' </summary>
	Public ReadOnly Property ProductionList_Generate_IsInstantiated() As Boolean
		Get
			Return _productionList_Generate_IsInstantiated
		End Get
	End Property
	' ======================================================
	' ProductionList_Generate API
	' ======================================================
	Public ReadOnly Property ProductionList_Generate() As ZALRONOR.Common.DAL.Silos.ProductionList_Generate.API
		Get
			' First access builds the ProductionList_Generate API. Subsequent accesses return the
			' stored object.
			If _productionList_Generate Is Nothing Then
				_productionList_Generate = New ZALRONOR.Common.DAL.Silos.ProductionList_Generate.API(DBConnection.AppDbCredentials)
			End If
			_productionList_Generate_IsInstantiated = True
			Return _productionList_Generate
		End Get
	End Property
	''' <summary>
	''' Reading this flag leaves the ProductionList_GenerateReturnToStock field untouched.
	''' </summary>
	Public ReadOnly Property ProductionList_GenerateReturnToStock_IsInstantiated() As Boolean
		Get
			Return _productionList_GenerateReturnToStock_IsInstantiated
		End Get
	End Property
	' ======================================================
	' ProductionList_GenerateReturnToStock API
	' ======================================================
	Public ReadOnly Property ProductionList_GenerateReturnToStock() As ZALRONOR.Common.DAL.Silos.ProductionList_GenerateReturnToStock.API
		Get
			' Builds the ProductionList_GenerateReturnToStock API on demand. It is cached
			' separately from ProductionList_Generate.
			If _productionList_GenerateReturnToStock Is Nothing Then
				_productionList_GenerateReturnToStock = New ZALRONOR.Common.DAL.Silos.ProductionList_GenerateReturnToStock.API(DBConnection.AppDbCredentials)
			End If
			_productionList_GenerateReturnToStock_IsInstantiated = True
			Return _productionList_GenerateReturnToStock
		End Get
	End Property
	''' <summary>
	''' Reports whether the ProductionList_List accessor has been read.
	''' </summary>
	Public ReadOnly Property ProductionList_List_IsInstantiated() As Boolean
		Get
			Return _productionList_List_IsInstantiated
		End Get
	End Property
	' ======================================================
	' ProductionList_List API
	' ======================================================
	Public ReadOnly Property ProductionList_List() As ZALRONOR.Common.DAL.Silos.ProductionList_List.API
		Get
			' The ProductionList_List API is constructed at most once per field lifetime, because
			' it is only built while the field is Nothing.
			If _productionList_List Is Nothing Then
				_productionList_List = New ZALRONOR.Common.DAL.Silos.ProductionList_List.API(DBConnection.AppDbCredentials)
			End If
			_productionList_List_IsInstantiated = True
			Return _productionList_List
		End Get
	End Property
	''' <summary>
	''' A side-effect-free check for ProductionListItem.
	''' </summary>
	Public ReadOnly Property ProductionListItem_IsInstantiated() As Boolean
		Get
			Return _productionListItem_IsInstantiated
		End Get
	End Property
	' ======================================================
	' ProductionListItem API
	' ======================================================
	Public ReadOnly Property ProductionListItem() As ZALRONOR.Common.DAL.Silos.ProductionListItem.API
		Get
			' Lazily builds the ProductionListItem API with the shared credentials.
			If _productionListItem Is Nothing Then
				_productionListItem = New ZALRONOR.Common.DAL.Silos.ProductionListItem.API(DBConnection.AppDbCredentials)
			End If
			_productionListItem_IsInstantiated = True
			Return _productionListItem
		End Get
	End Property
	''' <summary>
	''' The value stays False until ProductionListItem_ReturnToStock is read.
	''' </summary>
	Public ReadOnly Property ProductionListItem_ReturnToStock_IsInstantiated() As Boolean
		Get
			Return _productionListItem_ReturnToStock_IsInstantiated
		End Get
	End Property
	' ======================================================
	' ProductionListItem_ReturnToStock API
	' ======================================================
	Public ReadOnly Property ProductionListItem_ReturnToStock() As ZALRONOR.Common.DAL.Silos.ProductionListItem_ReturnToStock.API
		Get
			' The ProductionListItem_ReturnToStock API is created on first access and cached in
			' its own field.
			If _productionListItem_ReturnToStock Is Nothing Then
				_productionListItem_ReturnToStock = New ZALRONOR.Common.DAL.Silos.ProductionListItem_ReturnToStock.API(DBConnection.AppDbCredentials)
			End If
			_productionListItem_ReturnToStock_IsInstantiated = True
			Return _productionListItem_ReturnToStock
		End Get
	End Property
	''' <summary>
	''' Reads only the flag raised by the ProductionListType getter.
	''' </summary>
	Public ReadOnly Property ProductionListType_IsInstantiated() As Boolean
		Get
			Return _productionListType_IsInstantiated
		End Get
	End Property
	' ======================================================
	' ProductionListType API
	' ======================================================
	Public ReadOnly Property ProductionListType() As ZALRONOR.Common.DAL.Silos.ProductionListType.API
		Get
			' The first read constructs the ProductionListType API. Later reads return the cached
			' reference.
			If _productionListType Is Nothing Then
				_productionListType = New ZALRONOR.Common.DAL.Silos.ProductionListType.API(DBConnection.AppDbCredentials)
			End If
			_productionListType_IsInstantiated = True
			Return _productionListType
		End Get
	End Property
	''' <summary>
	''' Checks whether ProductOption has been read without creating its API.
	''' </summary>
	Public ReadOnly Property ProductOption_IsInstantiated() As Boolean
		Get
			Return _productOption_IsInstantiated
		End Get
	End Property
	' ======================================================
	' ProductOption API
	' ======================================================
	Public ReadOnly Property ProductOption() As ZALRONOR.Common.DAL.Silos.ProductOption.API
		Get
			' Lazily creates the ProductOption API and keeps it for later reads.
			If _productOption Is Nothing Then
				_productOption = New ZALRONOR.Common.DAL.Silos.ProductOption.API(DBConnection.AppDbCredentials)
			End If
			_productOption_IsInstantiated = True
			Return _productOption
		End Get
	End Property
	''' <summary>
	''' Reports whether ProductSelection_Copy has been requested.
	''' </summary>
	Public ReadOnly Property ProductSelection_Copy_IsInstantiated() As Boolean
		Get
			Return _productSelection_Copy_IsInstantiated
		End Get
	End Property
	' ======================================================
	' ProductSelection_Copy API
	' ======================================================
	Public ReadOnly Property ProductSelection_Copy() As ZALRONOR.Common.DAL.Silos.ProductSelection_Copy.API
		Get
			' The ProductSelection_Copy API is built once, on first access, using the application
			' credentials.
			If _productSelection_Copy Is Nothing Then
				_productSelection_Copy = New ZALRONOR.Common.DAL.Silos.ProductSelection_Copy.API(DBConnection.AppDbCredentials)
			End If
			_productSelection_Copy_IsInstantiated = True
			Return _productSelection_Copy
		End Get
	End Property
	''' <summary>
	''' A side-effect-free check for ProductSelection_CreateFromJob.
	''' </summary>
	Public ReadOnly Property ProductSelection_CreateFromJob_IsInstantiated() As Boolean
		Get
			Return _productSelection_CreateFromJob_IsInstantiated
		End Get
	End Property
	' ======================================================
	' ProductSelection_CreateFromJob API
	' ======================================================
	Public ReadOnly Property ProductSelection_CreateFromJob() As ZALRONOR.Common.DAL.Silos.ProductSelection_CreateFromJob.API
		Get
			' Defers creating the ProductSelection_CreateFromJob API until the getter is first
			' read.
			If _productSelection_CreateFromJob Is Nothing Then
				_productSelection_CreateFromJob = New ZALRONOR.Common.DAL.Silos.ProductSelection_CreateFromJob.API(DBConnection.AppDbCredentials)
			End If
			_productSelection_CreateFromJob_IsInstantiated = True
			Return _productSelection_CreateFromJob
		End Get
	End Property
	''' <summary>
	''' The value is False until ProductSelectionItem is read at least once.
	''' </summary>
	Public ReadOnly Property ProductSelectionItem_IsInstantiated() As Boolean
		Get
			Return _productSelectionItem_IsInstantiated
		End Get
	End Property
	' ======================================================
	' ProductSelectionItem API
	' ======================================================
	Public ReadOnly Property ProductSelectionItem() As ZALRONOR.Common.DAL.Silos.ProductSelectionItem.API
		Get
			' Builds the ProductSelectionItem API on first use. The stored instance is reused
			' afterwards.
			If _productSelectionItem Is Nothing Then
				_productSelectionItem = New ZALRONOR.Common.DAL.Silos.ProductSelectionItem.API(DBConnection.AppDbCredentials)
			End If
			_productSelectionItem_IsInstantiated = True
			Return _productSelectionItem
		End Get
	End Property
	''' <summary>
	''' Reports the ProductType flag and does not construct that API.
	''' </summary>
	Public ReadOnly Property ProductType_IsInstantiated() As Boolean
		Get
			Return _productType_IsInstantiated
		End Get
	End Property
	' ======================================================
	' ProductType API
	' ======================================================
	Public ReadOnly Property ProductType() As ZALRONOR.Common.DAL.Silos.ProductType.API
		Get
			' The ProductType API is created lazily from the shared credentials.
			If _productType Is Nothing Then
				_productType = New ZALRONOR.Common.DAL.Silos.ProductType.API(DBConnection.AppDbCredentials)
			End If
			_productType_IsInstantiated = True
			Return _productType
		End Get
	End Property
	''' <summary>
	''' Checks whether PurchaseOrder has been read without building its API.
	''' </summary>
	Public ReadOnly Property PurchaseOrder_IsInstantiated() As Boolean
		Get
			Return _purchaseOrder_IsInstantiated
		End Get
	End Property
	' ======================================================
	' PurchaseOrder API
	' ======================================================
	Public ReadOnly Property PurchaseOrder() As ZALRONOR.Common.DAL.Silos.PurchaseOrder.API
		Get
			' Example: reading PurchaseOrder twice creates one API object. The first read stores
			' it and the second returns it unchanged.
			If _purchaseOrder Is Nothing Then
				_purchaseOrder = New ZALRONOR.Common.DAL.Silos.PurchaseOrder.API(DBConnection.AppDbCredentials)
			End If
			_purchaseOrder_IsInstantiated = True
			Return _purchaseOrder
		End Get
	End Property
	''' <summary>
	''' Reports whether PurchaseOrder_ByJob has been accessed.
	''' </summary>
	Public ReadOnly Property PurchaseOrder_ByJob_IsInstantiated() As Boolean
		Get
			Return _purchaseOrder_ByJob_IsInstantiated
		End Get
	End Property
	' ======================================================
	' PurchaseOrder_ByJob API
	' ======================================================
	Public ReadOnly Property PurchaseOrder_ByJob() As ZALRONOR.Common.DAL.Silos.PurchaseOrder_ByJob.API
		Get
			' PurchaseOrder_ByJob has its own cached API, separate from PurchaseOrder.
			If _purchaseOrder_ByJob Is Nothing Then
				_purchaseOrder_ByJob = New ZALRONOR.Common.DAL.Silos.PurchaseOrder_ByJob.API(DBConnection.AppDbCredentials)
			End If
			_purchaseOrder_ByJob_IsInstantiated = True
			Return _purchaseOrder_ByJob
		End Get
	End Property
	''' <summary>
	''' A side-effect-free check for the PurchaseOrder_CalcTotals accessor.
	''' </summary>
	Public ReadOnly Property PurchaseOrder_CalcTotals_IsInstantiated() As Boolean
		Get
			Return _purchaseOrder_CalcTotals_IsInstantiated
		End Get
	End Property
	' ======================================================
	' PurchaseOrder_CalcTotals API
	' ======================================================
	Public ReadOnly Property PurchaseOrder_CalcTotals() As ZALRONOR.Common.DAL.Silos.PurchaseOrder_CalcTotals.API
		Get
			' Builds the PurchaseOrder_CalcTotals API on the first read only.
			If _purchaseOrder_CalcTotals Is Nothing Then
				_purchaseOrder_CalcTotals = New ZALRONOR.Common.DAL.Silos.PurchaseOrder_CalcTotals.API(DBConnection.AppDbCredentials)
			End If
			_purchaseOrder_CalcTotals_IsInstantiated = True
			Return _purchaseOrder_CalcTotals
		End Get
	End Property
	''' <summary>
	''' The value stays False until PurchaseOrder_Cancel is read.
	''' </summary>
	Public ReadOnly Property PurchaseOrder_Cancel_IsInstantiated() As Boolean
		Get
			Return _purchaseOrder_Cancel_IsInstantiated
		End Get
	End Property
	' ======================================================
	' PurchaseOrder_Cancel API
	' ======================================================
	Public ReadOnly Property PurchaseOrder_Cancel() As ZALRONOR.Common.DAL.Silos.PurchaseOrder_Cancel.API
		Get
			' Lazily constructs the PurchaseOrder_Cancel API and caches it.
			If _purchaseOrder_Cancel Is Nothing Then
				_purchaseOrder_Cancel = New ZALRONOR.Common.DAL.Silos.PurchaseOrder_Cancel.API(DBConnection.AppDbCredentials)
			End If
			_purchaseOrder_Cancel_IsInstantiated = True
			Return _purchaseOrder_Cancel
		End Get
	End Property
	''' <summary>
	''' Reports whether PurchaseOrder_Confirm has been requested.
	''' </summary>
	Public ReadOnly Property PurchaseOrder_Confirm_IsInstantiated() As Boolean
		Get
			Return _purchaseOrder_Confirm_IsInstantiated
		End Get
	End Property
	' ======================================================
	' PurchaseOrder_Confirm API
	' ======================================================
	Public ReadOnly Property PurchaseOrder_Confirm() As ZALRONOR.Common.DAL.Silos.PurchaseOrder_Confirm.API
		Get
			' The PurchaseOrder_Confirm API is created once, when the field is first found to be
			' Nothing.
			If _purchaseOrder_Confirm Is Nothing Then
				_purchaseOrder_Confirm = New ZALRONOR.Common.DAL.Silos.PurchaseOrder_Confirm.API(DBConnection.AppDbCredentials)
			End If
			_purchaseOrder_Confirm_IsInstantiated = True
			Return _purchaseOrder_Confirm
		End Get
	End Property
	''' <summary>
	''' Reading this property does not create the PurchaseOrder_List API.
	''' </summary>
	Public ReadOnly Property PurchaseOrder_List_IsInstantiated() As Boolean
		Get
			Return _purchaseOrder_List_IsInstantiated
		End Get
	End Property
	' ======================================================
	' PurchaseOrder_List API
	' ======================================================
	Public ReadOnly Property PurchaseOrder_List() As ZALRONOR.Common.DAL.Silos.PurchaseOrder_List.API
		Get
			' The first read builds the PurchaseOrder_List API. Later reads reuse it.
			If _purchaseOrder_List Is Nothing Then
				_purchaseOrder_List = New ZALRONOR.Common.DAL.Silos.PurchaseOrder_List.API(DBConnection.AppDbCredentials)
			End If
			_purchaseOrder_List_IsInstantiated = True
			Return _purchaseOrder_List
		End Get
	End Property
	''' <summary>
	''' Reports the flag raised by the PurchaseOrder_Pending getter.
	''' </summary>
	Public ReadOnly Property PurchaseOrder_Pending_IsInstantiated() As Boolean
		Get
			Return _purchaseOrder_Pending_IsInstantiated
		End Get
	End Property
	' ======================================================
	' PurchaseOrder_Pending API
	' ======================================================
	Public ReadOnly Property PurchaseOrder_Pending() As ZALRONOR.Common.DAL.Silos.PurchaseOrder_Pending.API
		Get
			' Lazily creates the PurchaseOrder_Pending API with the application credentials.
			If _purchaseOrder_Pending Is Nothing Then
				_purchaseOrder_Pending = New ZALRONOR.Common.DAL.Silos.PurchaseOrder_Pending.API(DBConnection.AppDbCredentials)
			End If
			_purchaseOrder_Pending_IsInstantiated = True
			Return _purchaseOrder_Pending
		End Get
	End Property
	''' <summary>
	''' A side-effect-free check for PurchaseOrder_RecipientList.
	''' </summary>
	Public ReadOnly Property PurchaseOrder_RecipientList_IsInstantiated() As Boolean
		Get
			Return _purchaseOrder_RecipientList_IsInstantiated
		End Get
	End Property
	' ======================================================
	' PurchaseOrder_RecipientList API
	' ======================================================
	Public ReadOnly Property PurchaseOrder_RecipientList() As ZALRONOR.Common.DAL.Silos.PurchaseOrder_RecipientList.API
		Get
			' Builds the PurchaseOrder_RecipientList API on demand and stores it for reuse.
			If _purchaseOrder_RecipientList Is Nothing Then
				_purchaseOrder_RecipientList = New ZALRONOR.Common.DAL.Silos.PurchaseOrder_RecipientList.API(DBConnection.AppDbCredentials)
			End If
			_purchaseOrder_RecipientList_IsInstantiated = True
			Return _purchaseOrder_RecipientList
		End Get
	End Property
	''' <summary>
	''' The value is False until PurchaseOrder_ReOpen has been read.
	''' </summary>
	Public ReadOnly Property PurchaseOrder_ReOpen_IsInstantiated() As Boolean
		Get
			Return _purchaseOrder_ReOpen_IsInstantiated
		End Get
	End Property
	' ======================================================
	' PurchaseOrder_ReOpen API
	' ======================================================
	Public ReadOnly Property PurchaseOrder_ReOpen() As ZALRONOR.Common.DAL.Silos.PurchaseOrder_ReOpen.API
		Get
			' The PurchaseOrder_ReOpen API is constructed on first access only.
			If _purchaseOrder_ReOpen Is Nothing Then
				_purchaseOrder_ReOpen = New ZALRONOR.Common.DAL.Silos.PurchaseOrder_ReOpen.API(DBConnection.AppDbCredentials)
			End If
			_purchaseOrder_ReOpen_IsInstantiated = True
			Return _purchaseOrder_ReOpen
		End Get
	End Property
	''' <summary>
	''' Reports whether PurchaseOrder_Sent has been accessed.
	''' </summary>
	Public ReadOnly Property PurchaseOrder_Sent_IsInstantiated() As Boolean
		Get
			Return _purchaseOrder_Sent_IsInstantiated
		End Get
	End Property
	' ======================================================
	' PurchaseOrder_Sent API
	' ======================================================
	Public ReadOnly Property PurchaseOrder_Sent() As ZALRONOR.Common.DAL.Silos.PurchaseOrder_Sent.API
		Get
			' Lazily creates the PurchaseOrder_Sent API. The cached reference is returned
			' thereafter.
			If _purchaseOrder_Sent Is Nothing Then
				_purchaseOrder_Sent = New ZALRONOR.Common.DAL.Silos.PurchaseOrder_Sent.API(DBConnection.AppDbCredentials)
			End If
			_purchaseOrder_Sent_IsInstantiated = True
			Return _purchaseOrder_Sent
		End Get
	End Property
	''' <summary>
	''' Checks the PurchaseOrderCreditLine flag without building that API.
	''' </summary>
	Public ReadOnly Property PurchaseOrderCreditLine_IsInstantiated() As Boolean
		Get
			Return _purchaseOrderCreditLine_IsInstantiated
		End Get
	End Property
	' ======================================================
	' PurchaseOrderCreditLine API
	' ======================================================
	Public ReadOnly Property PurchaseOrderCreditLine() As ZALRONOR.Common.DAL.Silos.PurchaseOrderCreditLine.API
		Get
			' Builds the PurchaseOrderCreditLine API the first time this getter runs.
			If _purchaseOrderCreditLine Is Nothing Then
				_purchaseOrderCreditLine = New ZALRONOR.Common.DAL.Silos.PurchaseOrderCreditLine.API(DBConnection.AppDbCredentials)
			End If
			_purchaseOrderCreditLine_IsInstantiated = True
			Return _purchaseOrderCreditLine
		End Get
	End Property
	''' <summary>
	''' Reports whether PurchaseOrderLine has been read.
	''' </summary>
	Public ReadOnly Property PurchaseOrderLine_IsInstantiated() As Boolean
		Get
			Return _purchaseOrderLine_IsInstantiated
		End Get
	End Property
	' ======================================================
	' PurchaseOrderLine API
	' ======================================================
	Public ReadOnly Property PurchaseOrderLine() As ZALRONOR.Common.DAL.Silos.PurchaseOrderLine.API
		Get
			' The PurchaseOrderLine API is created lazily and cached apart from the PurchaseOrder
			' instance.
			If _purchaseOrderLine Is Nothing Then
				_purchaseOrderLine = New ZALRONOR.Common.DAL.Silos.PurchaseOrderLine.API(DBConnection.AppDbCredentials)
			End If
			_purchaseOrderLine_IsInstantiated = True
			Return _purchaseOrderLine
		End Get
	End Property
	''' <summary>
	''' A side-effect-free check for PurchaseOrderLine_Analysis.
	''' </summary>
	Public ReadOnly Property PurchaseOrderLine_Analysis_IsInstantiated() As Boolean
		Get
			Return _purchaseOrderLine_Analysis_IsInstantiated
		End Get
	End Property
	' ======================================================
	' PurchaseOrderLine_Analysis API
	' ======================================================
	Public ReadOnly Property PurchaseOrderLine_Analysis() As ZALRONOR.Common.DAL.Silos.PurchaseOrderLine_Analysis.API
		Get
			' Constructs the PurchaseOrderLine_Analysis API on first read.
			If _purchaseOrderLine_Analysis Is Nothing Then
				_purchaseOrderLine_Analysis = New ZALRONOR.Common.DAL.Silos.PurchaseOrderLine_Analysis.API(DBConnection.AppDbCredentials)
			End If
			_purchaseOrderLine_Analysis_IsInstantiated = True
			Return _purchaseOrderLine_Analysis
		End Get
	End Property
	''' <summary>
	''' The value stays False until PurchaseOrderLine_CalcTotals is accessed.
	''' </summary>
	Public ReadOnly Property PurchaseOrderLine_CalcTotals_IsInstantiated() As Boolean
		Get
			Return _purchaseOrderLine_CalcTotals_IsInstantiated
		End Get
	End Property
	' ======================================================
	' PurchaseOrderLine_CalcTotals API
	' ======================================================
	Public ReadOnly Property PurchaseOrderLine_CalcTotals() As ZALRONOR.Common.DAL.Silos.PurchaseOrderLine_CalcTotals.API
		Get
			' PurchaseOrderLine_CalcTotals is cached separately from PurchaseOrder_CalcTotals.
			' Each is built on its own first read.
			If _purchaseOrderLine_CalcTotals Is Nothing Then
				_purchaseOrderLine_CalcTotals = New ZALRONOR.Common.DAL.Silos.PurchaseOrderLine_CalcTotals.API(DBConnection.AppDbCredentials)
			End If
			_purchaseOrderLine_CalcTotals_IsInstantiated = True
			Return _purchaseOrderLine_CalcTotals
		End Get
	End Property
	''' <summary>
	''' Reports whether PurchaseOrderLine_Delivery has been requested.
	''' </summary>
	Public ReadOnly Property PurchaseOrderLine_Delivery_IsInstantiated() As Boolean
		Get
			Return _purchaseOrderLine_Delivery_IsInstantiated
		End Get
	End Property
	' ======================================================
	' PurchaseOrderLine_Delivery API
	' ======================================================
	Public ReadOnly Property PurchaseOrderLine_Delivery() As ZALRONOR.Common.DAL.Silos.PurchaseOrderLine_Delivery.API
		Get
			' Lazily builds the PurchaseOrderLine_Delivery API from the shared credentials.
			If _purchaseOrderLine_Delivery Is Nothing Then
				_purchaseOrderLine_Delivery = New ZALRONOR.Common.DAL.Silos.PurchaseOrderLine_Delivery.API(DBConnection.AppDbCredentials)
			End If
			_purchaseOrderLine_Delivery_IsInstantiated = True
			Return _purchaseOrderLine_Delivery
		End Get
	End Property
	''' <summary>
	''' Reading this flag does not construct the PurchaseOrderLine_DeliveryList API.
	''' </summary>
	Public ReadOnly Property PurchaseOrderLine_DeliveryList_IsInstantiated() As Boolean
		Get
			Return _purchaseOrderLine_DeliveryList_IsInstantiated
		End Get
	End Property
	' ======================================================
	' PurchaseOrderLine_DeliveryList API
	' ======================================================
	Public ReadOnly Property PurchaseOrderLine_DeliveryList() As ZALRONOR.Common.DAL.Silos.PurchaseOrderLine_DeliveryList.API
		Get
			' Creates the PurchaseOrderLine_DeliveryList API once and returns it on later reads.
			If _purchaseOrderLine_DeliveryList Is Nothing Then
				_purchaseOrderLine_DeliveryList = New ZALRONOR.Common.DAL.Silos.PurchaseOrderLine_DeliveryList.API(DBConnection.AppDbCredentials)
			End If
			_purchaseOrderLine_DeliveryList_IsInstantiated = True
			Return _purchaseOrderLine_DeliveryList
		End Get
	End Property
	''' <summary>
	''' A side-effect-free check for PurchaseOrderLine_GridList.
	''' </summary>
	Public ReadOnly Property PurchaseOrderLine_GridList_IsInstantiated() As Boolean
		Get
			Return _purchaseOrderLine_GridList_IsInstantiated
		End Get
	End Property
	' ======================================================
	' PurchaseOrderLine_GridList API
	' ======================================================
	Public ReadOnly Property PurchaseOrderLine_GridList() As ZALRONOR.Common.DAL.Silos.PurchaseOrderLine_GridList.API
		Get
			' The PurchaseOrderLine_GridList API is built on first access only.
			If _purchaseOrderLine_GridList Is Nothing Then
				_purchaseOrderLine_GridList = New ZALRONOR.Common.DAL.Silos.PurchaseOrderLine_GridList.API(DBConnection.AppDbCredentials)
			End If
			_purchaseOrderLine_GridList_IsInstantiated = True
			Return _purchaseOrderLine_GridList
		End Get
	End Property
	''' <summary>
	''' Reports the flag raised by the PurchaseOrderLine_List getter.
	''' </summary>
	Public ReadOnly Property PurchaseOrderLine_List_IsInstantiated() As Boolean
		Get
			Return _purchaseOrderLine_List_IsInstantiated
		End Get
	End Property
	' ======================================================
	' PurchaseOrderLine_List API
	' ======================================================
	Public ReadOnly Property PurchaseOrderLine_List() As ZALRONOR.Common.DAL.Silos.PurchaseOrderLine_List.API
		Get
			' Lazily creates the PurchaseOrderLine_List API and caches it.
			If _purchaseOrderLine_List Is Nothing Then
				_purchaseOrderLine_List = New ZALRONOR.Common.DAL.Silos.PurchaseOrderLine_List.API(DBConnection.AppDbCredentials)
			End If
			_purchaseOrderLine_List_IsInstantiated = True
			Return _purchaseOrderLine_List
		End Get
	End Property
	''' <summary>
	''' The value is False until PurchaseOrderLine_Search is read.
	''' </summary>
	Public ReadOnly Property PurchaseOrderLine_Search_IsInstantiated() As Boolean
		Get
			Return _purchaseOrderLine_Search_IsInstantiated
		End Get
	End Property
	' ======================================================
	' PurchaseOrderLine_Search API
	' ======================================================
	Public ReadOnly Property PurchaseOrderLine_Search() As ZALRONOR.Common.DAL.Silos.PurchaseOrderLine_Search.API
		Get
			' Builds the PurchaseOrderLine_Search API on demand.
			If _purchaseOrderLine_Search Is Nothing Then
				_purchaseOrderLine_Search = New ZALRONOR.Common.DAL.Silos.PurchaseOrderLine_Search.API(DBConnection.AppDbCredentials)
			End If
			_purchaseOrderLine_Search_IsInstantiated = True
			Return _purchaseOrderLine_Search
		End Get
	End Property
	''' <summary>
	''' Checks whether Quote has been read without creating its API.
	''' </summary>
	Public ReadOnly Property Quote_IsInstantiated() As Boolean
		Get
			Return _quote_IsInstantiated
		End Get
	End Property
	' ======================================================
	' Quote API
	' ======================================================
	Public ReadOnly Property Quote() As ZALRONOR.Common.DAL.Silos.Quote.API
		Get
			' The first read constructs the Quote API. Subsequent reads return the stored object.
			If _quote Is Nothing Then
				_quote = New ZALRONOR.Common.DAL.Silos.Quote.API(DBConnection.AppDbCredentials)
			End If
			_quote_IsInstantiated = True
			Return _quote
		End Get
	End Property
	''' <summary>
	''' Reports whether Quote_Cancel has been accessed.
	''' </summary>
	Public ReadOnly Property Quote_Cancel_IsInstantiated() As Boolean
		Get
			Return _quote_Cancel_IsInstantiated
		End Get
	End Property
	' ======================================================
	' Quote_Cancel API
	' ======================================================
	Public ReadOnly Property Quote_Cancel() As ZALRONOR.Common.DAL.Silos.Quote_Cancel.API
		Get
			' Lazily builds the Quote_Cancel API, which is cached in its own field.
			If _quote_Cancel Is Nothing Then
				_quote_Cancel = New ZALRONOR.Common.DAL.Silos.Quote_Cancel.API(DBConnection.AppDbCredentials)
			End If
			_quote_Cancel_IsInstantiated = True
			Return _quote_Cancel
		End Get
	End Property
	''' <summary>
	''' A side-effect-free check for Quote_Copy.
	''' </summary>
	Public ReadOnly Property Quote_Copy_IsInstantiated() As Boolean
		Get
			Return _quote_Copy_IsInstantiated
		End Get
	End Property
	' ======================================================
	' Quote_Copy API
	' ======================================================
	Public ReadOnly Property Quote_Copy() As ZALRONOR.Common.DAL.Silos.Quote_Copy.API
		Get
			' Creates the Quote_Copy API once, on the first read.
			If _quote_Copy Is Nothing Then
				_quote_Copy = New ZALRONOR.Common.DAL.Silos.Quote_Copy.API(DBConnection.AppDbCredentials)
			End If
			_quote_Copy_IsInstantiated = True
			Return _quote_Copy
		End Get
	End Property
	''' <summary>
	''' The value stays False until Quote_Editor is read.
	''' </summary>
	Public ReadOnly Property Quote_Editor_IsInstantiated() As Boolean
		Get
			Return _quote_Editor_IsInstantiated
		End Get
	End Property
	' ======================================================
	' Quote_Editor API
	' ======================================================
	Public ReadOnly Property Quote_Editor() As ZALRONOR.Common.DAL.Silos.Quote_Editor.API
		Get
			' The Quote_Editor API is built lazily from the application credentials.
			If _quote_Editor Is Nothing Then
				_quote_Editor = New ZALRONOR.Common.DAL.Silos.Quote_Editor.API(DBConnection.AppDbCredentials)
			End If
			_quote_Editor_IsInstantiated = True
			Return _quote_Editor
		End Get
	End Property
	''' <summary>
	''' Reports whether Quote_List has been requested.
	''' </summary>
	Public ReadOnly Property Quote_List_IsInstantiated() As Boolean
		Get
			Return _quote_List_IsInstantiated
		End Get
	End Property
	' ======================================================
	' Quote_List API
	' ======================================================
	Public ReadOnly Property Quote_List() As ZALRONOR.Common.DAL.Silos.Quote_List.API
		Get
			' First access builds the Quote_List API. Later accesses reuse it.
			If _quote_List Is Nothing Then
				_quote_List = New ZALRONOR.Common.DAL.Silos.Quote_List.API(DBConnection.AppDbCredentials)
			End If
			_quote_List_IsInstantiated = True
			Return _quote_List
		End Get
	End Property
	''' <summary>
	''' Reading this property does not construct the Quote_MarkAsSent API.
	''' </summary>
	Public ReadOnly Property Quote_MarkAsSent_IsInstantiated() As Boolean
		Get
			Return _quote_MarkAsSent_IsInstantiated
		End Get
	End Property
	' ======================================================
	' Quote_MarkAsSent API
	' ======================================================
	Public ReadOnly Property Quote_MarkAsSent() As ZALRONOR.Common.DAL.Silos.Quote_MarkAsSent.API
		Get
			' Lazily creates the Quote_MarkAsSent API.
			If _quote_MarkAsSent Is Nothing Then
				_quote_MarkAsSent = New ZALRONOR.Common.DAL.Silos.Quote_MarkAsSent.API(DBConnection.AppDbCredentials)
			End If
			_quote_MarkAsSent_IsInstantiated = True
			Return _quote_MarkAsSent
		End Get
	End Property
	''' <summary>
	''' Reports the flag raised by the Quote_Report getter.
	''' </summary>
	Public ReadOnly Property Quote_Report_IsInstantiated() As Boolean
		Get
			Return _quote_Report_IsInstantiated
		End Get
	End Property
	' ======================================================
	' Quote_Report API
	' ======================================================
	Public ReadOnly Property Quote_Report() As ZALRONOR.Common.DAL.Silos.Quote_Report.API
		Get
			' Builds the Quote_Report API on first read and caches it.
			If _quote_Report Is Nothing Then
				_quote_Report = New ZALRONOR.Common.DAL.Silos.Quote_Report.API(DBConnection.AppDbCredentials)
			End If
			_quote_Report_IsInstantiated = True
			Return _quote_Report
		End Get
	End Property
	''' <summary>
	''' A side-effect-free check for Quote_Search.
	''' </summary>
	Public ReadOnly Property Quote_Search_IsInstantiated() As Boolean
		Get
			Return _quote_Search_IsInstantiated
		End Get
	End Property
	' ======================================================
	' Quote_Search API
	' ======================================================
	Public ReadOnly Property Quote_Search() As ZALRONOR.Common.DAL.Silos.Quote_Search.API
		Get
			' The Quote_Search API is constructed only while its field is Nothing.
			If _quote_Search Is Nothing Then
				_quote_Search = New ZALRONOR.Common.DAL.Silos.Quote_Search.API(DBConnection.AppDbCredentials)
			End If
			_quote_Search_IsInstantiated = True
			Return _quote_Search
		End Get
	End Property
	''' <summary>
	''' The value is False until Quote_SetStatus is accessed.
	''' </summary>
	Public ReadOnly Property Quote_SetStatus_IsInstantiated() As Boolean
		Get
			Return _quote_SetStatus_IsInstantiated
		End Get
	End Property
	' ======================================================
	' Quote_SetStatus API
	' ======================================================
	Public ReadOnly Property Quote_SetStatus() As ZALRONOR.Common.DAL.Silos.Quote_SetStatus.API
		Get
			' Lazily builds the Quote_SetStatus API.
			If _quote_SetStatus Is Nothing Then
				_quote_SetStatus = New ZALRONOR.Common.DAL.Silos.Quote_SetStatus.API(DBConnection.AppDbCredentials)
			End If
			_quote_SetStatus_IsInstantiated = True
			Return _quote_SetStatus
		End Get
	End Property
	''' <summary>
	''' Reports whether QuoteItem has been read.
	''' </summary>
	Public ReadOnly Property QuoteItem_IsInstantiated() As Boolean
		Get
			Return _quoteItem_IsInstantiated
		End Get
	End Property
	' ======================================================
	' QuoteItem API
	' ======================================================
	Public ReadOnly Property QuoteItem() As ZALRONOR.Common.DAL.Silos.QuoteItem.API
		Get
			' Creates the QuoteItem API on first access, separately from the Quote instance.
			If _quoteItem Is Nothing Then
				_quoteItem = New ZALRONOR.Common.DAL.Silos.QuoteItem.API(DBConnection.AppDbCredentials)
			End If
			_quoteItem_IsInstantiated = True
			Return _quoteItem
		End Get
	End Property
	''' <summary>
	''' Checks the QuoteItem_Report flag without building that API.
	''' </summary>
	Public ReadOnly Property QuoteItem_Report_IsInstantiated() As Boolean
		Get
			Return _quoteItem_Report_IsInstantiated
		End Get
	End Property
	' ======================================================
	' QuoteItem_Report API
	' ======================================================
	Public ReadOnly Property QuoteItem_Report() As ZALRONOR.Common.DAL.Silos.QuoteItem_Report.API
		Get
			' QuoteItem_Report is cached apart from Quote_Report. Reading one does not build the
			' other.
			If _quoteItem_Report Is Nothing Then
				_quoteItem_Report = New ZALRONOR.Common.DAL.Silos.QuoteItem_Report.API(DBConnection.AppDbCredentials)
			End If
			_quoteItem_Report_IsInstantiated = True
			Return _quoteItem_Report
		End Get
	End Property
	''' <summary>
	''' Reports whether QuoteOption has been requested.
	''' </summary>
	Public ReadOnly Property QuoteOption_IsInstantiated() As Boolean
		Get
			Return _quoteOption_IsInstantiated
		End Get
	End Property
	' ======================================================
	' QuoteOption API
	' ======================================================
	Public ReadOnly Property QuoteOption() As ZALRONOR.Common.DAL.Silos.QuoteOption.API
		Get
			' Lazily constructs the QuoteOption API.
			If _quoteOption Is Nothing Then
				_quoteOption = New ZALRONOR.Common.DAL.Silos.QuoteOption.API(DBConnection.AppDbCredentials)
			End If
			_quoteOption_IsInstantiated = True
			Return _quoteOption
		End Get
	End Property
	''' <summary>
	''' A side-effect-free check for QuoteStatus.
	''' </summary>
	Public ReadOnly Property QuoteStatus_IsInstantiated() As Boolean
		Get
			Return _quoteStatus_IsInstantiated
		End Get
	End Property
	' ======================================================
	' QuoteStatus API
	' ======================================================
	Public ReadOnly Property QuoteStatus() As ZALRONOR.Common.DAL.Silos.QuoteStatus.API
		Get
			' Builds the QuoteStatus API on first read and reuses it afterwards.
			If _quoteStatus Is Nothing Then
				_quoteStatus = New ZALRONOR.Common.DAL.Silos.QuoteStatus.API(DBConnection.AppDbCredentials)
			End If
			_quoteStatus_IsInstantiated = True
			Return _quoteStatus
		End Get
	End Property
	''' <summary>
	''' Reports whether RefreshIndexes has been accessed.
	''' </summary>
	Public ReadOnly Property RefreshIndexes_IsInstantiated() As Boolean
		Get
			Return _refreshIndexes_IsInstantiated
		End Get
	End Property
	' ======================================================
	' RefreshIndexes API
	' ======================================================
	Public ReadOnly Property RefreshIndexes() As ZALRONOR.Common.DAL.Silos.RefreshIndexes.API
		Get
			' The RefreshIndexes API is created lazily from the application credentials.
			If _refreshIndexes Is Nothing Then
				_refreshIndexes = New ZALRONOR.Common.DAL.Silos.RefreshIndexes.API(DBConnection.AppDbCredentials)
			End If
			_refreshIndexes_IsInstantiated = True
			Return _refreshIndexes
		End Get
	End Property
	''' <summary>
	''' Reading this flag does not build the RefreshViews API.
	''' </summary>
	Public ReadOnly Property RefreshViews_IsInstantiated() As Boolean
		Get
			Return _refreshViews_IsInstantiated
		End Get
	End Property
	' ======================================================
	' RefreshViews API
	' ======================================================
	Public ReadOnly Property RefreshViews() As ZALRONOR.Common.DAL.Silos.RefreshViews.API
		Get
			' Constructs the RefreshViews API on first access only.
			If _refreshViews Is Nothing Then
				_refreshViews = New ZALRONOR.Common.DAL.Silos.RefreshViews.API(DBConnection.AppDbCredentials)
			End If
			_refreshViews_IsInstantiated = True
			Return _refreshViews
		End Get
	End Property
	''' <summary>
	''' Reports the flag raised by the RemoteServer getter.
	''' </summary>
	Public ReadOnly Property RemoteServer_IsInstantiated() As Boolean
		Get
			Return _remoteServer_IsInstantiated
		End Get
	End Property
	' ======================================================
	' RemoteServer API
	' ======================================================
	Public ReadOnly Property RemoteServer() As ZALRONOR.Common.DAL.Silos.RemoteServer.API
		Get
			' Lazily creates the RemoteServer API and caches it.
			If _remoteServer Is Nothing Then
				_remoteServer = New ZALRONOR.Common.DAL.Silos.RemoteServer.API(DBConnection.AppDbCredentials)
			End If
			_remoteServer_IsInstantiated = True
			Return _remoteServer
		End Get
	End Property
	''' <summary>
	''' A side-effect-free check for RemoteServerType.
	''' </summary>
	Public ReadOnly Property RemoteServerType_IsInstantiated() As Boolean
		Get
			Return _remoteServerType_IsInstantiated
		End Get
	End Property
	' ======================================================
	' RemoteServerType API
	' ======================================================
	Public ReadOnly Property RemoteServerType() As ZALRONOR.Common.DAL.Silos.RemoteServerType.API
		Get
			' Builds the RemoteServerType API once, on first read.
			If _remoteServerType Is Nothing Then
				_remoteServerType = New ZALRONOR.Common.DAL.Silos.RemoteServerType.API(DBConnection.AppDbCredentials)
			End If
			_remoteServerType_IsInstantiated = True
			Return _remoteServerType
		End Get
	End Property
	''' <summary>
	''' The value stays False until RevokeAndGrant is read.
	''' </summary>
	Public ReadOnly Property RevokeAndGrant_IsInstantiated() As Boolean
		Get
			Return _revokeAndGrant_IsInstantiated
		End Get
	End Property
	' ======================================================
	' RevokeAndGrant API
	' ======================================================
	Public ReadOnly Property RevokeAndGrant() As ZALRONOR.Common.DAL.Silos.RevokeAndGrant.API
		Get
			' The RevokeAndGrant API is created lazily with the shared credentials.
			If _revokeAndGrant Is Nothing Then
				_revokeAndGrant = New ZALRONOR.Common.DAL.Silos.RevokeAndGrant.API(DBConnection.AppDbCredentials)
			End If
			_revokeAndGrant_IsInstantiated = True
			Return _revokeAndGrant
		End Get
	End Property
	''' <summary>
	''' Reports whether ServerEdition has been accessed.
	''' </summary>
	Public ReadOnly Property ServerEdition_IsInstantiated() As Boolean
		Get
			Return _serverEdition_IsInstantiated
		End Get
	End Property
	' ======================================================
	' ServerEdition API
	' ======================================================
	Public ReadOnly Property ServerEdition() As ZALRONOR.Common.DAL.Silos.ServerEdition.API
		Get
			' Constructs the ServerEdition API on first read and returns the cached object
			' thereafter.
			If _serverEdition Is Nothing Then
				_serverEdition = New ZALRONOR.Common.DAL.Silos.ServerEdition.API(DBConnection.AppDbCredentials)
			End If
			_serverEdition_IsInstantiated = True
			Return _serverEdition
		End Get
	End Property
	''' <summary>
	''' A side-effect-free check for SQLRole_Inactive.
	''' </summary>
	Public ReadOnly Property SQLRole_Inactive_IsInstantiated() As Boolean
		Get
			Return _sQLRole_Inactive_IsInstantiated
		End Get
	End Property
	' ======================================================
	' SQLRole_Inactive API
	' ======================================================
	Public ReadOnly Property SQLRole_Inactive() As ZALRONOR.Common.DAL.Silos.SQLRole_Inactive.API
		Get
			' Lazily builds the SQLRole_Inactive API. It is cached like every other accessor here.
			If _sQLRole_Inactive Is Nothing Then
				_sQLRole_Inactive = New ZALRONOR.Common.DAL.Silos.SQLRole_Inactive.API(DBConnection.AppDbCredentials)
			End If
			_sQLRole_Inactive_IsInstantiated = True
			Return _sQLRole_Inactive
		End Get
	End Property
	''' <summary>
	''' Reports _sQLRoleAll_IsInstantiated, a flag that none of the getters above assign. Its value
	''' does not depend on any of them having run.
	''' </summary>
	Public ReadOnly Property SQLRoleAll_IsInstantiated() As Boolean
		Get
			Return _sQLRoleAll_IsInstantiated
		End Get
	End Property

End Class
