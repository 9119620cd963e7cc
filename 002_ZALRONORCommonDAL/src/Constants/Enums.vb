' Declares the shared integer-backed enumerations for the data layer, nested in one module so they
' can be used by bare name once the Constants namespace is imported. Every member has an explicit
' value, so the number a member converts to with CInt does not depend on where it is listed, and
' moving or inserting lines changes nothing. Several enums reuse a member name with a different
' number, and several numbers recur across enums. A bare Integer therefore does not record which
' enum it came from, so keep values typed as their enum until a number is needed.
Namespace Constants
    ''' <summary>
    ''' A Module is implicitly shared and cannot be instantiated, and types declared in it are
    ''' promoted to the enclosing namespace, so Constants.ActionFilter and Enums.ActionFilter name
    ''' the same type.
    ''' </summary>
    Public Module Enums

        ''' <summary>
        ''' No member has the value 0, so an ActionFilter field or variable that is never assigned
        ''' holds 0 and matches none of the four names; Enum.IsDefined returns False for it.
        ''' </summary>
        Public Enum ActionFilter
            Today = 1
            SevenDays = 2
            ThirtyDays = 3
            All = 4
        End Enum

        ''' <summary>
        ''' Urgency falls as the number rises: an ascending sort on the underlying value puts
        ''' VeryHigh (1) first and VeryLow (5) last, and a test such as priority &lt; Medium selects
        ''' only VeryHigh and High.
        ''' </summary>
        Public Enum ActionPriority
            VeryHigh = 1
            High = 2
            Medium = 3
            Low = 4
            VeryLow = 5
        End Enum

        ''' <summary>
        ''' EmailAndPrint is 3, which equals EmailOnly Or PrintOnly (1 Or 2); the enum has no Flags
        ''' attribute, so 3 is simply its own named member and ToString on it returns
        ''' "EmailAndPrint".
        ''' </summary>
        Public Enum CommType
            EmailOnly = 1
            PrintOnly = 2
            EmailAndPrint = 3
        End Enum

        ''' <summary>
        ''' Values run 1 to 3 with no gaps; CType(4, CostType) still compiles and runs, but it gives
        ''' a value with no name, whose ToString is "4".
        ''' </summary>
        Public Enum CostType
            Stock = 1
            Labour = 2
            Delivery = 3
        End Enum

        ''' <summary>
        ''' Other holds the lowest value, 1, and the specific kinds follow from 2 to 7, so appending
        ''' a new kind at 8 leaves every existing member's number unchanged.
        ''' </summary>
        Public Enum CreditType
            Other = 1
            Rejected = 2
            StockReturn = 3
            NonDelivery = 4
            NotStockRelated = 5
            PriceCorrection = 6
            Faulty = 7
        End Enum

        ''' <summary>
        ''' Values are sparse (46, 54, 55, 62) and are not positions, so they cannot index a
        ''' four-element list; look members up by value or by name instead.
        ''' </summary>
        Public Enum DBDatabase
            ZALRONOR_SERVER4SQL2019_BCWDEV = 46

            ZALRONOR_SERVER2023SQLEXPRESS_ZALRONOR = 54
            ZALRONOR_SERVER4SQL2019_BCWTEST = 55

            ZALRONOR_SERVER4SQL2019_BCWLIVEBACKUP = 62
        End Enum

        ''' <summary>
        ''' Values jump from 63 to 78 and 109, so a range test from MainMenu to DataAdmin (60 to 63)
        ''' leaves out Stock and Help; Tools at 62 also equals a DBDatabase value, which only
        ''' matters once both are plain Integers.
        ''' </summary>
        Public Enum DBMenuSection
            MainMenu = 60
            Security = 61
            Tools = 62
            DataAdmin = 63
            Stock = 78
            Help = 109
        End Enum

        ''' <summary>
        ''' [ReadOnly] is bracketed because ReadOnly is a Visual Basic keyword; after a qualifying
        ''' dot it can be written DBPermissionType.ReadOnly without brackets.
        ''' </summary>
        Public Enum DBPermissionType
            FullAccess = 1
            [ReadOnly] = 2
            AccessDenied = 3
        End Enum

        ''' <summary>
        ''' ToString on a member returns its identifier and CInt returns its number:
        ''' DBProcData.usp_GetClient.ToString() gives "usp_GetClient" while CInt gives 9998, so
        ''' renaming a member changes that text even though the number stays the same.
        ''' </summary>
        Public Enum DBProcData
            ''' <summary>
            ''' Members are listed in ascending order of value, from 9985 here to 20124 at the end;
            ''' keeping a new member at its numeric position preserves that order, though the
            ''' compiler does not require it.
            ''' </summary>
            usp_System_GetTrafficLight = 9985
            usp_Permissions_GetDBUserRole = 9987
            usp_System_GetServerEdition = 9988
            usp_Permissions_GetDBUserRoleSecurity = 9989
            usp_Permissions_GetDBMenuSection = 9990
            usp_System_GetCurrentVersion = 9991
            usp_System_GetDBScheduleJob_TaskList = 9992
            usp_GetContactLog_ActionList = 9993
            usp_GetActionPriority = 9994
            usp_GetAddress = 9995
            ''' <summary>
            ''' 9996 and 9997 are skipped between usp_GetAddress and usp_GetClient, so CType(9996,
            ''' DBProcData).ToString() returns "9996" rather than a name, and Enum.IsDefined returns
            ''' False for it.
            ''' </summary>
            usp_GetClient = 9998
            usp_Permissions_GetPermissionType = 9999
            usp_GetClientType = 10000
            usp_Permissions_GetSQLUser_Inactive = 10001
            usp_GetContact = 10002
            usp_Permissions_GetSQLRole_Inactive = 10003
            usp_GetContactLog = 10004
            usp_GetLocation = 10006
            usp_GetStockLocation = 10007
            usp_GetTitle = 10008
            usp_GetVATRate = 10009
            usp_Permissions_GetPermissions = 10010
            usp_GetVATType = 10011
            usp_Permissions_GetDBSecurityGroup = 10012
            usp_System_GetErrorLog = 10013
            usp_System_GetDBScheduleJob = 10014
            usp_Permissions_GetDBUserPermission = 10015
            usp_System_GetHourOfDay = 10016
            usp_System_GetConfig = 10017
            usp_System_GetSysDate = 10018
            usp_System_GetEventLog = 10019
            usp_System_GetDayOfWeek = 10020
            usp_System_GetSysDateTime = 10021
            usp_Permissions_GetDBUser = 10022
            usp_SaveTitle = 10023
            usp_SaveVATRate = 10024
            usp_SaveVATType = 10025
            usp_System_SaveErrorLog = 10026
            usp_System_SaveCurrentVersion = 10027
            usp_System_SaveConfig = 10028
            usp_Permissions_SaveDBUser = 10029
            usp_Permissions_SaveDBUserRoleSecurity = 10030
            usp_Permissions_SaveDBUserRole = 10031
            usp_SaveAddress = 10032
            usp_SaveClient = 10033
            usp_SaveClientType = 10034
            usp_System_SaveEventLog = 10035
            ''' <summary>
            ''' Further numbers are skipped in this run, for example 10036, 10038 and 10041, and
            ''' converting any of them yields an unnamed value.
            ''' </summary>
            usp_SaveContact = 10037
            usp_SaveLocation = 10039
            usp_SaveStockLocation = 10040
            usp_Admin_ProcessRefreshIndexes = 10042
            usp_Permissions_ProcessSQLRoleMember_DropAll = 10044
            usp_Admin_ProcessRefreshViews = 10047
            usp_Permissions_ProcessSQLRoleMember_AddAll = 10051
            usp_Permissions_ProcessSQLRoleAll = 10052
            usp_System_ProcessEventLog_Complete = 10058
            usp_Permissions_DeleteDBUserRole = 10059
            usp_Permissions_DeleteDBUser = 10060
            usp_DeleteClient = 10062
            usp_DeleteClientType = 10063
            usp_DeleteContact = 10064
            usp_DeleteContactLog = 10065
            usp_DeleteStockLocation = 10067
            usp_DeleteTitle = 10068
            usp_DeleteVATRate = 10069
            usp_DeleteVATType = 10070
            usp_System_GetErrorType = 10076
            usp_SaveJob = 10167
            usp_DeleteJobItem = 10168
            usp_GetJobItem = 10169
            usp_SaveJobItem = 10170
            usp_DeleteManufacturer = 10171
            usp_GetManufacturer = 10172
            usp_SaveManufacturer = 10173
            usp_DeleteVehicleModel = 10174
            usp_GetVehicleModel = 10175
            usp_SaveVehicleModel = 10176
            usp_DeleteCabType = 10177
            usp_GetCabType = 10178
            usp_SaveCabType = 10179
            usp_DeleteBuildType = 10180
            usp_GetBuildType = 10181
            usp_SaveBuildType = 10182
            usp_DeleteItemType = 10186
            usp_GetItemType = 10187
            usp_SaveItemType = 10188
            usp_GetJobStatus = 10192
            usp_GetQuoteStatus = 10193
            usp_DeleteQuote = 10194
            usp_GetQuote = 10195
            usp_SaveQuote = 10196
            usp_DeleteQuoteItem = 10197
            usp_GetQuoteItem = 10198
            usp_SaveQuoteItem = 10199
            usp_DeleteQuoteOption = 10200
            usp_GetQuoteOption = 10201
            usp_SaveQuoteOption = 10202
            usp_DeleteJob = 10203
            usp_GetJob = 10204
            usp_ProcessQuote_Copy = 10205
            usp_ProcessQuote_MarkAsSent = 10206
            usp_ProcessQuote_SetStatus = 10207
            usp_ProcessJob_MarkAsComplete = 10208
            usp_ProcessJob_CreateFromQuote = 10209
            usp_ProcessJob_Cancel = 10213
            usp_ProcessQuote_Cancel = 10214
            ''' <summary>
            ''' The numbers jump from 10218 to 10296 and then to 10340; the gap has no members, so
            ''' nothing in this enum falls between those values.
            ''' </summary>
            usp_GetQuote_Search = 10218
            usp_System_GetDBScheduleJobTable = 10296
            usp_System_GetDBSchedule = 10340
            usp_System_GetEventStatus = 10341
            usp_ProcessAddress_DeleteOrphans = 10403
            usp_Admin_ProcessDatabaseBackup = 10409
            usp_GetDimensionType = 10479
            usp_SaveDimensionType = 10480
            usp_DeleteDimensionType = 10481
            usp_GetJobOption = 10508
            usp_SaveJobOption = 10509
            usp_DeleteJobOption = 10510
            usp_GetActionFilter = 10595
            usp_ProcessJob_Copy = 10720
            usp_System_ProcessDBSchedule_Immediate = 10855
            usp_System_GetRemoteServer = 10878
            usp_System_GetRemoteServerType = 10879
            usp_System_DeleteRemoteServer = 10880
            usp_System_SaveRemoteServer = 10881
            usp_System_ProcessDBScheduleJob_Reset = 12371
            usp_DeleteSupplier = 12421
            usp_GetSupplier = 12422
            usp_SaveSupplier = 12423
            usp_DeleteProduct = 12429
            usp_DeleteProductType = 12430
            usp_GetProduct = 12431
            usp_GetProductType = 12432
            usp_SaveProduct = 12433
            usp_SaveProductType = 12434
            usp_DeleteEndClient = 12435
            usp_GetEndClient = 12436
            usp_SaveEndClient = 12437
            usp_DeleteProductSelectionItem = 12438
            usp_GetProductSelectionItem = 12439
            usp_SaveProductSelectionItem = 12440
            usp_ProcessProductSelection_Copy = 12442
            usp_DeleteStockTake = 12446
            usp_GetMovement = 12447
            usp_GetStockTake = 12448
            usp_GetStocktakeItem = 12449
            usp_GetStocktakeItem_Totals = 12450
            usp_GetStocktakeType = 12451
            usp_ProcessMovement_StockAdd = 12452
            usp_ProcessMovement_StockCorrection = 12453
            usp_ProcessMovement_StockMove = 12454
            usp_ProcessMovement_StockScrap = 12455
            usp_ProcessStockTake_Confirm = 12456
            usp_SaveMovement = 12457
            usp_SaveStockTake = 12458
            usp_SaveStocktakeItem = 12459
            usp_GetMovement_CurrentStock = 12460
            usp_GetMovementType = 12461
            usp_GetMovement_CurrentTotalStock = 12462
            usp_ProcessMovement_CalcIsCurrent = 12463
            usp_ProcessMovement_PopulateCurrentStock = 12464
            usp_DeleteJobProduct = 12465
            usp_GetJobProduct = 12466
            usp_GetSupplierType = 12467
            usp_SaveJobProduct = 12468
            usp_SaveSupplierType = 12469
            usp_DeleteSupplierType = 12470
            usp_DeleteProductionList = 12471
            usp_DeleteProductionListItem = 12472
            usp_GetProductionList = 12473
            usp_GetProductionListItem = 12474
            usp_ProcessProductionList_Confirm = 12475
            usp_SaveProductionListItem = 12477
            ''' <summary>
            ''' The purchase order block uses every number from 12541 to 12560 except 12546, so a
            ''' number inside that block with no member is a gap, not a hidden member.
            ''' </summary>
            usp_GetPurchaseOrderLine_List = 12541
            usp_GetPurchaseOrder_List = 12542
            usp_GetPurchaseOrderLine_Search = 12543
            usp_GetPurchaseOrderLine = 12544
            usp_GetPurchaseOrderCreditLine = 12545
            usp_GetPurchaseOrder = 12547
            usp_SavePurchaseOrderLine = 12548
            usp_SavePurchaseOrderCreditLine = 12549
            usp_SavePurchaseOrder = 12550
            usp_ProcessPurchaseOrderLine_CalcTotals = 12551
            usp_ProcessPurchaseOrder_Sent = 12552
            usp_ProcessPurchaseOrder_ReOpen = 12553
            usp_ProcessPurchaseOrder_Pending = 12554
            usp_ProcessPurchaseOrder_Confirm = 12555
            usp_ProcessPurchaseOrder_Cancel = 12556
            usp_ProcessPurchaseOrder_CalcTotals = 12557
            usp_ProcessMovement_PurchaseStockDelivery = 12558
            usp_DeletePurchaseOrderLine = 12559
            usp_DeletePurchaseOrderCreditLine = 12560
            usp_GetOrderStatus = 12562
            usp_GetDeliveryStatus = 12563
            usp_GetSupplierProduct = 12572
            usp_SaveSupplierProduct = 12573
            usp_DeleteSupplierProduct = 12574
            usp_GetJobProduct_Total = 12578
            usp_DeleteJobProductItem = 12579
            usp_GetJobProductItem = 12580
            usp_SaveJobProductItem = 12581
            usp_GetMovement_CurrentStockReq = 12583
            usp_DeleteProductOption = 12584
            usp_GetProductOption = 12585
            usp_SaveProductOption = 12586
            usp_GetStockAllocation = 12587
            usp_GetJob_ByPurchaseOrder = 12588
            usp_GetPurchaseOrderLine_Analysis = 12594
            usp_ProcessJob_CalcTotals = 12596
            usp_GetPurchaseOrder_ByJob = 12598
            usp_ProcessProductionList_Generate = 12605
            usp_DeleteTeamRole = 12606
            usp_GetTeamRole = 12607
            usp_SaveTeamRole = 12608
            usp_DeleteTimesheet = 12609
            usp_GetTimesheet = 12610
            usp_ProcessProductSelection_CreateFromJob = 12611
            usp_SaveTimesheet = 12612
            usp_GetCostType = 12618
            usp_GetJob_Cost = 12619
            usp_GetProductionListType = 12629
            usp_ProcessProductionList_GenerateReturnToStock = 12630
            usp_SaveProductionListItem_ReturnToStock = 12632
            usp_ProcessStockAllocation_StockDelivery = 12673
            usp_ProcessStockAllocation_Correction = 12674
            usp_ProcessStockAllocation_Transfer = 12675
            usp_GetStockAllocation_Available = 12676
            usp_GetJobProduct_Required = 12677
            usp_ProcessStockAllocation_StockRequired = 12678
            usp_GetJobProduct_StockRequiredList = 12679
            usp_ProcessSupplierProduct_BatchPrice = 13226
            usp_GetJob_CostSummary = 13360
            usp_ProcessJob_UnMarkAsComplete = 13361
            usp_System_ProcessConfig_SetIsDeploymentInProgress = 13911
            usp_System_ProcessConfig_ReSetIsDeploymentInProgress = 13912
            usp_GetContactLog_ActionCount = 13974
            usp_Permissions_ProcessConfig_ClearSecurityRefresh = 14414
            usp_Permissions_ProcessRevokeAndGrant = 14530
            usp_System_ProcessErrorLog_Retry = 14831
            usp_GetCommType_ByPurchaseOrder = 14952
            usp_System_ProcessEventLog_AutoComplete = 14953
            usp_System_GetDBScheduler = 14957
            ''' <summary>
            ''' The seven SimpleList members take the consecutive numbers 15074 to 15080, one for
            ''' each of Client, Contact, Job, Location, Product, Supplier and SupplierProduct.
            ''' </summary>
            usp_GetClient_SimpleList = 15074
            usp_GetContact_SimpleList = 15075
            usp_GetJob_SimpleList = 15076
            usp_GetLocation_SimpleList = 15077
            usp_GetProduct_SimpleList = 15078
            usp_GetSupplier_SimpleList = 15079
            usp_GetSupplierProduct_SimpleList = 15080
            usp_GetQuote_List = 15095
            usp_GetQuote_Editor = 15108
            usp_GetJob_List = 15152
            usp_GetJob_Editor = 15192
            usp_GetSupplier_List = 15207
            usp_GetStockTake_List = 15208
            usp_GetClient_List = 15212
            usp_GetLocation_List = 15214
            usp_GetProduct_List = 15215
            usp_GetQuote_Report = 15216
            usp_GetProductionList_List = 15218
            usp_GetStockAllocation_Available_List = 15222
            usp_GetProductionListItem_ReturnToStock = 15235
            usp_GetPurchaseOrderLine_Delivery = 15236
            usp_GetPurchaseOrderLine_GridList = 15245
            usp_SaveContactLog_Client = 15409
            usp_SaveContactLog_Supplier = 15410
            usp_System_SaveEventLog_Notes = 15509
            usp_System_GetEventLog_List = 15518
            usp_System_ProcessDBSchedule_Cancel = 15547
            usp_GetPurchaseOrderLine_DeliveryList = 15627
            usp_GetCreditType_ByPurchaseOrderCreditLine = 15633
            usp_GetPurchaseOrder_RecipientList = 15661
            usp_System_GetDBScheduler_List = 15717
            usp_GetJobItem_Report = 15816
            usp_GetQuoteItem_Report = 15817
            usp_Permissions_SaveDBUser_Options = 16573
            ''' <summary>
            ''' A shared prefix does not link members: usp_Permissions_GetDBUser_ByUserName (17102)
            ''' and usp_Permissions_GetDBUser_List (17103) are separate values, unrelated to
            ''' usp_Permissions_GetDBUser (10022) except by name.
            ''' </summary>
            usp_Permissions_GetDBUser_ByUserName = 17102
            usp_Permissions_GetDBUser_List = 17103
            usp_Admin_ProcessDropAllFunctions = 17295
            usp_Permissions_GetDBUserRoleSecurity_List = 17436
            usp_Permissions_GetDBUserRoleSecurity_IsFullAccess = 18027
            usp_Permissions_SaveDBUser_IsVerified = 18030
            usp_Permissions_GetDBUser_ForcedLogOut = 18210
            usp_Permissions_GetDBUser_IsNotVerified = 18211
            usp_Permissions_GetDBUser_IsPasswordResetRequired = 18212
            usp_Permissions_GetSQLUser_IsMissing = 18213
            usp_Permissions_ProcessDBUser_CheckPassword = 18214
            usp_Permissions_ProcessDBUser_ForcedLogOutDateTime = 18215
            usp_Permissions_ProcessDBUser_IsTemporaryPassword = 18217
            usp_Permissions_ProcessDBUser_PasswordResetEmailSent = 18218
            usp_Permissions_ProcessDBUser_PasswordResetRequired = 18219
            usp_Permissions_ProcessDBUser_PasswordResetRequiredAll = 18220
            usp_Permissions_ProcessDBUser_SqlLoginAgentPassword = 18221
            usp_Permissions_ProcessDBUser_VerifyCode = 18222
            usp_Permissions_ProcessDBUser_VerifyEmailSentDateTime = 18223
            usp_Permissions_ProcessDBUserRoleSecurity_Refresh = 18224
            usp_Permissions_SaveDBUserPassword = 18225
            usp_Permissions_GetPermissions_Web = 18433
            usp_Permissions_ProcessDBUser_DeleteUnverified = 18434
            usp_Permissions_GetDBUser_IsNotTwoFactorSent = 18506
            usp_System_GetDBProcData = 18510
            usp_Permissions_ProcessDBUser_TwoFactorSentDateTime = 18523
            usp_System_DeleteDBWebCacheExpiry = 18604
            usp_System_GetDBWebCacheExpiry = 18605
            usp_System_SaveDBWebCacheExpiry = 18606
            usp_Permissions_GetUnauthorisedSession = 18700
            usp_Permissions_SaveDBUser_IsNotActive = 18701
            usp_Permissions_ProcessDBUser_Disable = 18728
            usp_System_GetLocalDateTime = 18988
            usp_Permissions_SaveLoginSession = 19288
            usp_Permissions_GetLoginSession = 19325
            usp_System_GetConfig_Deployment = 19718
            usp_GetWebsiteAction = 19782
            usp_ProcessConfig_IsWebsiteActionNotification = 19783
            usp_Permissions_ProcessDBUser_UnlockAccount = 19929
            usp_System_ProcessErrorLog_Overnight = 20103
            usp_System_ProcessEventLog_Overnight = 20104
            usp_System_ProcessLoginSession_Overnight = 20105
            ''' <summary>
            ''' This member holds the highest value in the enum, 20124; a new member placed after it
            ''' keeps the ascending order only if its number is larger.
            ''' </summary>
            usp_System_GetEventLog_DeploymentList = 20124
        End Enum

        ''' <summary>
        ''' Members fall into two groups separated by a blank line, and every name in a group ends
        ''' with the same suffix; blank lines have no meaning to the compiler.
        ''' </summary>
        Public Enum DBScheduleJob

            ExecProcRefreshIndexesSERVER2023SQLEXPRESSBCW = 389
            BackupDatabaseSERVER2023SQLEXPRESSBCW = 393
            ManageBackupsSERVER2023SQLEXPRESSBCW = 472
            SecurityRefreshSERVER2023SQLEXPRESSBCW = 751
            BackupToBlobSERVER2023SQLEXPRESSBCW = 757
            ManageBlobBackupsSERVER2023SQLEXPRESSBCW = 758
            ExecProcErrorLogRetrySERVER2023SQLEXPRESSBCW = 846
            ExecProcDBUserDeleteUnverifiedSERVER2023SQLEXPRESSBCW = 1668
            ExecProcErrorLogOvernightSERVER2023SQLEXPRESSBCW = 1669
            ExecProcEventLogOvernightSERVER2023SQLEXPRESSBCW = 1670
            ExecProcLoginSessionOvernightSERVER2023SQLEXPRESSBCW = 1671
            ExecProcAddressDeleteOrphansSERVER2023SQLEXPRESSBCW = 1672
            ExecProcStockAllocationStockRequiredSERVER2023SQLEXPRESSBCW = 1673

            ExecProcRefreshIndexesBCWTEST = 1711
            ''' <summary>
            ''' This member's value, 752, sits between 1711 and 1714 in the listing; source order
            ''' has no effect because every value is explicit, and no other member in the enum has
            ''' the value 752.
            ''' </summary>
            SecurityRefreshBCWTEST = 752
            ExecProcErrorLogRetryBCWTEST = 1714
            ExecProcDBUserDeleteUnverifiedBCWTEST = 1873
            ExecProcErrorLogOvernightBCWTEST = 1874
            ExecProcEventLogOvernightBCWTEST = 1875
            ExecProcLoginSessionOvernightBCWTEST = 1876
            ExecProcAddressDeleteOrphansBCWTEST = 1877
            ExecProcStockAllocationStockRequiredBCWTEST = 1878

        End Enum

        ''' <summary>
        ''' Names here match the stems of DBScheduleJob names, but the numbers differ:
        ''' SecurityRefresh is 596 here, while SecurityRefreshBCWTEST is 752 there, so casting one
        ''' enum to the other keeps the number and loses the meaning.
        ''' </summary>
        Public Enum DBScheduleJobDef
            BackupToBlob = 2
            ExecProcDBUserDeleteUnverified = 277
            ExecProcLoginSessionOvernight = 278
            ExecProcErrorLogRetry = 279
            ExecProcEventLogOvernight = 280
            ''' <summary>
            ''' Its value, 281, equals DBSecurityGroup.Admin, and ExecProcRefreshIndexes at 282
            ''' equals DBSecurityGroup.System; once converted to Integer these pairs compare equal
            ''' even though they belong to unrelated enums.
            ''' </summary>
            ExecProcErrorLogOvernight = 281
            ExecProcRefreshIndexes = 282
            ExecProcAddressDeleteOrphans = 286

            BackupDatabaseBELLESERVERBCWBCW = 494
            ManageBackupsBELLESERVERBCWBCW = 511
            ManageBlobBackupsBELLESERVERBCWBCW = 518

            ExecProcStockAllocationStockRequired = 582
            SecurityRefresh = 596
        End Enum

        ''' <summary>
        ''' Four member names echo strings in the SecurityGroup module, but the two are separate
        ''' declarations: the enum holds numbers, not text, and editing one does not change the
        ''' other.
        ''' </summary>
        Public Enum DBSecurityGroup
            Admin = 281
            System = 282
            UniversalFullAccess = 283
            UniversalReadOnly = 284

        End Enum

        ''' <summary>
        ''' Admin and System are 1 and 2 here but 281 and 282 in DBSecurityGroup, so an unqualified
        ''' Admin or System is ambiguous when both enums are in scope; always qualify with the enum
        ''' name.
        ''' </summary>
        Public Enum DBUserRole
            Admin = 1
            System = 2
        End Enum

        ''' <summary>
        ''' DeliveryStatus and OrderStatus share names with different numbers: Delivered is 2 here
        ''' and 6 there, and Pending is 3 here and 11 there. CType keeps the number, not the name,
        ''' so DeliveryStatus.Delivered becomes OrderStatus 2, which names no member.
        ''' </summary>
        Public Enum DeliveryStatus
            Undelivered = 1
            Delivered = 2
            Pending = 3
            PartiallyDelivered = 4
            OverDelivered = 5
        End Enum

        ''' <summary>
        ''' No member has the value 3, so the values run 1, 2 and then 4 to 23; CType(3, ErrorType)
        ''' gives an unnamed value whose ToString is "3".
        ''' </summary>
        Public Enum ErrorType
            SQLException = 1
            SQLPerformance = 2
            WindowsException = 4
            WebException = 5
            WebLogin = 6
            WindowsLogin = 7
            JobException = 8
            SQLValidation = 9
            LoginValidation = 10
            WindowsHandledException = 11
            SQLRetrySuccess = 12
            DALException = 13
            DALValidation = 14
            SQLTimeout = 15
            CustomMethodDataError = 16
            CustomMethodUnhandledError = 17
            CustomMethodCacheItemError = 18
            ScreenUnhandledError = 19
            ScreenCacheItemError = 20
            ScreenDataError = 21
            ScreenProcResultError = 22
            CustomMethodProcResultError = 23
        End Enum

        ''' <summary>
        ''' The two negative members lie below every other value, so a test such as status &lt; 0
        ''' isolates them; 0 is unused, so an unassigned EventStatus matches no member.
        ''' </summary>
        Public Enum EventStatus
            AllPending = -2
            AllNotCompleted = -1
            InProgress = 1
            Completed = 2
            AbortedWithCriticalError = 3
            Cancelled = 4
            Missing = 5
            Queued = 6
            CompletedWithWarnings = 7
            CompletedWithErrors = 8
        End Enum

        ''' <summary>
        ''' Values run 1 to 4 without gaps, and none is 0.
        ''' </summary>
        Public Enum EventType
            Schedule = 1
            Immediate = 2
            Local = 3
            Flagged = 4
        End Enum

        ''' <summary>
        ''' AllOpen is -1 and NotStarted is 1, not 0, so an unassigned JobStatus holds 0 and is
        ''' neither of them; the positive values run 1 to 6 without gaps.
        ''' </summary>
        Public Enum JobStatus
            AllOpen = -1
            NotStarted = 1
            InProgress = 2
            Complete = 3
            Cancelled = 4
            PartsPicked = 5
            NextJobBatch = 6
        End Enum

        ''' <summary>
        ''' There is one member with value 1; any other number converted to Location has no name.
        ''' </summary>
        Public Enum Location
            ZALRONORDepot = 1

        End Enum

        ''' <summary>
        ''' Values are sparse: 1, 2, 6, 12 and 15 to 17 have no member, so those numbers cannot be
        ''' shown by name and Enum.IsDefined returns False for them.
        ''' </summary>
        Public Enum MovementType
            StocktakeCount = 3
            StocktakeCorrection = 4
            StockCorrection = 5
            StockMoveIn = 7
            StockMoveOut = 8
            StockScrap = 9
            ProductionList = 10
            StockDelivery = 11
            StockAdded = 13
            FaultyStockDelivery = 14
            PurchaseStockReturn = 18

        End Enum

        ''' <summary>
        ''' Names recur across enums with other numbers: SecurityRefresh is 45 here and 596 in
        ''' DBScheduleJobDef, and BackupToBlob is 46 here and 2 there, so each use must be
        ''' qualified.
        ''' </summary>
        Public Enum OperationSubType
            BACPACBackup = 18
            BACPACRestore = 19
            SynchroniseAllData = 21

            Custom = 27
            BackupDatabase = 30
            DataDeploySchedule = 31
            ManageBackups = 33
            ExecuteGenericProcedure = 36
            BCPCopy = 37
            FileImport = 39
            AccessImport = 40
            ExcelImport = 41
            ErrorLogSummary = 42
            FileChecker = 43
            SecurityRefresh = 45
            BackupToBlob = 46
            BlobToBackup = 47
            BAKRestore = 48
            ManageBlobBackups = 49
            SchemaDeployPreview = 50
            DataDeployPreview = 51
            FileRef_DeleteOrphans = 52
            WebsiteActionNotification = 53
            ExecProc = 54
        End Enum

        ''' <summary>
        ''' 4 is skipped: Deployment is 3 and Application is 5.
        ''' </summary>
        Public Enum OperationType
            StoredProc = 1
            Custom = 2
            Deployment = 3
            Application = 5
        End Enum

        ''' <summary>
        ''' The negative members sit below Open at 1, and the positive values skip 2, 3 and 9, so a
        ''' range test on the numbers must allow for those gaps.
        ''' </summary>
        Public Enum OrderStatus
            AllNotComplete = -2
            AllExceptCancelled = -1
            Open = 1
            Confirmed = 4
            PartiallyDelivered = 5
            Delivered = 6
            OverDelivered = 7
            Cancelled = 8
            Complete = 10
            Pending = 11
            Sent = 12
        End Enum

        ''' <summary>
        ''' The possible types of Procedures used in the Data Access Layer.
        ''' </summary>
        Public Enum ProcType
            ''' <summary>
            ''' Get is a Visual Basic keyword, so this member must be escaped with brackets; [SAVE]
            ''' is bracketed too, which brackets allow on any identifier, and because identifiers
            ''' ignore case, ProcType.[GET] and ProcType.Get are the same member.
            ''' </summary>
            [GET] = 1
            [SAVE] = 2
            PROCESS = 3
            DELETE = 4
        End Enum

        ''' <summary>
        ''' There is one member with value 3; 1 and 2 have no name here.
        ''' </summary>
        Public Enum ProductType
            ProductSelection = 3
        End Enum

        Public Enum ProductionListStatus
            Open = 1
            Confirmed = 2
        End Enum

        ''' <summary>
        ''' ToString on Authenticator_App returns the text with its underscore, exactly as declared.
        ''' </summary>
        Public Enum TwoFactorType
            Email = 1
            Authenticator_App = 2
        End Enum

        ''' <summary>
        ''' ReturntoStock keeps a lower-case t; code may write it in any case because Visual Basic
        ''' ignores case in identifiers, but ToString returns the spelling declared here.
        ''' </summary>
        Public Enum ProductionListType
            PickToProduction = 1
            ReturntoStock = 2
        End Enum

        ''' <summary>
        ''' Open is -1 while New is 1 and 0 is unused, so an unassigned QuoteStatus is neither Open
        ''' nor New.
        ''' </summary>
        Public Enum QuoteStatus
            Open = -1
            [New] = 1
            Sent = 2
            Accepted = 3
            Rejected = 4
            Cancelled = 5
        End Enum

        ''' <summary>
        ''' The number of a RemoteServer member says nothing about its RemoteServerType: MainEmail
        ''' is 1 here while Email is 3 in RemoteServerType.
        ''' </summary>
        Public Enum RemoteServer
            MainEmail = 1
            BackupBlobStorage = 2
        End Enum

        Public Enum RemoteServerType
            FTP = 1
            Blob = 2
            Email = 3
        End Enum

        ''' <summary>
        ''' Values run from 1 to 9 without gaps, so a range test from 1 to 9 matches exactly the
        ''' named members.
        ''' </summary>
        Public Enum StockAllocationType
            StockOrder = 1
            StockDelivery = 2
            StockReconciliation = 3
            StockCorrection = 4
            NonDelivery = 5
            Production = 6
            StockTransfer = 7
            BOMCorrection = 8
            BOMStockCorrection = 9
        End Enum

        ''' <summary>
        ''' [Partial] is bracketed because Partial is a Visual Basic keyword.
        ''' </summary>
        Public Enum StockTakeType
            Full = 1
            [Partial] = 2
        End Enum

        Public Enum TrafficLight
            Green = 1
            Amber = 2
            Red = 3
            Blue = 4
            Yellow = 5
            White = 6
            Grey = 7
            DarkGrey = 8
            ''' <summary>
            ''' [Purple] is bracketed even though Purple is not a keyword; brackets are allowed on
            ''' any identifier and change nothing.
            ''' </summary>
            [Purple] = 9
            Brown = 10
            Black = 11
            GreyedOut = 12
            Cyan = 13
            LightPurple = 14
            DarkBlue = 15
        End Enum

        ''' <summary>
        ''' Zero is a member name with the value 2, not 0, so an unassigned VATType holds 0, which
        ''' is not VATType.Zero.
        ''' </summary>
        Public Enum VATType
            Standard = 1
            Zero = 2
        End Enum

    End Module
End Namespace
