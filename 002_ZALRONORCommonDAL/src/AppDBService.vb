Imports System.Data.SqlClient
Imports System.Text
Imports ZALRONOR.Common.DAL.Framework

Partial Public Class AppDBService

    ' migration of deployment to stored procedure 
    Private _dbProcDataData As DataTable

    ' MULTIGEN Variables for Connections.
    ' DBConnection, InfoMessage, APPNAMESPACE, IsAzure and PerformanceLogThreshold are declared once,
    ' in AppDBService.Connection.vb, where the constructors and OpenConn set them.

#Region "Actions"

    ''' <summary>
    ''' Every handler field comes with a Boolean of the same stem ending in _IsInstantiated. On a
    ''' new instance the flag starts False and the handler starts Nothing. Add, rename and remove
    ''' the flag and its handler together so they do not drift apart. Because this is a Partial
    ''' class, these names can be seen in every part of it. Declaring the same name in another part
    ''' will not compile.
    ''' </summary>
    Private _actionFilter_IsInstantiated As Boolean
    ''' <summary>
    ''' The field stem matches the silo name, so _actionFilter holds Silos.ActionFilter.API. Keep
    ''' that match when adding a handler so the pair can be found from the silo name alone.
    ''' </summary>
    Private _actionFilter As Silos.ActionFilter.API
    ''' <summary>
    ''' ActionPriority has no variants, so the Actions region holds exactly two pairs, ActionFilter
    ''' and ActionPriority, which is four fields. Assigning the handler does not change the flag,
    ''' and setting the flag does not create a handler, because the two are plain separate fields.
    ''' </summary>
    Private _actionPriority_IsInstantiated As Boolean
    Private _actionPriority As Silos.ActionPriority.API

#End Region


#Region "Address"

    Private _address_IsInstantiated As Boolean
    Private _address As Silos.Address.API

    ''' <summary>
    ''' Each operation variant of a silo gets its own pair, separate from the base silo's pair.
    ''' Address_DeleteOrphans therefore has a flag and handler of its own, apart from _address.
    ''' Setting one pair says nothing about the other.
    ''' </summary>
    Private _address_DeleteOrphans_IsInstantiated As Boolean
    ''' <summary>
    ''' The handler type is Silos.Address_DeleteOrphans.API, a sibling of Silos.Address rather than
    ''' something nested inside it. A variant's type therefore has its own path under Silos, and
    ''' that path repeats the field stem with its underscore.
    ''' </summary>
    Private _address_DeleteOrphans As Silos.Address_DeleteOrphans.API

    ''' <summary>
    ''' A #Region only folds code in the editor and has no effect on compilation. BuildType sits
    ''' under Address, and Communication appears twice, so look handlers up by field name rather
    ''' than by region.
    ''' </summary>
    Private _buildType_IsInstantiated As Boolean
    Private _buildType As Silos.BuildType.API

#End Region


#Region "CabType"

    ''' <summary>
    ''' CabType is the only pair in its region, so a CabType variant would go here as _cabType_Name
    ''' with a matching _IsInstantiated flag.
    ''' </summary>
    Private _cabType_IsInstantiated As Boolean
    Private _cabType As Silos.CabType.API

#End Region


#Region "Client"

    ''' <summary>
    ''' The Client region holds four pairs: the base, List, SimpleList and ClientType. A variant is
    ''' marked by an underscore after the stem, as in _client_List.
    ''' </summary>
    Private _client_IsInstantiated As Boolean
    Private _client As Silos.Client.API

    Private _client_List_IsInstantiated As Boolean
    Private _client_List As Silos.Client_List.API

    Private _client_SimpleList_IsInstantiated As Boolean
    Private _client_SimpleList As Silos.Client_SimpleList.API

    ''' <summary>
    ''' _clientType begins with the same letters as _client, but its stem is ClientType with no
    ''' underscore. That makes it a silo of its own and not a variant of Client, and the same
    ''' reading holds for every stem in this class.
    ''' </summary>
    Private _clientType_IsInstantiated As Boolean
    Private _clientType As Silos.ClientType.API

#End Region


#Region "Communication"
#Region "CommType"
    ''' <summary>
    ''' The Silos.CommType_ByPurchaseOrder.API type is written out in full, like every handler type
    ''' here. Keep the Silos. prefix on new ones so the name binds to the silo and not to a
    ''' like-named type in an imported namespace.
    ''' </summary>
    Private _commType_ByPurchaseOrder_IsInstantiated As Boolean
    ''' <summary>
    ''' CommType appears here only through its ByPurchaseOrder variant. No base _commType pair is
    ''' declared, and the variant pair stands by itself.
    ''' </summary>
    Private _commType_ByPurchaseOrder As Silos.CommType_ByPurchaseOrder.API

#End Region
#End Region


#Region "Config"

    ''' <summary>
    ''' The Config region holds eight pairs: the base, ClearSecurityRefresh, Deployment,
    ''' IsWebsiteActionNotification, ReSetIsDeploymentInProgress, SetIsDeploymentInProgress,
    ''' UpdateScript and SMSAlertRecipientList.
    ''' </summary>
    Private _config_IsInstantiated As Boolean
    Private _config As Silos.Config.API

    ''' <summary>
    ''' _config_ClearSecurityRefresh shares no field with _dBUserRoleSecurity_Refresh in the
    ''' DBUserRole region. The word Refresh in both names does not connect their state.
    ''' </summary>
    Private _config_ClearSecurityRefresh_IsInstantiated As Boolean
    Private _config_ClearSecurityRefresh As Silos.Config_ClearSecurityRefresh.API

    ''' <summary>
    ''' _config_Deployment holds a handler, not data. The DataTable _dbProcDataData at the top of
    ''' this part is the only field declared here outside the flag and handler pattern.
    ''' </summary>
    Private _config_Deployment_IsInstantiated As Boolean
    Private _config_Deployment As Silos.Config_Deployment.API

    Private _config_IsWebsiteActionNotification_IsInstantiated As Boolean
    Private _config_IsWebsiteActionNotification As Silos.Config_IsWebsiteActionNotification.API

    ''' <summary>
    ''' Set and ReSet of the same setting are two separate pairs. Adding one does not give the
    ''' other.
    ''' </summary>
    Private _config_ReSetIsDeploymentInProgress_IsInstantiated As Boolean
    Private _config_ReSetIsDeploymentInProgress As Silos.Config_ReSetIsDeploymentInProgress.API

    ''' <summary>
    ''' The Set and ReSet stems differ by the letters Re and not only by letter case, so both pairs
    ''' compile in the same class.
    ''' </summary>
    Private _config_SetIsDeploymentInProgress_IsInstantiated As Boolean
    Private _config_SetIsDeploymentInProgress As Silos.Config_SetIsDeploymentInProgress.API

    Private _config_UpdateScript_IsInstantiated As Boolean
    Private _config_UpdateScript As Silos.Config_UpdateScript.API
    ''' <summary>
    ''' Config_SMSAlertRecipientList follows UpdateScript directly. Order inside a region has no
    ''' effect on how the fields compile or start out, so moving the pair changes only how the
    ''' listing reads.
    ''' </summary>
    Private _config_SMSAlertRecipientList_IsInstantiated As Boolean
    Private _config_SMSAlertRecipientList As Silos.Config_SMSAlertRecipientList.API
#End Region


#Region "Contact"

    ''' <summary>
    ''' The Contact region holds two pairs, the base and SimpleList. SimpleList variants also exist
    ''' for Client, DBUser, Job, Location, Product, Supplier and SupplierProduct, and each of those
    ''' is its own pair.
    ''' </summary>
    Private _contact_IsInstantiated As Boolean
    Private _contact As Silos.Contact.API

    Private _contact_SimpleList_IsInstantiated As Boolean
    Private _contact_SimpleList As Silos.Contact_SimpleList.API

#End Region


#Region "Communication"

#Region "ContactLog"

    ''' <summary>
    ''' ContactLog has five pairs: the base, ActionCount, ActionList, Client and Supplier. That
    ''' makes ten fields in this inner region.
    ''' </summary>
    Private _contactLog_IsInstantiated As Boolean
    Private _contactLog As Silos.ContactLog.API

    ''' <summary>
    ''' ActionCount and ActionList of ContactLog are two pairs with two different handler types.
    ''' Filling one leaves the other's flag False.
    ''' </summary>
    Private _contactLog_ActionCount_IsInstantiated As Boolean
    Private _contactLog_ActionCount As Silos.ContactLog_ActionCount.API

    Private _contactLog_ActionList_IsInstantiated As Boolean
    Private _contactLog_ActionList As Silos.ContactLog_ActionList.API

    ''' <summary>
    ''' _contactLog_Client is a ContactLog variant and stays separate from the _client pair in the
    ''' Client region, even though its type name ends in Client.
    ''' </summary>
    Private _contactLog_Client_IsInstantiated As Boolean
    Private _contactLog_Client As Silos.ContactLog_Client.API

    ''' <summary>
    ''' _contactLog_Supplier likewise stays apart from _supplier in the Supplier region. Each
    ''' ContactLog variant's type lives under its own Silos path.
    ''' </summary>
    Private _contactLog_Supplier_IsInstantiated As Boolean
    Private _contactLog_Supplier As Silos.ContactLog_Supplier.API

#End Region

#End Region

#Region "CostType"

    ''' <summary>
    ''' CostType stands alone in its region, and nothing in its stem ties it to Job_Cost or
    ''' Job_CostSummary in the Job region.
    ''' </summary>
    Private _costType_IsInstantiated As Boolean
    Private _costType As Silos.CostType.API

#End Region


#Region "CreditType"
#Region "CreditType_ByPurchaseOrderCreditLine"
    ''' <summary>
    ''' The CreditType region holds only the ByPurchaseOrderCreditLine variant, with no base
    ''' _creditType pair. It is also separate from _purchaseOrderCreditLine further down.
    ''' </summary>
    Private _creditType_ByPurchaseOrderCreditLine_IsInstantiated As Boolean
    Private _creditType_ByPurchaseOrderCreditLine As Silos.CreditType_ByPurchaseOrderCreditLine.API

#End Region
#End Region


#Region "Database"

    ''' <summary>
    ''' CurrentVersion and DatabaseBackup share the Database region. To find _currentVersion, search
    ''' for the field name rather than for a CurrentVersion region.
    ''' </summary>
    Private _currentVersion_IsInstantiated As Boolean
    Private _currentVersion As Silos.CurrentVersion.API

    ''' <summary>
    ''' DatabaseBackup is a stem of its own, not a variant. No field in this class has a stem of
    ''' just Database.
    ''' </summary>
    Private _databaseBackup_IsInstantiated As Boolean
    Private _databaseBackup As Silos.DatabaseBackup.API

#End Region


#Region "DayOfWeek"

#Region "Systems - DayOfWeek"

    ''' <summary>
    ''' Keep the Silos. prefix. A bare DayOfWeek can bind to System.DayOfWeek, which is an
    ''' enumeration with no API member.
    ''' </summary>
    Private _dayOfWeek_IsInstantiated As Boolean
    Private _dayOfWeek As Silos.DayOfWeek.API

#End Region

#End Region


#Region "DBMenuSection"

    ''' <summary>
    ''' The DB prefix keeps a lower-case d and an upper-case B in every stem here: _dBMenuSection,
    ''' _dBProcData, _dBSchedule, _dBUser and the rest. Follow that spelling for a new DB pair.
    ''' </summary>
    Private _dBMenuSection_IsInstantiated As Boolean
    Private _dBMenuSection As Silos.DBMenuSection.API

#End Region

#Region "DBProcData"
    ''' <summary>
    ''' This pair holds the DBProcData handler. The DataTable field _dbProcDataData is a different
    ''' field, and clearing one leaves the other untouched.
    ''' </summary>
    Private _dBProcData_IsInstantiated As Boolean
    Private _dBProcData As Silos.DBProcData.API

#End Region

#Region "DBSchedule"

    ''' <summary>
    ''' The DBSchedule region holds three pairs: the base, Cancel and Immediate.
    ''' </summary>
    Private _dBSchedule_IsInstantiated As Boolean
    Private _dBSchedule As Silos.DBSchedule.API

    ''' <summary>
    ''' _dBSchedule_Cancel is separate from _job_Cancel, _purchaseOrder_Cancel and _quote_Cancel.
    ''' That makes four Cancel pairs in this class, each with its own type.
    ''' </summary>
    Private _dBSchedule_Cancel_IsInstantiated As Boolean
    Private _dBSchedule_Cancel As Silos.DBSchedule_Cancel.API

    Private _dBSchedule_Immediate_IsInstantiated As Boolean
    Private _dBSchedule_Immediate As Silos.DBSchedule_Immediate.API

#End Region

#Region "DBScheduleJob"

    ''' <summary>
    ''' DBScheduleJob is a stem distinct from DBSchedule because no underscore comes after Schedule.
    ''' Its three pairs are the base, Reset and TaskList.
    ''' </summary>
    Private _dBScheduleJob_IsInstantiated As Boolean
    Private _dBScheduleJob As Silos.DBScheduleJob.API
    Private _dBScheduleJob_Reset_IsInstantiated As Boolean
    Private _dBScheduleJob_Reset As Silos.DBScheduleJob_Reset.API
    Private _dBScheduleJob_TaskList_IsInstantiated As Boolean
    Private _dBScheduleJob_TaskList As Silos.DBScheduleJob_TaskList.API

#End Region

#Region "DBScheduleJobTable"

    ''' <summary>
    ''' DBScheduleJobTable is again a stem of its own, not a variant of DBScheduleJob, so it has its
    ''' own region.
    ''' </summary>
    Private _dBScheduleJobTable_IsInstantiated As Boolean
    Private _dBScheduleJobTable As Silos.DBScheduleJobTable.API

#End Region

#Region "DBScheduler"
    ''' <summary>
    ''' _dBScheduler differs from _dBSchedule by one letter and is a separate silo with its own
    ''' region. It holds two pairs, the base and List.
    ''' </summary>
    Private _dBScheduler_IsInstantiated As Boolean
    Private _dBScheduler As Silos.DBScheduler.API
    Private _dBScheduler_List_IsInstantiated As Boolean
    Private _dBScheduler_List As Silos.DBScheduler_List.API

#End Region


#Region "DBSecurityGroup"

    ''' <summary>
    ''' DBSecurityGroup stands alone. It shares nothing with the DBUserRoleSecurity pairs.
    ''' </summary>
    Private _dBSecurityGroup_IsInstantiated As Boolean
    Private _dBSecurityGroup As Silos.DBSecurityGroup.API

#End Region


#Region "DBUser"

    ''' <summary>
    ''' Every user-related action below has its own pair, so a new action means a new flag plus
    ''' handler rather than reusing _dBUser. The list is kept in alphabetical order by field name so
    ''' that duplicates stand out.
    ''' </summary>
    Private _dBUser_IsInstantiated As Boolean
    Private _dBUser As Silos.DBUser.API

    ''' <summary>
    ''' The DBUser region holds 29 pairs, which is 58 fields, counting the base pair and the 28
    ''' variants from ByUserName to VerifyEmailSentDateTime.
    ''' </summary>
    Private _dBUser_ByUserName_IsInstantiated As Boolean
    Private _dBUser_ByUserName As Silos.DBUser_ByUserName.API

    Private _dBUser_CheckPassword_IsInstantiated As Boolean
    Private _dBUser_CheckPassword As Silos.DBUser_CheckPassword.API

    ''' <summary>
    ''' DeleteIsNotVerified and DeleteUnverified are two separate pairs with two different handler
    ''' types, Silos.DBUser_DeleteIsNotVerified.API and Silos.DBUser_DeleteUnverified.API. Changing
    ''' one leaves the other as it was.
    ''' </summary>
    Private _dBUser_DeleteIsNotVerified_IsInstantiated As Boolean
    Private _dBUser_DeleteIsNotVerified As Silos.DBUser_DeleteIsNotVerified.API
    Private _dBUser_DeleteUnverified_IsInstantiated As Boolean
    Private _dBUser_DeleteUnverified As Silos.DBUser_DeleteUnverified.API

    Private _dBUser_Disable_IsInstantiated As Boolean
    Private _dBUser_Disable As Silos.DBUser_Disable.API

    ''' <summary>
    ''' ForcedLogOut and ForcedLogOutDateTime are separate pairs. Because one stem begins with the
    ''' other, a search on the shorter name also finds the longer one, so check the full name before
    ''' editing.
    ''' </summary>
    Private _dBUser_ForcedLogOut_IsInstantiated As Boolean
    Private _dBUser_ForcedLogOut As Silos.DBUser_ForcedLogOut.API

    Private _dBUser_ForcedLogOutDateTime_IsInstantiated As Boolean
    Private _dBUser_ForcedLogOutDateTime As Silos.DBUser_ForcedLogOutDateTime.API

    Private _dBUser_IsAllPasswordResetEmailPending_IsInstantiated As Boolean
    Private _dBUser_IsAllPasswordResetEmailPending As Silos.DBUser_IsAllPasswordResetEmailPending.API
    Private _dBUser_IsNotActive_IsInstantiated As Boolean
    Private _dBUser_IsNotActive As Silos.DBUser_IsNotActive.API

    Private _dBUser_IsNotTwoFactorSent_IsInstantiated As Boolean
    Private _dBUser_IsNotTwoFactorSent As Silos.DBUser_IsNotTwoFactorSent.API

    ''' <summary>
    ''' IsNotVerified and IsVerified are independent pairs. Setting the flag of one leaves the other
    ''' False until it is set as well.
    ''' </summary>
    Private _dBUser_IsNotVerified_IsInstantiated As Boolean
    Private _dBUser_IsNotVerified As Silos.DBUser_IsNotVerified.API

    ''' <summary>
    ''' IsPasswordResetRequired, PasswordResetRequired and PasswordResetRequiredAll are three pairs.
    ''' The extra Is or All makes each stem distinct.
    ''' </summary>
    Private _dBUser_IsPasswordResetRequired_IsInstantiated As Boolean
    Private _dBUser_IsPasswordResetRequired As Silos.DBUser_IsPasswordResetRequired.API

    Private _dBUser_IsTemporaryPassword_IsInstantiated As Boolean
    Private _dBUser_IsTemporaryPassword As Silos.DBUser_IsTemporaryPassword.API

    ''' <summary>
    ''' IsTwoFactorAuthenticatorEmailPending, IsNotTwoFactorSent and TwoFactorSentDateTime are three
    ''' DBUser pairs. They are also apart from _twoFactorDevice, which is declared under the
    ''' TrafficLight region.
    ''' </summary>
    Private _dBUser_IsTwoFactorAuthenticatorEmailPending_IsInstantiated As Boolean
    Private _dBUser_IsTwoFactorAuthenticatorEmailPending As Silos.DBUser_IsTwoFactorAuthenticatorEmailPending.API
    Private _dBUser_IsVerified_IsInstantiated As Boolean
    Private _dBUser_IsVerified As Silos.DBUser_IsVerified.API

    Private _dBUser_IsVerifyEmailPending_IsInstantiated As Boolean
    Private _dBUser_IsVerifyEmailPending As Silos.DBUser_IsVerifyEmailPending.API
    Private _dBUser_List_IsInstantiated As Boolean
    Private _dBUser_List As Silos.DBUser_List.API

    Private _dBUser_Options_IsInstantiated As Boolean
    Private _dBUser_Options As Silos.DBUser_Options.API

    Private _dBUser_PasswordResetEmailSent_IsInstantiated As Boolean
    Private _dBUser_PasswordResetEmailSent As Silos.DBUser_PasswordResetEmailSent.API

    Private _dBUser_PasswordResetRequired_IsInstantiated As Boolean
    Private _dBUser_PasswordResetRequired As Silos.DBUser_PasswordResetRequired.API

    Private _dBUser_PasswordResetRequiredAll_IsInstantiated As Boolean
    Private _dBUser_PasswordResetRequiredAll As Silos.DBUser_PasswordResetRequiredAll.API

    Private _dBUser_SimpleList_IsInstantiated As Boolean
    Private _dBUser_SimpleList As Silos.DBUser_SimpleList.API
    ''' <summary>
    ''' SqlLoginAgentPassword and SQLServerList spell the prefix differently, and both compile
    ''' because their stems differ beyond case. A new field named _dBUser_SQLLoginAgentPassword
    ''' would clash with this one, because the two names differ only in letter case.
    ''' </summary>
    Private _dBUser_SqlLoginAgentPassword_IsInstantiated As Boolean
    Private _dBUser_SqlLoginAgentPassword As Silos.DBUser_SqlLoginAgentPassword.API

    Private _dBUser_SQLServerList_IsInstantiated As Boolean
    Private _dBUser_SQLServerList As Silos.DBUser_SQLServerList.API
    ''' <summary>
    ''' TwoFactorSentDateTime and VerifyEmailSentDateTime both end in SentDateTime but are separate
    ''' pairs with separate types.
    ''' </summary>
    Private _dBUser_TwoFactorSentDateTime_IsInstantiated As Boolean
    Private _dBUser_TwoFactorSentDateTime As Silos.DBUser_TwoFactorSentDateTime.API

    Private _dBUser_UnlockAccount_IsInstantiated As Boolean
    Private _dBUser_UnlockAccount As Silos.DBUser_UnlockAccount.API

    Private _dBUser_VerifyCode_IsInstantiated As Boolean
    Private _dBUser_VerifyCode As Silos.DBUser_VerifyCode.API

    Private _dBUser_VerifyEmailSentDateTime_IsInstantiated As Boolean
    Private _dBUser_VerifyEmailSentDateTime As Silos.DBUser_VerifyEmailSentDateTime.API

#End Region


#Region "DBUserPassword"

    ''' <summary>
    ''' DBUserPassword has no underscore after DBUser, so it is a silo of its own in its own region.
    ''' It is not one of the DBUser variants above.
    ''' </summary>
    Private _dBUserPassword_IsInstantiated As Boolean
    Private _dBUserPassword As Silos.DBUserPassword.API

#End Region


#Region "DBUserPermission"

    ''' <summary>
    ''' DBUserPermission is likewise its own stem. It is separate from the Permissions,
    ''' Permissions_Web and PermissionType pairs.
    ''' </summary>
    Private _dBUserPermission_IsInstantiated As Boolean
    Private _dBUserPermission As Silos.DBUserPermission.API

#End Region

#Region "DBUserRole"

    ''' <summary>
    ''' DBUserRole is a base pair of its own. DBUserRoleSecurity below starts with the same letters
    ''' but is a further separate stem.
    ''' </summary>
    Private _dBUserRole_IsInstantiated As Boolean
    Private _dBUserRole As Silos.DBUserRole.API

    ''' <summary>
    ''' DBUserRoleSecurity and its _IsFullAccess, _List and _Refresh variants are four independent
    ''' pairs. Nothing in the field layout ties their state together.
    ''' </summary>
    Private _dBUserRoleSecurity_IsInstantiated As Boolean
    Private _dBUserRoleSecurity As Silos.DBUserRoleSecurity.API

    Private _dBUserRoleSecurity_IsFullAccess_IsInstantiated As Boolean
    Private _dBUserRoleSecurity_IsFullAccess As Silos.DBUserRoleSecurity_IsFullAccess.API

    Private _dBUserRoleSecurity_List_IsInstantiated As Boolean
    Private _dBUserRoleSecurity_List As Silos.DBUserRoleSecurity_List.API

    Private _dBUserRoleSecurity_Refresh_IsInstantiated As Boolean
    Private _dBUserRoleSecurity_Refresh As Silos.DBUserRoleSecurity_Refresh.API

#End Region

#Region "DBWebCacheExpiry"
    ''' <summary>
    ''' DBWebCacheExpiry is a single pair, and its region has no blank lines around it. Spacing does
    ''' not affect compilation.
    ''' </summary>
    Private _dBWebCacheExpiry_IsInstantiated As Boolean
    Private _dBWebCacheExpiry As Silos.DBWebCacheExpiry.API
#End Region


#Region "DeliveryStatus"

    ''' <summary>
    ''' DeliveryStatus is separate from the Delivery and DeliveryList variants of PurchaseOrderLine.
    ''' </summary>
    Private _deliveryStatus_IsInstantiated As Boolean
    Private _deliveryStatus As Silos.DeliveryStatus.API

#End Region


#Region "Dimension"
#Region "DimensionType"

    ''' <summary>
    ''' The Dimension region wraps only DimensionType. No base _dimension pair is declared.
    ''' </summary>
    Private _dimensionType_IsInstantiated As Boolean
    Private _dimensionType As Silos.DimensionType.API

#End Region
#End Region


#Region "DropAllFunctions"

    ''' <summary>
    ''' DropAllFunctions is a single pair with no variants.
    ''' </summary>
    Private _dropAllFunctions_IsInstantiated As Boolean
    Private _dropAllFunctions As Silos.DropAllFunctions.API

#End Region


#Region "EndClient"

    ''' <summary>
    ''' EndClient is its own stem, with no underscore after Client, and it shares nothing with the
    ''' Client region.
    ''' </summary>
    Private _endClient_IsInstantiated As Boolean
    Private _endClient As Silos.EndClient.API

#End Region


#Region "ErrorLog"

    ''' <summary>
    ''' The ErrorLog region holds five pairs: the base, Overnight, Retry, SQLTimeoutList and
    ''' SQLTimeoutAlertText.
    ''' </summary>
    Private _errorLog_IsInstantiated As Boolean
    Private _errorLog As Silos.ErrorLog.API

    ''' <summary>
    ''' Four pairs carry Overnight in their names: _errorLog_Overnight, _eventLog_Overnight,
    ''' _loginSession_Overnight and the base _overnight. Each has its own flag and type.
    ''' </summary>
    Private _errorLog_Overnight_IsInstantiated As Boolean
    Private _errorLog_Overnight As Silos.ErrorLog_Overnight.API

    Private _errorLog_Retry_IsInstantiated As Boolean
    Private _errorLog_Retry As Silos.ErrorLog_Retry.API

    Private _errorLog_SQLTimeoutList_IsInstantiated As Boolean
    Private _errorLog_SQLTimeoutList As Silos.ErrorLog_SQLTimeoutList.API
    ''' <summary>
    ''' SQLTimeoutAlertText and SQLTimeoutList share the SQLTimeout prefix but are separate variants
    ''' with separate types.
    ''' </summary>
    Private _errorLog_SQLTimeoutAlertText_IsInstantiated As Boolean
    Private _errorLog_SQLTimeoutAlertText As Silos.ErrorLog_SQLTimeoutAlertText.API
#End Region


#Region "ErrorType"

    ''' <summary>
    ''' ErrorType is separate from ErrorLog.
    ''' </summary>
    Private _errorType_IsInstantiated As Boolean
    Private _errorType As Silos.ErrorType.API

#End Region


#Region "EventLog"

    ''' <summary>
    ''' The EventLog region holds seven pairs: the base, AutoComplete, Complete, DeploymentList,
    ''' List, Notes and Overnight.
    ''' </summary>
    Private _eventLog_IsInstantiated As Boolean
    Private _eventLog As Silos.EventLog.API

    ''' <summary>
    ''' AutoComplete and Complete are two pairs. The longer name ends with the shorter one, so
    ''' searches on Complete find both, and also Job_MarkAsComplete.
    ''' </summary>
    Private _eventLog_AutoComplete_IsInstantiated As Boolean
    Private _eventLog_AutoComplete As Silos.EventLog_AutoComplete.API

    Private _eventLog_Complete_IsInstantiated As Boolean
    Private _eventLog_Complete As Silos.EventLog_Complete.API

    ''' <summary>
    ''' _eventLog_DeploymentList is an EventLog variant and separate from _config_Deployment and the
    ''' two Config DeploymentInProgress pairs.
    ''' </summary>
    Private _eventLog_DeploymentList_IsInstantiated As Boolean
    Private _eventLog_DeploymentList As Silos.EventLog_DeploymentList.API

    Private _eventLog_List_IsInstantiated As Boolean
    Private _eventLog_List As Silos.EventLog_List.API

    Private _eventLog_Notes_IsInstantiated As Boolean
    Private _eventLog_Notes As Silos.EventLog_Notes.API

    Private _eventLog_Overnight_IsInstantiated As Boolean
    Private _eventLog_Overnight As Silos.EventLog_Overnight.API

#End Region


#Region "EventStatus"

    ''' <summary>
    ''' EventStatus is its own stem, apart from the EventLog pairs.
    ''' </summary>
    Private _eventStatus_IsInstantiated As Boolean
    Private _eventStatus As Silos.EventStatus.API

#End Region


#Region "HourOfDay"

    ''' <summary>
    ''' HourOfDay is a single pair. It sits beside DayOfWeek in form only, with no shared field.
    ''' </summary>
    Private _hourOfDay_IsInstantiated As Boolean
    Private _hourOfDay As Silos.HourOfDay.API

#End Region


#Region "Item"

    ''' <summary>
    ''' The Item region holds only ItemType. No base _item pair exists, and JobItem, QuoteItem,
    ''' StocktakeItem and the other Item stems are declared elsewhere.
    ''' </summary>
    Private _itemType_IsInstantiated As Boolean
    Private _itemType As Silos.ItemType.API

#End Region


#Region "Job"

    ''' <summary>
    ''' The Job region holds 13 pairs, 26 fields: the base plus ByPurchaseOrder, CalcTotals, Cancel,
    ''' Copy, Cost, CostSummary, CreateFromQuote, Editor, List, MarkAsComplete, SimpleList and
    ''' UnMarkAsComplete.
    ''' </summary>
    Private _job_IsInstantiated As Boolean
    Private _job As Silos.Job.API

    ''' <summary>
    ''' Job_ByPurchaseOrder and PurchaseOrder_ByJob swap stem and suffix. They are two separate
    ''' pairs in two regions.
    ''' </summary>
    Private _job_ByPurchaseOrder_IsInstantiated As Boolean
    Private _job_ByPurchaseOrder As Silos.Job_ByPurchaseOrder.API

    ''' <summary>
    ''' CalcTotals appears as a variant of Job, PurchaseOrder and PurchaseOrderLine. That makes
    ''' three separate pairs with three separate types.
    ''' </summary>
    Private _job_CalcTotals_IsInstantiated As Boolean
    Private _job_CalcTotals As Silos.Job_CalcTotals.API

    Private _job_Cancel_IsInstantiated As Boolean
    Private _job_Cancel As Silos.Job_Cancel.API

    Private _job_Copy_IsInstantiated As Boolean
    Private _job_Copy As Silos.Job_Copy.API

    Private _job_Cost_IsInstantiated As Boolean
    Private _job_Cost As Silos.Job_Cost.API

    Private _job_CostSummary_IsInstantiated As Boolean
    Private _job_CostSummary As Silos.Job_CostSummary.API

    Private _job_CreateFromQuote_IsInstantiated As Boolean
    Private _job_CreateFromQuote As Silos.Job_CreateFromQuote.API

    Private _job_Editor_IsInstantiated As Boolean
    Private _job_Editor As Silos.Job_Editor.API

    Private _job_List_IsInstantiated As Boolean
    Private _job_List As Silos.Job_List.API

    ''' <summary>
    ''' MarkAsComplete and UnMarkAsComplete are independent pairs. Holding one handler gives no
    ''' access to the other.
    ''' </summary>
    Private _job_MarkAsComplete_IsInstantiated As Boolean
    Private _job_MarkAsComplete As Silos.Job_MarkAsComplete.API

    Private _job_SimpleList_IsInstantiated As Boolean
    Private _job_SimpleList As Silos.Job_SimpleList.API

    Private _job_UnMarkAsComplete_IsInstantiated As Boolean
    Private _job_UnMarkAsComplete As Silos.Job_UnMarkAsComplete.API

#End Region


#Region "JobItem"

    ''' <summary>
    ''' JobItem has no underscore after Job, so it is its own silo and not a variant of Job.
    ''' </summary>
    Private _jobItem_IsInstantiated As Boolean
    Private _jobItem As Silos.JobItem.API

    ''' <summary>
    ''' JobItem_Report and QuoteItem_Report are separate pairs. The same holds for Quote_Report,
    ''' which is a Quote variant.
    ''' </summary>
    Private _jobItem_Report_IsInstantiated As Boolean
    Private _jobItem_Report As Silos.JobItem_Report.API

#End Region


#Region "JobOption"

    ''' <summary>
    ''' JobOption, ProductOption and QuoteOption are three separate stems, each in its own region.
    ''' </summary>
    Private _jobOption_IsInstantiated As Boolean
    Private _jobOption As Silos.JobOption.API

#End Region


#Region "JobProduct"

    ''' <summary>
    ''' The JobProduct region holds four pairs: the base, Required, StockRequiredList and Total.
    ''' </summary>
    Private _jobProduct_IsInstantiated As Boolean
    Private _jobProduct As Silos.JobProduct.API

    Private _jobProduct_Required_IsInstantiated As Boolean
    Private _jobProduct_Required As Silos.JobProduct_Required.API

    ''' <summary>
    ''' StockRequiredList here is separate from StockAllocation_StockRequired further down.
    ''' </summary>
    Private _jobProduct_StockRequiredList_IsInstantiated As Boolean
    Private _jobProduct_StockRequiredList As Silos.JobProduct_StockRequiredList.API

    Private _jobProduct_Total_IsInstantiated As Boolean
    Private _jobProduct_Total As Silos.JobProduct_Total.API

#End Region


#Region "JobProductItem"

    ''' <summary>
    ''' JobProductItem is a stem of its own, not a variant of JobProduct.
    ''' </summary>
    Private _jobProductItem_IsInstantiated As Boolean
    Private _jobProductItem As Silos.JobProductItem.API

#End Region


#Region "JobStatus"

    ''' <summary>
    ''' JobStatus is separate from OrderStatus, QuoteStatus and EventStatus.
    ''' </summary>
    Private _jobStatus_IsInstantiated As Boolean
    Private _jobStatus As Silos.JobStatus.API

#End Region


#Region "LocalDateTime"

    ''' <summary>
    ''' LocalDateTime is separate from SysDate and SysDateTime.
    ''' </summary>
    Private _localDateTime_IsInstantiated As Boolean
    Private _localDateTime As Silos.LocalDateTime.API

#End Region


#Region "Location"

    ''' <summary>
    ''' The Location region holds three pairs: the base, List and SimpleList. StockLocation is a
    ''' separate stem.
    ''' </summary>
    Private _location_IsInstantiated As Boolean
    Private _location As Silos.Location.API

    Private _location_List_IsInstantiated As Boolean
    Private _location_List As Silos.Location_List.API

    Private _location_SimpleList_IsInstantiated As Boolean
    Private _location_SimpleList As Silos.Location_SimpleList.API

#End Region


#Region "LoginSession"

    ''' <summary>
    ''' LoginSession has two pairs, the base and Overnight. It is separate from UnauthorisedSession.
    ''' </summary>
    Private _loginSession_IsInstantiated As Boolean
    Private _loginSession As Silos.LoginSession.API

    Private _loginSession_Overnight_IsInstantiated As Boolean
    Private _loginSession_Overnight As Silos.LoginSession_Overnight.API

#End Region


#Region "Manufacturer"

    ''' <summary>
    ''' Manufacturer is a single pair.
    ''' </summary>
    Private _manufacturer_IsInstantiated As Boolean
    Private _manufacturer As Silos.Manufacturer.API

#End Region


#Region "Movement"

    ''' <summary>
    ''' The Movement variants each have their own pair, and the same holds for the StockAllocation
    ''' and StockTake groups further down. Their fields are separate, so code that needs more than
    ''' one variant deals with each pair on its own.
    ''' </summary>
    Private _movement_IsInstantiated As Boolean
    ''' <summary>
    ''' The Movement region holds 11 pairs: the base, CalcIsCurrent, CurrentStock, CurrentStockReq,
    ''' CurrentTotalStock, PopulateCurrentStock, PurchaseStockDelivery, StockAdd, StockCorrection,
    ''' StockMove and StockScrap.
    ''' </summary>
    Private _movement As Silos.Movement.API

    Private _movement_CalcIsCurrent_IsInstantiated As Boolean
    Private _movement_CalcIsCurrent As Silos.Movement_CalcIsCurrent.API

    ''' <summary>
    ''' CurrentStock, CurrentStockReq, CurrentTotalStock and PopulateCurrentStock all contain
    ''' CurrentStock. Each is still its own pair, so a rename must target the full field name.
    ''' </summary>
    Private _movement_CurrentStock_IsInstantiated As Boolean
    Private _movement_CurrentStock As Silos.Movement_CurrentStock.API

    Private _movement_CurrentStockReq_IsInstantiated As Boolean
    Private _movement_CurrentStockReq As Silos.Movement_CurrentStockReq.API

    Private _movement_CurrentTotalStock_IsInstantiated As Boolean
    Private _movement_CurrentTotalStock As Silos.Movement_CurrentTotalStock.API

    Private _movement_PopulateCurrentStock_IsInstantiated As Boolean
    Private _movement_PopulateCurrentStock As Silos.Movement_PopulateCurrentStock.API

    Private _movement_PurchaseStockDelivery_IsInstantiated As Boolean
    Private _movement_PurchaseStockDelivery As Silos.Movement_PurchaseStockDelivery.API

    Private _movement_StockAdd_IsInstantiated As Boolean
    Private _movement_StockAdd As Silos.Movement_StockAdd.API

    ''' <summary>
    ''' _movement_StockCorrection is separate from _stockAllocation_Correction in the
    ''' StockAllocation region.
    ''' </summary>
    Private _movement_StockCorrection_IsInstantiated As Boolean
    Private _movement_StockCorrection As Silos.Movement_StockCorrection.API

    Private _movement_StockMove_IsInstantiated As Boolean
    Private _movement_StockMove As Silos.Movement_StockMove.API

    Private _movement_StockScrap_IsInstantiated As Boolean
    Private _movement_StockScrap As Silos.Movement_StockScrap.API

#End Region


#Region "MovementType"

    ''' <summary>
    ''' MovementType is its own stem and separate from the Movement variants.
    ''' </summary>
    Private _movementType_IsInstantiated As Boolean
    Private _movementType As Silos.MovementType.API

#End Region


#Region "OrderStatus"
    Private _orderStatus_IsInstantiated As Boolean
    Private _orderStatus As Silos.OrderStatus.API
    ''' <summary>
    ''' _overnight is declared inside the OrderStatus region, so find it by field name. It is a base
    ''' stem, not a variant of OrderStatus.
    ''' </summary>
    Private _overnight_IsInstantiated As Boolean
    Private _overnight As Silos.Overnight.API
#End Region


#Region "Permissions"

    ''' <summary>
    ''' Permissions and Permissions_Web form two pairs. PermissionType is singular and a separate
    ''' stem.
    ''' </summary>
    Private _permissions_IsInstantiated As Boolean
    Private _permissions As Silos.Permissions.API

    Private _permissions_Web_IsInstantiated As Boolean
    Private _permissions_Web As Silos.Permissions_Web.API

#End Region


#Region "PermissionType"

    Private _permissionType_IsInstantiated As Boolean
    Private _permissionType As Silos.PermissionType.API

#End Region


#Region "Product"

    ''' <summary>
    ''' The Product region holds three pairs: the base, List and SimpleList.
    ''' </summary>
    Private _product_IsInstantiated As Boolean
    Private _product As Silos.Product.API

    Private _product_List_IsInstantiated As Boolean
    Private _product_List As Silos.Product_List.API

    Private _product_SimpleList_IsInstantiated As Boolean
    Private _product_SimpleList As Silos.Product_SimpleList.API

#End Region


#Region "ProductionList"

    ''' <summary>
    ''' The ProductionList region holds five pairs: the base, Confirm, Generate,
    ''' GenerateReturnToStock and List.
    ''' </summary>
    Private _productionList_IsInstantiated As Boolean
    Private _productionList As Silos.ProductionList.API

    Private _productionList_Confirm_IsInstantiated As Boolean
    Private _productionList_Confirm As Silos.ProductionList_Confirm.API

    Private _productionList_Generate_IsInstantiated As Boolean
    Private _productionList_Generate As Silos.ProductionList_Generate.API

    ''' <summary>
    ''' GenerateReturnToStock is separate from Generate, and from ProductionListItem_ReturnToStock
    ''' further down.
    ''' </summary>
    Private _productionList_GenerateReturnToStock_IsInstantiated As Boolean
    Private _productionList_GenerateReturnToStock As Silos.ProductionList_GenerateReturnToStock.API

    Private _productionList_List_IsInstantiated As Boolean
    Private _productionList_List As Silos.ProductionList_List.API

#End Region


#Region "ProductionListItem"

    Private _productionListItem_IsInstantiated As Boolean
    Private _productionListItem As Silos.ProductionListItem.API

    ''' <summary>
    ''' ProductionListItem_ReturnToStock belongs to the ProductionListItem stem, not to
    ''' ProductionList.
    ''' </summary>
    Private _productionListItem_ReturnToStock_IsInstantiated As Boolean
    Private _productionListItem_ReturnToStock As Silos.ProductionListItem_ReturnToStock.API

#End Region


#Region "ProductionListType"

    ''' <summary>
    ''' ProductionListType is its own stem.
    ''' </summary>
    Private _productionListType_IsInstantiated As Boolean
    Private _productionListType As Silos.ProductionListType.API

#End Region


#Region "ProductOption"

    Private _productOption_IsInstantiated As Boolean
    Private _productOption As Silos.ProductOption.API

#End Region


#Region "ProductSelection"

    ''' <summary>
    ''' The ProductSelection region holds only the Copy and CreateFromJob variants. No base
    ''' _productSelection pair is declared.
    ''' </summary>
    Private _productSelection_Copy_IsInstantiated As Boolean
    Private _productSelection_Copy As Silos.ProductSelection_Copy.API

    ''' <summary>
    ''' ProductSelection_CreateFromJob and Job_CreateFromQuote both start with CreateFrom but are
    ''' unrelated pairs.
    ''' </summary>
    Private _productSelection_CreateFromJob_IsInstantiated As Boolean
    Private _productSelection_CreateFromJob As Silos.ProductSelection_CreateFromJob.API

#End Region


#Region "ProductSelectionItem"

    ''' <summary>
    ''' ProductSelectionItem is its own stem, apart from the ProductSelection variants.
    ''' </summary>
    Private _productSelectionItem_IsInstantiated As Boolean
    Private _productSelectionItem As Silos.ProductSelectionItem.API

#End Region


#Region "ProductType"

    ''' <summary>
    ''' ProductType is separate from the Product pairs.
    ''' </summary>
    Private _productType_IsInstantiated As Boolean
    Private _productType As Silos.ProductType.API

#End Region


#Region "PurchaseOrder"

    ''' <summary>
    ''' The PurchaseOrder region holds 10 pairs: the base, ByJob, CalcTotals, Cancel, Confirm, List,
    ''' Pending, RecipientList, ReOpen and Sent.
    ''' </summary>
    Private _purchaseOrder_IsInstantiated As Boolean
    Private _purchaseOrder As Silos.PurchaseOrder.API

    Private _purchaseOrder_ByJob_IsInstantiated As Boolean
    Private _purchaseOrder_ByJob As Silos.PurchaseOrder_ByJob.API

    Private _purchaseOrder_CalcTotals_IsInstantiated As Boolean
    Private _purchaseOrder_CalcTotals As Silos.PurchaseOrder_CalcTotals.API

    Private _purchaseOrder_Cancel_IsInstantiated As Boolean
    Private _purchaseOrder_Cancel As Silos.PurchaseOrder_Cancel.API

    Private _purchaseOrder_Confirm_IsInstantiated As Boolean
    Private _purchaseOrder_Confirm As Silos.PurchaseOrder_Confirm.API

    Private _purchaseOrder_List_IsInstantiated As Boolean
    Private _purchaseOrder_List As Silos.PurchaseOrder_List.API

    Private _purchaseOrder_Pending_IsInstantiated As Boolean
    Private _purchaseOrder_Pending As Silos.PurchaseOrder_Pending.API

    ''' <summary>
    ''' PurchaseOrder_RecipientList is separate from Config_SMSAlertRecipientList.
    ''' </summary>
    Private _purchaseOrder_RecipientList_IsInstantiated As Boolean
    Private _purchaseOrder_RecipientList As Silos.PurchaseOrder_RecipientList.API

    Private _purchaseOrder_ReOpen_IsInstantiated As Boolean
    Private _purchaseOrder_ReOpen As Silos.PurchaseOrder_ReOpen.API

    Private _purchaseOrder_Sent_IsInstantiated As Boolean
    Private _purchaseOrder_Sent As Silos.PurchaseOrder_Sent.API

#End Region


#Region "PurchaseOrderCreditLine"

    ''' <summary>
    ''' PurchaseOrderCreditLine is its own stem, separate from CreditType_ByPurchaseOrderCreditLine.
    ''' </summary>
    Private _purchaseOrderCreditLine_IsInstantiated As Boolean
    Private _purchaseOrderCreditLine As Silos.PurchaseOrderCreditLine.API

#End Region


#Region "PurchaseOrderLine"

    ''' <summary>
    ''' The PurchaseOrderLine region holds eight pairs: the base, Analysis, CalcTotals, Delivery,
    ''' DeliveryList, GridList, List and Search.
    ''' </summary>
    Private _purchaseOrderLine_IsInstantiated As Boolean
    Private _purchaseOrderLine As Silos.PurchaseOrderLine.API

    Private _purchaseOrderLine_Analysis_IsInstantiated As Boolean
    Private _purchaseOrderLine_Analysis As Silos.PurchaseOrderLine_Analysis.API

    Private _purchaseOrderLine_CalcTotals_IsInstantiated As Boolean
    Private _purchaseOrderLine_CalcTotals As Silos.PurchaseOrderLine_CalcTotals.API

    ''' <summary>
    ''' Delivery and DeliveryList are two pairs. Movement_PurchaseStockDelivery and
    ''' StockAllocation_StockDelivery are two more, in other regions.
    ''' </summary>
    Private _purchaseOrderLine_Delivery_IsInstantiated As Boolean
    Private _purchaseOrderLine_Delivery As Silos.PurchaseOrderLine_Delivery.API

    Private _purchaseOrderLine_DeliveryList_IsInstantiated As Boolean
    Private _purchaseOrderLine_DeliveryList As Silos.PurchaseOrderLine_DeliveryList.API

    Private _purchaseOrderLine_GridList_IsInstantiated As Boolean
    Private _purchaseOrderLine_GridList As Silos.PurchaseOrderLine_GridList.API

    Private _purchaseOrderLine_List_IsInstantiated As Boolean
    Private _purchaseOrderLine_List As Silos.PurchaseOrderLine_List.API

    Private _purchaseOrderLine_Search_IsInstantiated As Boolean
    Private _purchaseOrderLine_Search As Silos.PurchaseOrderLine_Search.API

#End Region

#Region "Quote"

    ''' <summary>
    ''' The Quote region holds nine pairs: the base, Cancel, Copy, Editor, List, MarkAsSent, Report,
    ''' Search and SetStatus.
    ''' </summary>
    Private _quote_IsInstantiated As Boolean
    Private _quote As Silos.Quote.API

    Private _quote_Cancel_IsInstantiated As Boolean
    Private _quote_Cancel As Silos.Quote_Cancel.API

    Private _quote_Copy_IsInstantiated As Boolean
    Private _quote_Copy As Silos.Quote_Copy.API

    Private _quote_Editor_IsInstantiated As Boolean
    Private _quote_Editor As Silos.Quote_Editor.API

    Private _quote_List_IsInstantiated As Boolean
    Private _quote_List As Silos.Quote_List.API

    Private _quote_MarkAsSent_IsInstantiated As Boolean
    Private _quote_MarkAsSent As Silos.Quote_MarkAsSent.API

    Private _quote_Report_IsInstantiated As Boolean
    Private _quote_Report As Silos.Quote_Report.API

    Private _quote_Search_IsInstantiated As Boolean
    Private _quote_Search As Silos.Quote_Search.API

    ''' <summary>
    ''' Quote_SetStatus is a Quote variant and separate from the QuoteStatus stem below.
    ''' </summary>
    Private _quote_SetStatus_IsInstantiated As Boolean
    Private _quote_SetStatus As Silos.Quote_SetStatus.API

#End Region

#Region "QuoteItem"

    Private _quoteItem_IsInstantiated As Boolean
    Private _quoteItem As Silos.QuoteItem.API

    Private _quoteItem_Report_IsInstantiated As Boolean
    Private _quoteItem_Report As Silos.QuoteItem_Report.API

#End Region

#Region "QuoteOption"

    Private _quoteOption_IsInstantiated As Boolean
    Private _quoteOption As Silos.QuoteOption.API

#End Region


#Region "QuoteStatus"

    Private _quoteStatus_IsInstantiated As Boolean
    Private _quoteStatus As Silos.QuoteStatus.API

#End Region


#Region "RefreshIndexes"

    ''' <summary>
    ''' RefreshIndexes and RefreshViews are separate single pairs with no shared field.
    ''' </summary>
    Private _refreshIndexes_IsInstantiated As Boolean
    Private _refreshIndexes As Silos.RefreshIndexes.API

#End Region


#Region "RefreshViews"

    Private _refreshViews_IsInstantiated As Boolean
    Private _refreshViews As Silos.RefreshViews.API

#End Region


#Region "RemoteServer"

    ''' <summary>
    ''' RemoteServer and RemoteServerType share one region but are two stems.
    ''' </summary>
    Private _remoteServer_IsInstantiated As Boolean
    Private _remoteServer As Silos.RemoteServer.API
    Private _remoteServerType_IsInstantiated As Boolean
    Private _remoteServerType As Silos.RemoteServerType.API

#End Region


#Region "RevokeAndGrant"

    Private _revokeAndGrant_IsInstantiated As Boolean
    Private _revokeAndGrant As Silos.RevokeAndGrant.API

#End Region


#Region "ServerEdition"

    Private _serverEdition_IsInstantiated As Boolean
    Private _serverEdition As Silos.ServerEdition.API

#End Region


#Region "SQLRole"

    ''' <summary>
    ''' The SQLRole region holds SQLRole_Inactive and SQLRoleAll with no base pair. SQLRoleAll has
    ''' no underscore, so it is a stem of its own.
    ''' </summary>
    Private _sQLRole_Inactive_IsInstantiated As Boolean
    Private _sQLRole_Inactive As Silos.SQLRole_Inactive.API
    Private _sQLRoleAll_IsInstantiated As Boolean
    Private _sQLRoleAll As Silos.SQLRoleAll.API

#End Region


#Region "SQLRoleMember"

    ''' <summary>
    ''' SQLRoleMember holds the AddAll and DropAll pairs only.
    ''' </summary>
    Private _sQLRoleMember_AddAll_IsInstantiated As Boolean
    Private _sQLRoleMember_AddAll As Silos.SQLRoleMember_AddAll.API

    Private _sQLRoleMember_DropAll_IsInstantiated As Boolean
    Private _sQLRoleMember_DropAll As Silos.SQLRoleMember_DropAll.API

#End Region


#Region "SQLUser"

    ''' <summary>
    ''' SQLUser_Inactive is separate from SQLRole_Inactive. The SQLUser region holds four pairs:
    ''' Inactive, Invalid, IsMissing and Missing.
    ''' </summary>
    Private _sQLUser_Inactive_IsInstantiated As Boolean
    Private _sQLUser_Inactive As Silos.SQLUser_Inactive.API
    Private _sQLUser_Invalid_IsInstantiated As Boolean
    Private _sQLUser_Invalid As Silos.SQLUser_Invalid.API
    ''' <summary>
    ''' IsMissing and Missing are two pairs with two types. Changing one leaves the other as it is.
    ''' </summary>
    Private _sQLUser_IsMissing_IsInstantiated As Boolean
    Private _sQLUser_IsMissing As Silos.SQLUser_IsMissing.API

    Private _sQLUser_Missing_IsInstantiated As Boolean
    Private _sQLUser_Missing As Silos.SQLUser_Missing.API
#End Region


#Region "StockAllocation"

    ''' <summary>
    ''' The StockAllocation region holds seven pairs: the base, Available, Available_List,
    ''' Correction, StockDelivery, StockRequired and Transfer.
    ''' </summary>
    Private _stockAllocation_IsInstantiated As Boolean
    Private _stockAllocation As Silos.StockAllocation.API

    Private _stockAllocation_Available_IsInstantiated As Boolean
    Private _stockAllocation_Available As Silos.StockAllocation_Available.API

    ''' <summary>
    ''' _stockAllocation_Available_List is a different pair from _stockAllocation_Available, even
    ''' though one name starts with the other. Renaming one must not touch the other.
    ''' </summary>
    Private _stockAllocation_Available_List_IsInstantiated As Boolean
    Private _stockAllocation_Available_List As Silos.StockAllocation_Available_List.API

    Private _stockAllocation_Correction_IsInstantiated As Boolean
    Private _stockAllocation_Correction As Silos.StockAllocation_Correction.API

    Private _stockAllocation_StockDelivery_IsInstantiated As Boolean
    Private _stockAllocation_StockDelivery As Silos.StockAllocation_StockDelivery.API

    Private _stockAllocation_StockRequired_IsInstantiated As Boolean
    Private _stockAllocation_StockRequired As Silos.StockAllocation_StockRequired.API

    Private _stockAllocation_Transfer_IsInstantiated As Boolean
    Private _stockAllocation_Transfer As Silos.StockAllocation_Transfer.API

#End Region


#Region "StockLocation"

    ''' <summary>
    ''' StockLocation is separate from the Location pairs.
    ''' </summary>
    Private _stockLocation_IsInstantiated As Boolean
    Private _stockLocation As Silos.StockLocation.API

#End Region


#Region "StockTake"

    ''' <summary>
    ''' The StockTake region holds three pairs: the base, Confirm and List.
    ''' </summary>
    Private _stockTake_IsInstantiated As Boolean
    Private _stockTake As Silos.StockTake.API

    ''' <summary>
    ''' Confirm appears for StockTake, ProductionList and PurchaseOrder. Each is its own pair.
    ''' </summary>
    Private _stockTake_Confirm_IsInstantiated As Boolean
    Private _stockTake_Confirm As Silos.StockTake_Confirm.API

    Private _stockTake_List_IsInstantiated As Boolean
    Private _stockTake_List As Silos.StockTake_List.API

#End Region


#Region "StocktakeItem"

    ''' <summary>
    ''' Visual Basic names are not case-sensitive. _stocktakeItem and _stockTake differ by more than
    ''' case, so both compile. A new field must differ from every existing field in all parts of
    ''' this class by more than letter case.
    ''' </summary>
    Private _stocktakeItem_IsInstantiated As Boolean
    Private _stocktakeItem As Silos.StocktakeItem.API

    ''' <summary>
    ''' StocktakeItem_Totals uses Totals, while JobProduct_Total uses the singular. Spell each as
    ''' its silo does.
    ''' </summary>
    Private _stocktakeItem_Totals_IsInstantiated As Boolean
    Private _stocktakeItem_Totals As Silos.StocktakeItem_Totals.API

#End Region


#Region "StocktakeType"

    ''' <summary>
    ''' StocktakeType uses a lower-case t, like StocktakeItem. StockTake uses an upper-case T.
    ''' </summary>
    Private _stocktakeType_IsInstantiated As Boolean
    Private _stocktakeType As Silos.StocktakeType.API

#End Region


#Region "Supplier"

    ''' <summary>
    ''' The Supplier region holds three pairs: the base, List and SimpleList.
    ''' </summary>
    Private _supplier_IsInstantiated As Boolean
    Private _supplier As Silos.Supplier.API

    Private _supplier_List_IsInstantiated As Boolean
    Private _supplier_List As Silos.Supplier_List.API

    Private _supplier_SimpleList_IsInstantiated As Boolean
    Private _supplier_SimpleList As Silos.Supplier_SimpleList.API

#End Region


#Region "SupplierProduct"

    ''' <summary>
    ''' The SupplierProduct region holds three pairs: the base, BatchPrice and SimpleList.
    ''' SupplierProduct is not a variant of Supplier.
    ''' </summary>
    Private _supplierProduct_IsInstantiated As Boolean
    Private _supplierProduct As Silos.SupplierProduct.API

    Private _supplierProduct_BatchPrice_IsInstantiated As Boolean
    Private _supplierProduct_BatchPrice As Silos.SupplierProduct_BatchPrice.API

    Private _supplierProduct_SimpleList_IsInstantiated As Boolean
    Private _supplierProduct_SimpleList As Silos.SupplierProduct_SimpleList.API

#End Region


#Region "SupplierType"

    ''' <summary>
    ''' SupplierType is its own stem.
    ''' </summary>
    Private _supplierType_IsInstantiated As Boolean
    Private _supplierType As Silos.SupplierType.API

#End Region


#Region "SysDate"

    ''' <summary>
    ''' SysDate and SysDateTime are separate pairs. A search on SysDate also finds SysDateTime.
    ''' </summary>
    Private _sysDate_IsInstantiated As Boolean
    Private _sysDate As Silos.SysDate.API

#End Region


#Region "SysDateTime"

    Private _sysDateTime_IsInstantiated As Boolean
    Private _sysDateTime As Silos.SysDateTime.API

#End Region


#Region "TeamRole"

    ''' <summary>
    ''' TeamRole is separate from DBUserRole and SQLRole.
    ''' </summary>
    Private _teamRole_IsInstantiated As Boolean
    Private _teamRole As Silos.TeamRole.API

#End Region


#Region "Timesheet"

    ''' <summary>
    ''' Timesheet is a single pair.
    ''' </summary>
    Private _timesheet_IsInstantiated As Boolean
    Private _timesheet As Silos.Timesheet.API

#End Region


#Region "Title"

    ''' <summary>
    ''' Title is a single pair.
    ''' </summary>
    Private _title_IsInstantiated As Boolean
    Private _title As Silos.Title.API

#End Region


#Region "TrafficLight"

    Private _trafficLight_IsInstantiated As Boolean
    Private _trafficLight As Silos.TrafficLight.API

    ''' <summary>
    ''' _twoFactorDevice is declared under the TrafficLight region but is its own stem.
    ''' </summary>
    Private _twoFactorDevice_IsInstantiated As Boolean
    Private _twoFactorDevice As Silos.TwoFactorDevice.API
#End Region


#Region "UnauthorisedSession"

    ''' <summary>
    ''' UnauthorisedSession is separate from LoginSession.
    ''' </summary>
    Private _unauthorisedSession_IsInstantiated As Boolean
    Private _unauthorisedSession As Silos.UnauthorisedSession.API

#End Region


#Region "VATRate"

    ''' <summary>
    ''' The stem keeps the acronym as it stands, so the field is _vATRate and the silo is
    ''' Silos.VATRate. The same holds for _sQLRole and _dBUser. Follow the silo spelling for both
    ''' the field and its flag.
    ''' </summary>
    Private _vATRate_IsInstantiated As Boolean
    Private _vATRate As Silos.VATRate.API

#End Region


#Region "VATType"

    ''' <summary>
    ''' VATType follows the same acronym spelling as VATRate, with a lower-case v then ATType.
    ''' </summary>
    Private _vATType_IsInstantiated As Boolean
    Private _vATType As Silos.VATType.API

#End Region


#Region "VehicleModel"

    ''' <summary>
    ''' VehicleModel is a single pair.
    ''' </summary>
    Private _vehicleModel_IsInstantiated As Boolean
    Private _vehicleModel As Silos.VehicleModel.API

#End Region


#Region "WebsiteAction"

    ''' <summary>
    ''' WebsiteAction is separate from Config_IsWebsiteActionNotification, and it is the last pair
    ''' in this part.
    ''' </summary>
    Private _websiteAction_IsInstantiated As Boolean
    Private _websiteAction As Silos.WebsiteAction.API

#End Region

End Class
