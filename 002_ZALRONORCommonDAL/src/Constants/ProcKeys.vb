Imports ProcID = ZALRONOR.Common.DAL.Constants.Enums.DBProcData

' Some silos look up their query timeout, cache expiry and row cap under names of their own
' rather than through DBProcData. Each enum below gives those names, and each value is the
' DBProcData id of the procedure the silo calls.

''' <summary>ActionFilter's procedure ids.</summary>
Public Enum SystemProcedure
    usp_GetActionFilter = ProcID.usp_GetActionFilter
End Enum

''' <summary>CabType's procedure ids: read, save and delete.</summary>
Public Enum EntityPermission
    CabType_Read = ProcID.usp_GetCabType
    CabType_ReadWrite = ProcID.usp_SaveCabType
    CabType_Delete = ProcID.usp_DeleteCabType
End Enum

''' <summary>DBScheduleJob's and DBScheduleJob_Reset's procedure ids.</summary>
Public Enum CacheType
    DBSCHEDULEJOB = ProcID.usp_System_GetDBScheduleJob
    DBSCHEDULEJOB_RESET = ProcID.usp_System_ProcessDBScheduleJob_Reset
End Enum

''' <summary>DropAllFunctions' and EndClient's procedure ids.</summary>
Public Enum QueryCodeTimeOuts
    Admin_ProcessDropAllFunctions = ProcID.usp_Admin_ProcessDropAllFunctions
    EndClient_Get = ProcID.usp_GetEndClient
    EndClient_Save = ProcID.usp_SaveEndClient
    EndClient_Delete = ProcID.usp_DeleteEndClient
End Enum

''' <summary>ErrorLog's query timeout ids: the read and the save.</summary>
Public Enum TimeoutKey
    System = ProcID.usp_System_GetErrorLog
    SystemSave = ProcID.usp_System_SaveErrorLog
End Enum

''' <summary>ErrorLog's cache expiry id.</summary>
Public Enum ExpiryKey
    System = ProcID.usp_System_GetErrorLog
End Enum

''' <summary>ErrorLog's row cap id.</summary>
Public Enum MaxRowKey
    System = ProcID.usp_System_GetErrorLog
End Enum

''' <summary>JobProduct's procedure ids.</summary>
Public Enum CoreAction
    GETJOBPRODUCT = ProcID.usp_GetJobProduct
    SAVEJOBPRODUCT = ProcID.usp_SaveJobProduct
    DELETEJOBPRODUCT = ProcID.usp_DeleteJobProduct
End Enum

''' <summary>Job_Cost's procedure id.</summary>
Public Enum QueryTypeEnum
    GetJob_Cost = ProcID.usp_GetJob_Cost
End Enum

''' <summary>Product_List's procedure id.</summary>
Public Enum DataLayerMethod
    Product_ListGet_ = ProcID.usp_GetProduct_List
End Enum

''' <summary>ProductionListItem's procedure ids.</summary>
Public Enum ProcTimeout
    usp_GetProductionListItem = ProcID.usp_GetProductionListItem
    usp_SaveProductionListItem = ProcID.usp_SaveProductionListItem
    usp_DeleteProductionListItem = ProcID.usp_DeleteProductionListItem
End Enum

''' <summary>PurchaseOrderLine's procedure ids.</summary>
Public Enum APSVAPI
    PurchaseOrderLine = ProcID.usp_GetPurchaseOrderLine
    SavePurchaseOrderLine = ProcID.usp_SavePurchaseOrderLine
    DeletePurchaseOrderLine = ProcID.usp_DeletePurchaseOrderLine
End Enum

''' <summary>PurchaseOrderLine_CalcTotals' procedure id.</summary>
Public Enum TimeoutQueryType
    PurchaseOrder_Queue = ProcID.usp_ProcessPurchaseOrderLine_CalcTotals
End Enum

''' <summary>The SQL role procedures' and ServerEdition's procedure ids.</summary>
Public Enum ProcedureKey
    Permissions_ProcessSQLRoleAll = ProcID.usp_Permissions_ProcessSQLRoleAll
    Permissions_ProcessSQLRoleMember_AddAll = ProcID.usp_Permissions_ProcessSQLRoleMember_AddAll
    Permissions_ProcessSQLRoleMember_DropAll = ProcID.usp_Permissions_ProcessSQLRoleMember_DropAll
    System_GetServerEdition = ProcID.usp_System_GetServerEdition
End Enum

Namespace Constants
    ''' <summary>Movement_CurrentTotalStock's and Movement_PopulateCurrentStock's procedure ids.</summary>
    Public Enum ProcId
        usp_GetMovement_CurrentTotalStock = Enums.DBProcData.usp_GetMovement_CurrentTotalStock
        usp_ProcessMovement_PopulateCurrentStock = Enums.DBProcData.usp_ProcessMovement_PopulateCurrentStock
    End Enum
End Namespace

Namespace Global.ZALRONOR.Common.Enumerations
    ''' <summary>DBSchedule's and DBScheduler_List's procedure ids.</summary>
    Public Enum DatabaseIDs
        DBSchedule = ZALRONOR.Common.DAL.Constants.Enums.DBProcData.usp_System_GetDBSchedule
        DBScheduler_List = ZALRONOR.Common.DAL.Constants.Enums.DBProcData.usp_System_GetDBScheduler_List
    End Enum
End Namespace
