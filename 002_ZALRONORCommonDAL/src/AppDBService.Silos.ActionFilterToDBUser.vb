Imports System.Runtime.CompilerServices
Imports ZALRONOR.Common.DAL.Silos
Imports ZALRONOR.Common.Extensions
Imports ZALRONOR.Common.DbModels
Imports ZALRONOR.Common.DbModels.Silos
Imports ZALRONOR.Common.Services

Partial Public Class AppDBService


    ' REPOSITORIES
    ' -------------------------------
#Region "#SILO REPOSITORIES#"
    ''' <summary>
    ''' Reading this flag never creates the repository, unlike reading ActionFilter. Callers that
    ''' only need to know whether the repository is already in use should check this property, so
    ''' they do not force a database object into existence.
    ''' </summary>
    Public ReadOnly Property ActionFilter_IsInstantiated As Boolean
        Get
            ' Returns the Boolean field as it stands. No line in this file sets any
            ' _IsInstantiated field back to False, so once a read of ActionFilter has got past its
            ' creation line, this keeps returning True for as long as this AppDBService lives.
            Return _actionFilter_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Read-only, with no setter. Callers cannot swap in another instance. Every read after the
    ''' first returns the same object that the first read created.
    ''' </summary>
    Public ReadOnly Property ActionFilter As ZALRONOR.Common.DAL.Silos.ActionFilter.API
        Get
            ' The credentials are read from Me.DBConnection only on the read that creates the
            ' instance. Later reads return the stored instance without touching DBConnection
            ' again. A credential change made after the first read therefore does not reach this
            ' repository through this getter. If the constructor throws, the field stays Nothing
            ' and the next line is skipped, so the flag stays False. The next read will try to
            ' create the repository again.
            If _actionFilter Is Nothing Then _actionFilter = New ZALRONOR.Common.DAL.Silos.ActionFilter.API(Me.DBConnection.AppDbCredentials)
            ' This runs on every read, not only on the one that creates the instance. Writing True
            ' again is harmless. Because the line comes after the creation step, the flag can only
            ' be True once the field is not Nothing.
            _actionFilter_IsInstantiated = True
            ' Every read from the second one on returns the same reference. For example,
            ' ActionFilter Is ActionFilter is True within one AppDBService.
            Return _actionFilter
        End Get
    End Property

    ''' <summary>
    ''' Reading this flag never runs the ActionPriority getter. For example, after one read of
    ''' ActionPriority this returns True, while ActionFilter_IsInstantiated returns the same value
    ''' it returned before, because the two getters write different fields.
    ''' </summary>
    Public ReadOnly Property ActionPriority_IsInstantiated As Boolean
        Get
            Return _actionPriority_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Same first-read pattern as ActionFilter. This instance and its flag are independent of every
    ''' other repository in this region.
    ''' </summary>
    Public ReadOnly Property ActionPriority As ZALRONOR.Common.DAL.Silos.ActionPriority.API
        Get
            ' Three reads in a row cost one constructor call, on the first read. The second and
            ' third find the field set, skip the New and return the object the first read made.
            If _actionPriority Is Nothing Then _actionPriority = New ZALRONOR.Common.DAL.Silos.ActionPriority.API(Me.DBConnection.AppDbCredentials)
            _actionPriority_IsInstantiated = True
            ' Nothing here checks whether OpenConn has run or whether the connection is open.
            ' ActionPriority can be read, and its repository built, before any connection exists
            ' or after CloseConn.
            Return _actionPriority
        End Get
    End Property

    Public ReadOnly Property Address_IsInstantiated As Boolean
        Get
            ' Reads only the field, not DBConnection, so it gives its answer the same way on a
            ' service whose connection was never opened as on one that is open.
            Return _address_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Address and Address_DeleteOrphans are separate instances with separate flags. Reading
    ''' Address does not create Address_DeleteOrphans, and Address_IsInstantiated says nothing about
    ''' the other one.
    ''' </summary>
    Public ReadOnly Property Address As ZALRONOR.Common.DAL.Silos.Address.API
        Get
            ' Created with the same AppDbCredentials that DBConnection holds at the moment of this
            ' first read.
            If _address Is Nothing Then _address = New ZALRONOR.Common.DAL.Silos.Address.API(Me.DBConnection.AppDbCredentials)
            ' CloseConn only forwards to DBConnection.CloseConn, and OpenConn assigns no
            ' repository instance field, so neither one resets this flag or the Address instance.
            ' A read after a close and reopen returns the object from the first read.
            _address_IsInstantiated = True
            Return _address
        End Get
    End Property

    ''' <summary>
    ''' Each repository in this region comes as a pair of members: an _IsInstantiated property that
    ''' returns a Boolean field, and a getter that fills, flags and returns an instance field.
    ''' Adding a repository here means adding both properties and both fields under the same naming.
    ''' </summary>
    Public ReadOnly Property Address_DeleteOrphans_IsInstantiated As Boolean
        Get
            ' Returns the Address_DeleteOrphans flag field only. It reads no credentials and
            ' builds neither Address_DeleteOrphans nor Address.
            Return _address_DeleteOrphans_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' This is its own repository, not a member of Address. It is created the first time this
    ''' property is read, regardless of whether Address exists yet.
    ''' </summary>
    Public ReadOnly Property Address_DeleteOrphans As ZALRONOR.Common.DAL.Silos.Address_DeleteOrphans.API
        Get
            ' The credentials are passed without a check for Nothing. On a service made with the
            ' parameterless constructor, which only sets APPNAMESPACE, this is whatever the
            ' Connection created for DBConnection holds at this moment.
            If _address_DeleteOrphans Is Nothing Then _address_DeleteOrphans = New ZALRONOR.Common.DAL.Silos.Address_DeleteOrphans.API(Me.DBConnection.AppDbCredentials)
            _address_DeleteOrphans_IsInstantiated = True
            Return _address_DeleteOrphans
        End Get
    End Property

    Public ReadOnly Property BuildType_IsInstantiated As Boolean
        Get
            ' False means no read of BuildType has yet got past its creation line here. Either
            ' BuildType was never read, or every read so far ended in an exception from the
            ' constructor.
            Return _buildType_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property BuildType As ZALRONOR.Common.DAL.Silos.BuildType.API
        Get
            ' When this service was built from an AppDBCredentials object, the constructor put
            ' that object into DBConnection.AppDbCredentials. BuildType receives it here unless
            ' DBConnection or its credentials were changed before this first read.
            If _buildType Is Nothing Then _buildType = New ZALRONOR.Common.DAL.Silos.BuildType.API(Me.DBConnection.AppDbCredentials)
            _buildType_IsInstantiated = True
            Return _buildType
        End Get
    End Property

    Public ReadOnly Property CabType_IsInstantiated As Boolean
        Get
            Return _cabType_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property CabType As ZALRONOR.Common.DAL.Silos.CabType.API
        Get
            ' DBConnection is a settable property. If a caller assigns a different Connection
            ' before CabType is first read, CabType is built from that Connection's credentials,
            ' while repositories made earlier keep what they were given.
            If _cabType Is Nothing Then _cabType = New ZALRONOR.Common.DAL.Silos.CabType.API(Me.DBConnection.AppDbCredentials)
            _cabType_IsInstantiated = True
            ' A normal return always gives a non-Nothing CabType, because the field was either
            ' already set or has just been assigned from New. Callers need no Nothing check on the
            ' result.
            Return _cabType
        End Get
    End Property

    Public ReadOnly Property Client_IsInstantiated As Boolean
        Get
            ' Like the other flags, this one can be read before or after its getter. No method in
            ' this class needs the flag checked before Client is used.
            Return _client_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Client, Client_List and Client_SimpleList each keep their own field and flag. Reading one of
    ''' them never creates the others.
    ''' </summary>
    Public ReadOnly Property Client As ZALRONOR.Common.DAL.Silos.Client.API
        Get
            ' As with every getter here, the credentials are taken from DBConnection only when the
            ' instance does not exist yet.
            If _client Is Nothing Then _client = New ZALRONOR.Common.DAL.Silos.Client.API(Me.DBConnection.AppDbCredentials)
            ' Only AppDbCredentials goes to the repository. This service's IsAzure, APPNAMESPACE
            ' and PerformanceLogThreshold are not handed to Client by this getter, even though the
            ' constructors and OpenConn set some of them.
            _client_IsInstantiated = True
            Return _client
        End Get
    End Property

    Public ReadOnly Property Client_List_IsInstantiated As Boolean
        Get
            Return _client_List_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property Client_List As ZALRONOR.Common.DAL.Silos.Client_List.API
        Get
            If _client_List Is Nothing Then _client_List = New ZALRONOR.Common.DAL.Silos.Client_List.API(Me.DBConnection.AppDbCredentials)
            _client_List_IsInstantiated = True
            Return _client_List
        End Get
    End Property

    Public ReadOnly Property Client_SimpleList_IsInstantiated As Boolean
        Get
            Return _client_SimpleList_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property Client_SimpleList As ZALRONOR.Common.DAL.Silos.Client_SimpleList.API
        Get
            ' The first read of Client_SimpleList costs a constructor call. Each later read is one
            ' Is Nothing test, one Boolean write and a return, so reading the property repeatedly
            ' in a loop builds no more instances.
            If _client_SimpleList Is Nothing Then _client_SimpleList = New ZALRONOR.Common.DAL.Silos.Client_SimpleList.API(Me.DBConnection.AppDbCredentials)
            _client_SimpleList_IsInstantiated = True
            Return _client_SimpleList
        End Get
    End Property

    Public ReadOnly Property ClientType_IsInstantiated As Boolean
        Get
            Return _clientType_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property ClientType As ZALRONOR.Common.DAL.Silos.ClientType.API
        Get
            ' Within this class the simple name ClientType resolves to this property. A Silos
            ' ClientType reference written inside AppDBService therefore has to be qualified, as
            ' the creation line here is.
            If _clientType Is Nothing Then _clientType = New ZALRONOR.Common.DAL.Silos.ClientType.API(Me.DBConnection.AppDbCredentials)
            _clientType_IsInstantiated = True
            Return _clientType
        End Get
    End Property

    Public ReadOnly Property CommType_ByPurchaseOrder_IsInstantiated As Boolean
        Get
            ' Only returns a field, so it can be called repeatedly at no cost and cannot throw
            ' from a repository constructor.
            Return _commType_ByPurchaseOrder_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property CommType_ByPurchaseOrder As ZALRONOR.Common.DAL.Silos.CommType_ByPurchaseOrder.API
        Get
            If _commType_ByPurchaseOrder Is Nothing Then _commType_ByPurchaseOrder = New ZALRONOR.Common.DAL.Silos.CommType_ByPurchaseOrder.API(Me.DBConnection.AppDbCredentials)
            _commType_ByPurchaseOrder_IsInstantiated = True
            Return _commType_ByPurchaseOrder
        End Get
    End Property

    Public ReadOnly Property Config_IsInstantiated As Boolean
        Get
            ' OpenConn on any database other than master reads Config while
            ' PerformanceLogThreshold is below zero. After the first such call this flag is True,
            ' even when that call goes on to return False.
            Return _config_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Config and each Config_* property below are distinct repositories. Config_IsInstantiated
    ''' turns True only through this getter. Reading Config_Deployment or
    ''' Config_SetIsDeploymentInProgress leaves it False.
    ''' </summary>
    Public ReadOnly Property Config As ZALRONOR.Common.DAL.Silos.Config.API
        Get
            ' If this constructor fails, _config stays Nothing and the flag stays False. The next
            ' read of Config retries the construction.
            If _config Is Nothing Then _config = New ZALRONOR.Common.DAL.Silos.Config.API(Me.DBConnection.AppDbCredentials)
            ' Trace: New AppDBService, then OpenConn to a non-master database. The threshold is
            ' -1, so OpenConn reads Config, this line sets the flag, and then Config.Get runs. If
            ' Get fails, OpenConn returns False, but the instance and the flag remain, and the
            ' next OpenConn reuses them.
            _config_IsInstantiated = True
            ' Inside this class the bare name Config is this property, which is why OpenConn can
            ' write Config.Get(Nothing) and reach the repository returned here.
            Return _config
        End Get
    End Property

    Public ReadOnly Property Config_ClearSecurityRefresh_IsInstantiated As Boolean
        Get
            ' OpenConn reads Config only, so connecting leaves this flag and every other Config_*
            ' flag unchanged. Each one turns True only when its own getter is read.
            Return _config_ClearSecurityRefresh_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property Config_ClearSecurityRefresh As ZALRONOR.Common.DAL.Silos.Config_ClearSecurityRefresh.API
        Get
            ' Built apart from Config. Even when Config already exists, this makes a second
            ' repository from the credentials DBConnection holds at this read.
            If _config_ClearSecurityRefresh Is Nothing Then _config_ClearSecurityRefresh = New ZALRONOR.Common.DAL.Silos.Config_ClearSecurityRefresh.API(Me.DBConnection.AppDbCredentials)
            _config_ClearSecurityRefresh_IsInstantiated = True
            Return _config_ClearSecurityRefresh
        End Get
    End Property

    Public ReadOnly Property Config_Deployment_IsInstantiated As Boolean
        Get
            Return _config_Deployment_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property Config_Deployment As ZALRONOR.Common.DAL.Silos.Config_Deployment.API
        Get
            ' This getter has no link to PerformanceLogThreshold. Reading Config_Deployment
            ' neither reads nor changes that value, which only OpenConn moves from -1 to 0.
            If _config_Deployment Is Nothing Then _config_Deployment = New ZALRONOR.Common.DAL.Silos.Config_Deployment.API(Me.DBConnection.AppDbCredentials)
            _config_Deployment_IsInstantiated = True
            Return _config_Deployment
        End Get
    End Property

    Public ReadOnly Property Config_IsWebsiteActionNotification_IsInstantiated As Boolean
        Get
            Return _config_IsWebsiteActionNotification_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property Config_IsWebsiteActionNotification As ZALRONOR.Common.DAL.Silos.Config_IsWebsiteActionNotification.API
        Get
            ' None of the getters in this region reads another repository, so this one is created
            ' only by a read of Config_IsWebsiteActionNotification itself.
            If _config_IsWebsiteActionNotification Is Nothing Then _config_IsWebsiteActionNotification = New ZALRONOR.Common.DAL.Silos.Config_IsWebsiteActionNotification.API(Me.DBConnection.AppDbCredentials)
            _config_IsWebsiteActionNotification_IsInstantiated = True
            Return _config_IsWebsiteActionNotification
        End Get
    End Property

    Public ReadOnly Property Config_ReSetIsDeploymentInProgress_IsInstantiated As Boolean
        Get
            ' The set and reset variants have one flag each. This one turns True only after
            ' Config_ReSetIsDeploymentInProgress itself has been read.
            Return _config_ReSetIsDeploymentInProgress_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Config_ReSetIsDeploymentInProgress and Config_SetIsDeploymentInProgress are independent
    ''' instances. Creating one does not create or reuse the other.
    ''' </summary>
    Public ReadOnly Property Config_ReSetIsDeploymentInProgress As ZALRONOR.Common.DAL.Silos.Config_ReSetIsDeploymentInProgress.API
        Get
            If _config_ReSetIsDeploymentInProgress Is Nothing Then _config_ReSetIsDeploymentInProgress = New ZALRONOR.Common.DAL.Silos.Config_ReSetIsDeploymentInProgress.API(Me.DBConnection.AppDbCredentials)
            _config_ReSetIsDeploymentInProgress_IsInstantiated = True
            Return _config_ReSetIsDeploymentInProgress
        End Get
    End Property

    Public ReadOnly Property Config_SetIsDeploymentInProgress_IsInstantiated As Boolean
        Get
            Return _config_SetIsDeploymentInProgress_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property Config_SetIsDeploymentInProgress As ZALRONOR.Common.DAL.Silos.Config_SetIsDeploymentInProgress.API
        Get
            If _config_SetIsDeploymentInProgress Is Nothing Then _config_SetIsDeploymentInProgress = New ZALRONOR.Common.DAL.Silos.Config_SetIsDeploymentInProgress.API(Me.DBConnection.AppDbCredentials)
            _config_SetIsDeploymentInProgress_IsInstantiated = True
            Return _config_SetIsDeploymentInProgress
        End Get
    End Property

    Public ReadOnly Property Config_UpdateScript_IsInstantiated As Boolean
        Get
            ' Config_UpdateScript_IsInstantiated does not follow Config_IsInstantiated. A service
            ' can report True for one and False for the other.
            Return _config_UpdateScript_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property Config_UpdateScript As ZALRONOR.Common.DAL.Silos.Config_UpdateScript.API
        Get
            ' Written as DBConnection rather than Me.DBConnection. Both name the same property of
            ' this instance, so the credentials used are the same as in the other getters.
            If _config_UpdateScript Is Nothing Then _config_UpdateScript = New ZALRONOR.Common.DAL.Silos.Config_UpdateScript.API(DBConnection.AppDbCredentials)
            _config_UpdateScript_IsInstantiated = True
            Return _config_UpdateScript
        End Get
    End Property

    Public ReadOnly Property Config_SMSAlertRecipientList_IsInstantiated As Boolean
        Get
            Return _config_SMSAlertRecipientList_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property Config_SMSAlertRecipientList As ZALRONOR.Common.DAL.Silos.Config_SMSAlertRecipientList.API
        Get
            ' Like Config_UpdateScript above, this refers to DBConnection without Me. The result
            ' is identical to the Me. form used elsewhere in this region.
            If _config_SMSAlertRecipientList Is Nothing Then _config_SMSAlertRecipientList = New ZALRONOR.Common.DAL.Silos.Config_SMSAlertRecipientList.API(DBConnection.AppDbCredentials)
            _config_SMSAlertRecipientList_IsInstantiated = True
            Return _config_SMSAlertRecipientList
        End Get
    End Property

    Public ReadOnly Property Contact_IsInstantiated As Boolean
        Get
            Return _contact_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Contact and Contact_SimpleList each have their own instance and flag. Neither getter touches
    ''' the other's field.
    ''' </summary>
    Public ReadOnly Property Contact As ZALRONOR.Common.DAL.Silos.Contact.API
        Get
            ' If reading DBConnection.AppDbCredentials throws on the first read, the exception
            ' comes out of this getter, and the field and flag stay as they were.
            If _contact Is Nothing Then _contact = New ZALRONOR.Common.DAL.Silos.Contact.API(Me.DBConnection.AppDbCredentials)
            _contact_IsInstantiated = True
            Return _contact
        End Get
    End Property

    Public ReadOnly Property Contact_SimpleList_IsInstantiated As Boolean
        Get
            Return _contact_SimpleList_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property Contact_SimpleList As ZALRONOR.Common.DAL.Silos.Contact_SimpleList.API
        Get
            ' A read of Contact_SimpleList gives the same object to every caller that shares this
            ' AppDBService, so those callers share one repository.
            If _contact_SimpleList Is Nothing Then _contact_SimpleList = New ZALRONOR.Common.DAL.Silos.Contact_SimpleList.API(Me.DBConnection.AppDbCredentials)
            _contact_SimpleList_IsInstantiated = True
            Return _contact_SimpleList
        End Get
    End Property

    Public ReadOnly Property ContactLog_IsInstantiated As Boolean
        Get
            ' Reports ContactLog alone. The four ContactLog_* repositories that follow each have
            ' their own flag. For example, after reading ContactLog_Client, only that flag among
            ' the five changes.
            Return _contactLog_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' ContactLog and the ContactLog_* repositories below are created separately on their own first
    ''' reads. Each one reads DBConnection.AppDbCredentials at the moment it is created.
    ''' </summary>
    Public ReadOnly Property ContactLog As ZALRONOR.Common.DAL.Silos.ContactLog.API
        Get
            If _contactLog Is Nothing Then _contactLog = New ZALRONOR.Common.DAL.Silos.ContactLog.API(Me.DBConnection.AppDbCredentials)
            _contactLog_IsInstantiated = True
            Return _contactLog
        End Get
    End Property

    Public ReadOnly Property ContactLog_ActionCount_IsInstantiated As Boolean
        Get
            Return _contactLog_ActionCount_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property ContactLog_ActionCount As ZALRONOR.Common.DAL.Silos.ContactLog_ActionCount.API
        Get
            ' ContactLog_ActionCount is a separate object from ContactLog. Reading it makes one
            ' constructor call for this repository and none for ContactLog.
            If _contactLog_ActionCount Is Nothing Then _contactLog_ActionCount = New ZALRONOR.Common.DAL.Silos.ContactLog_ActionCount.API(Me.DBConnection.AppDbCredentials)
            _contactLog_ActionCount_IsInstantiated = True
            Return _contactLog_ActionCount
        End Get
    End Property

    Public ReadOnly Property ContactLog_ActionList_IsInstantiated As Boolean
        Get
            Return _contactLog_ActionList_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property ContactLog_ActionList As ZALRONOR.Common.DAL.Silos.ContactLog_ActionList.API
        Get
            If _contactLog_ActionList Is Nothing Then _contactLog_ActionList = New ZALRONOR.Common.DAL.Silos.ContactLog_ActionList.API(Me.DBConnection.AppDbCredentials)
            _contactLog_ActionList_IsInstantiated = True
            Return _contactLog_ActionList
        End Get
    End Property

    Public ReadOnly Property ContactLog_Client_IsInstantiated As Boolean
        Get
            Return _contactLog_Client_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property ContactLog_Client As ZALRONOR.Common.DAL.Silos.ContactLog_Client.API
        Get
            ' ContactLog_Client and ContactLog_Supplier are independent of each other and of
            ' ContactLog. After reading both, two constructor calls have been made and
            ' ContactLog_IsInstantiated is unchanged.
            If _contactLog_Client Is Nothing Then _contactLog_Client = New ZALRONOR.Common.DAL.Silos.ContactLog_Client.API(Me.DBConnection.AppDbCredentials)
            _contactLog_Client_IsInstantiated = True
            Return _contactLog_Client
        End Get
    End Property

    Public ReadOnly Property ContactLog_Supplier_IsInstantiated As Boolean
        Get
            ' ContactLog_Supplier_IsInstantiated and ContactLog_Client_IsInstantiated come from
            ' two fields, so a True from one implies nothing about the other.
            Return _contactLog_Supplier_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property ContactLog_Supplier As ZALRONOR.Common.DAL.Silos.ContactLog_Supplier.API
        Get
            If _contactLog_Supplier Is Nothing Then _contactLog_Supplier = New ZALRONOR.Common.DAL.Silos.ContactLog_Supplier.API(Me.DBConnection.AppDbCredentials)
            _contactLog_Supplier_IsInstantiated = True
            Return _contactLog_Supplier
        End Get
    End Property

    Public ReadOnly Property CostType_IsInstantiated As Boolean
        Get
            Return _costType_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property CostType As ZALRONOR.Common.DAL.Silos.CostType.API
        Get
            ' For this AppDBService, the CostType constructor runs again only while the field is
            ' still Nothing. Once it is assigned, no later read reaches New.
            If _costType Is Nothing Then _costType = New ZALRONOR.Common.DAL.Silos.CostType.API(Me.DBConnection.AppDbCredentials)
            _costType_IsInstantiated = True
            Return _costType
        End Get
    End Property

    Public ReadOnly Property CreditType_ByPurchaseOrderCreditLine_IsInstantiated As Boolean
        Get
            Return _creditType_ByPurchaseOrderCreditLine_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property CreditType_ByPurchaseOrderCreditLine As ZALRONOR.Common.DAL.Silos.CreditType_ByPurchaseOrderCreditLine.API
        Get
            ' The instance for CreditType_ByPurchaseOrderCreditLine stays in the field for as long
            ' as this service is kept. Nothing in this file sets the field back to Nothing.
            If _creditType_ByPurchaseOrderCreditLine Is Nothing Then _creditType_ByPurchaseOrderCreditLine = New ZALRONOR.Common.DAL.Silos.CreditType_ByPurchaseOrderCreditLine.API(Me.DBConnection.AppDbCredentials)
            _creditType_ByPurchaseOrderCreditLine_IsInstantiated = True
            Return _creditType_ByPurchaseOrderCreditLine
        End Get
    End Property

    Public ReadOnly Property CurrentVersion_IsInstantiated As Boolean
        Get
            ' CurrentVersion_IsInstantiated does not depend on the database name. It reflects
            ' reads of CurrentVersion only, whether OpenConn last opened master or another
            ' database.
            Return _currentVersion_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property CurrentVersion As ZALRONOR.Common.DAL.Silos.CurrentVersion.API
        Get
            ' CurrentVersion is created on its first read whatever database DBConnection is open
            ' on, including master. OpenConn's master check only decides whether DBProcData and
            ' Config are read.
            If _currentVersion Is Nothing Then _currentVersion = New ZALRONOR.Common.DAL.Silos.CurrentVersion.API(Me.DBConnection.AppDbCredentials)
            _currentVersion_IsInstantiated = True
            Return _currentVersion
        End Get
    End Property

    Public ReadOnly Property DatabaseBackup_IsInstantiated As Boolean
        Get
            ' A True result shows only that the DatabaseBackup instance was built. This flag
            ' records no call made on it.
            Return _databaseBackup_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property DatabaseBackup As ZALRONOR.Common.DAL.Silos.DatabaseBackup.API
        Get
            ' DatabaseBackup follows the same rule: the credentials are read once, while the field
            ' is Nothing, and the getter never looks at whether DBConnection is open or closed.
            If _databaseBackup Is Nothing Then _databaseBackup = New ZALRONOR.Common.DAL.Silos.DatabaseBackup.API(Me.DBConnection.AppDbCredentials)
            _databaseBackup_IsInstantiated = True
            Return _databaseBackup
        End Get
    End Property

    Public ReadOnly Property DayOfWeek_IsInstantiated As Boolean
        Get
            Return _dayOfWeek_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Within AppDBService the simple name DayOfWeek resolves to this property before
    ''' System.DayOfWeek, so code in this class that means the enum has to qualify it.
    ''' </summary>
    Public ReadOnly Property DayOfWeek As ZALRONOR.Common.DAL.Silos.DayOfWeek.API
        Get
            If _dayOfWeek Is Nothing Then _dayOfWeek = New ZALRONOR.Common.DAL.Silos.DayOfWeek.API(Me.DBConnection.AppDbCredentials)
            _dayOfWeek_IsInstantiated = True
            Return _dayOfWeek
        End Get
    End Property

    Public ReadOnly Property DBMenuSection_IsInstantiated As Boolean
        Get
            Return _dBMenuSection_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property DBMenuSection As ZALRONOR.Common.DAL.Silos.DBMenuSection.API
        Get
            ' DBMenuSection is created only when this property is read. Connecting with OpenConn
            ' does not read it.
            If _dBMenuSection Is Nothing Then _dBMenuSection = New ZALRONOR.Common.DAL.Silos.DBMenuSection.API(Me.DBConnection.AppDbCredentials)
            _dBMenuSection_IsInstantiated = True
            Return _dBMenuSection
        End Get
    End Property

    Public ReadOnly Property DBProcData_IsInstantiated As Boolean
        Get
            ' OpenConn reads DBProcData only while its cached settings table is Nothing and the
            ' database is not master. A session that only ever opens master leaves this flag
            ' unchanged.
            Return _dBProcData_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Inside this class the bare name DBProcData means this property, so OpenConn's DBProcData.Get
    ''' reaches the repository here. The qualified Silos.DBProcData.Fields names used in
    ''' GetQueryTimeout do not refer to it.
    ''' </summary>
    Public ReadOnly Property DBProcData As ZALRONOR.Common.DAL.Silos.DBProcData.API
        Get
            ' Trace: the first OpenConn to a non-master database finds no cached settings, reads
            ' DBProcData here and then calls Get. On success the table is kept, and later OpenConn
            ' calls skip this getter, though the instance stays in the field.
            If _dBProcData Is Nothing Then _dBProcData = New ZALRONOR.Common.DAL.Silos.DBProcData.API(Me.DBConnection.AppDbCredentials)
            _dBProcData_IsInstantiated = True
            ' GetQueryTimeout, GetCacheExpiryMins and GetMaxRows do not go through this property.
            ' They filter the settings table that OpenConn cached, so making or reusing this
            ' instance does not change what they return.
            Return _dBProcData
        End Get
    End Property

    Public ReadOnly Property DBSchedule_IsInstantiated As Boolean
        Get
            Return _dBSchedule_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' DBSchedule, DBSchedule_Cancel, DBSchedule_Immediate, DBScheduleJob and its variants,
    ''' DBScheduleJobTable and DBScheduler are all separate lazy instances. Reading one never
    ''' creates another, and each flag reports only its own getter.
    ''' </summary>
    Public ReadOnly Property DBSchedule As ZALRONOR.Common.DAL.Silos.DBSchedule.API
        Get
            If _dBSchedule Is Nothing Then _dBSchedule = New ZALRONOR.Common.DAL.Silos.DBSchedule.API(Me.DBConnection.AppDbCredentials)
            _dBSchedule_IsInstantiated = True
            ' Example: reading DBSchedule, then DBSchedule_Cancel, then DBSchedule twice more
            ' gives two constructor calls in total, one per distinct repository.
            Return _dBSchedule
        End Get
    End Property

    Public ReadOnly Property DBSchedule_Cancel_IsInstantiated As Boolean
        Get
            ' Turns True only through the DBSchedule_Cancel getter. A caller that has read only
            ' DBSchedule still gets this field's value from before that read.
            Return _dBSchedule_Cancel_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property DBSchedule_Cancel As ZALRONOR.Common.DAL.Silos.DBSchedule_Cancel.API
        Get
            ' Created only on the first read of DBSchedule_Cancel. DBSchedule_IsInstantiated is
            ' not affected.
            If _dBSchedule_Cancel Is Nothing Then _dBSchedule_Cancel = New ZALRONOR.Common.DAL.Silos.DBSchedule_Cancel.API(Me.DBConnection.AppDbCredentials)
            _dBSchedule_Cancel_IsInstantiated = True
            Return _dBSchedule_Cancel
        End Get
    End Property

    Public ReadOnly Property DBSchedule_Immediate_IsInstantiated As Boolean
        Get
            Return _dBSchedule_Immediate_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property DBSchedule_Immediate As ZALRONOR.Common.DAL.Silos.DBSchedule_Immediate.API
        Get
            If _dBSchedule_Immediate Is Nothing Then _dBSchedule_Immediate = New ZALRONOR.Common.DAL.Silos.DBSchedule_Immediate.API(Me.DBConnection.AppDbCredentials)
            _dBSchedule_Immediate_IsInstantiated = True
            Return _dBSchedule_Immediate
        End Get
    End Property

    Public ReadOnly Property DBScheduleJob_IsInstantiated As Boolean
        Get
            Return _dBScheduleJob_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property DBScheduleJob As ZALRONOR.Common.DAL.Silos.DBScheduleJob.API
        Get
            ' DBScheduleJob is built without reference to any schedule repository already made. No
            ' getter here passes one repository into another's constructor.
            If _dBScheduleJob Is Nothing Then _dBScheduleJob = New ZALRONOR.Common.DAL.Silos.DBScheduleJob.API(Me.DBConnection.AppDbCredentials)
            _dBScheduleJob_IsInstantiated = True
            Return _dBScheduleJob
        End Get
    End Property

    Public ReadOnly Property DBScheduleJob_Reset_IsInstantiated As Boolean
        Get
            Return _dBScheduleJob_Reset_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property DBScheduleJob_Reset As ZALRONOR.Common.DAL.Silos.DBScheduleJob_Reset.API
        Get
            If _dBScheduleJob_Reset Is Nothing Then _dBScheduleJob_Reset = New ZALRONOR.Common.DAL.Silos.DBScheduleJob_Reset.API(Me.DBConnection.AppDbCredentials)
            _dBScheduleJob_Reset_IsInstantiated = True
            Return _dBScheduleJob_Reset
        End Get
    End Property

    Public ReadOnly Property DBScheduleJob_TaskList_IsInstantiated As Boolean
        Get
            Return _dBScheduleJob_TaskList_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property DBScheduleJob_TaskList As ZALRONOR.Common.DAL.Silos.DBScheduleJob_TaskList.API
        Get
            ' The TaskList repository gets only AppDbCredentials, like all the others here.
            ' Nothing about DBScheduleJob or DBScheduleJob_Reset is passed in.
            If _dBScheduleJob_TaskList Is Nothing Then _dBScheduleJob_TaskList = New ZALRONOR.Common.DAL.Silos.DBScheduleJob_TaskList.API(Me.DBConnection.AppDbCredentials)
            _dBScheduleJob_TaskList_IsInstantiated = True
            Return _dBScheduleJob_TaskList
        End Get
    End Property

    Public ReadOnly Property DBScheduleJobTable_IsInstantiated As Boolean
        Get
            Return _dBScheduleJobTable_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property DBScheduleJobTable As ZALRONOR.Common.DAL.Silos.DBScheduleJobTable.API
        Get
            If _dBScheduleJobTable Is Nothing Then _dBScheduleJobTable = New ZALRONOR.Common.DAL.Silos.DBScheduleJobTable.API(Me.DBConnection.AppDbCredentials)
            _dBScheduleJobTable_IsInstantiated = True
            Return _dBScheduleJobTable
        End Get
    End Property

    Public ReadOnly Property DBScheduler_IsInstantiated As Boolean
        Get
            Return _dBScheduler_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' DBScheduler and DBScheduler_List are independent instances with independent flags.
    ''' </summary>
    Public ReadOnly Property DBScheduler As ZALRONOR.Common.DAL.Silos.DBScheduler.API
        Get
            If _dBScheduler Is Nothing Then _dBScheduler = New ZALRONOR.Common.DAL.Silos.DBScheduler.API(Me.DBConnection.AppDbCredentials)
            _dBScheduler_IsInstantiated = True
            Return _dBScheduler
        End Get
    End Property

    Public ReadOnly Property DBScheduler_List_IsInstantiated As Boolean
        Get
            Return _dBScheduler_List_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property DBScheduler_List As ZALRONOR.Common.DAL.Silos.DBScheduler_List.API
        Get
            ' The property has no Try block, so if the DBScheduler_List constructor throws, the
            ' caller sees the exception unchanged.
            If _dBScheduler_List Is Nothing Then _dBScheduler_List = New ZALRONOR.Common.DAL.Silos.DBScheduler_List.API(Me.DBConnection.AppDbCredentials)
            _dBScheduler_List_IsInstantiated = True
            Return _dBScheduler_List
        End Get
    End Property

    Public ReadOnly Property DBSecurityGroup_IsInstantiated As Boolean
        Get
            ' Returns the flag field. It reflects no permission state, only whether
            ' DBSecurityGroup has been read.
            Return _dBSecurityGroup_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property DBSecurityGroup As ZALRONOR.Common.DAL.Silos.DBSecurityGroup.API
        Get
            ' This getter sets nothing but its own field and flag. It assigns no permissions and
            ' touches no SecurityContext.
            If _dBSecurityGroup Is Nothing Then _dBSecurityGroup = New ZALRONOR.Common.DAL.Silos.DBSecurityGroup.API(Me.DBConnection.AppDbCredentials)
            _dBSecurityGroup_IsInstantiated = True
            Return _dBSecurityGroup
        End Get
    End Property

    Public ReadOnly Property DBUser_IsInstantiated As Boolean
        Get
            ' Reads of DBUser_* properties never write this field. A session that uses only, say,
            ' DBUser_ByUserName and DBUser_List still sees DBUser_IsInstantiated as it was.
            Return _dBUser_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' DBUser and every DBUser_* property below each hold their own instance. DBUser_IsInstantiated
    ''' turns True only when DBUser itself is read.
    ''' </summary>
    Public ReadOnly Property DBUser As ZALRONOR.Common.DAL.Silos.DBUser.API
        Get
            ' Uses the credentials DBConnection holds at the time of the first read. Repositories
            ' in this family that are created at different times may have been given different
            ' credentials if DBConnection changed between those reads.
            If _dBUser Is Nothing Then _dBUser = New ZALRONOR.Common.DAL.Silos.DBUser.API(Me.DBConnection.AppDbCredentials)
            _dBUser_IsInstantiated = True
            Return _dBUser
        End Get
    End Property

    Public ReadOnly Property DBUser_ByUserName_IsInstantiated As Boolean
        Get
            Return _dBUser_ByUserName_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property DBUser_ByUserName As ZALRONOR.Common.DAL.Silos.DBUser_ByUserName.API
        Get
            ' DBUser_ByUserName is built on its first read with the credentials then held. This
            ' getter uses no name or user value, only AppDbCredentials.
            If _dBUser_ByUserName Is Nothing Then _dBUser_ByUserName = New ZALRONOR.Common.DAL.Silos.DBUser_ByUserName.API(Me.DBConnection.AppDbCredentials)
            _dBUser_ByUserName_IsInstantiated = True
            Return _dBUser_ByUserName
        End Get
    End Property

    Public ReadOnly Property DBUser_CheckPassword_IsInstantiated As Boolean
        Get
            ' Reports only whether that repository was made. It says nothing about any password
            ' check having run.
            Return _dBUser_CheckPassword_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Created on the first read like the others. The instance is kept for the lifetime of this
    ''' AppDBService, and no path in this file releases it.
    ''' </summary>
    Public ReadOnly Property DBUser_CheckPassword As ZALRONOR.Common.DAL.Silos.DBUser_CheckPassword.API
        Get
            If _dBUser_CheckPassword Is Nothing Then _dBUser_CheckPassword = New ZALRONOR.Common.DAL.Silos.DBUser_CheckPassword.API(Me.DBConnection.AppDbCredentials)
            _dBUser_CheckPassword_IsInstantiated = True
            Return _dBUser_CheckPassword
        End Get
    End Property

    Public ReadOnly Property DBUser_DeleteIsNotVerified_IsInstantiated As Boolean
        Get
            Return _dBUser_DeleteIsNotVerified_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property DBUser_DeleteIsNotVerified As ZALRONOR.Common.DAL.Silos.DBUser_DeleteIsNotVerified.API
        Get
            ' Uses DBConnection without the Me qualifier. It is the same property, so
            ' DBUser_DeleteIsNotVerified gets the credentials the Me. form would give.
            If _dBUser_DeleteIsNotVerified Is Nothing Then _dBUser_DeleteIsNotVerified = New ZALRONOR.Common.DAL.Silos.DBUser_DeleteIsNotVerified.API(DBConnection.AppDbCredentials)
            _dBUser_DeleteIsNotVerified_IsInstantiated = True
            Return _dBUser_DeleteIsNotVerified
        End Get
    End Property

    Public ReadOnly Property DBUser_DeleteUnverified_IsInstantiated As Boolean
        Get
            Return _dBUser_DeleteUnverified_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property DBUser_DeleteUnverified As ZALRONOR.Common.DAL.Silos.DBUser_DeleteUnverified.API
        Get
            ' DBUser_DeleteUnverified and DBUser_DeleteIsNotVerified are two properties with two
            ' fields and two flags. Reading one leaves the other's field Nothing if it was Nothing
            ' before.
            If _dBUser_DeleteUnverified Is Nothing Then _dBUser_DeleteUnverified = New ZALRONOR.Common.DAL.Silos.DBUser_DeleteUnverified.API(Me.DBConnection.AppDbCredentials)
            _dBUser_DeleteUnverified_IsInstantiated = True
            Return _dBUser_DeleteUnverified
        End Get
    End Property

    Public ReadOnly Property DBUser_Disable_IsInstantiated As Boolean
        Get
            Return _dBUser_Disable_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property DBUser_Disable As ZALRONOR.Common.DAL.Silos.DBUser_Disable.API
        Get
            ' DBUser_Disable returns the stored instance on every read after the first. The
            ' instance is not tied to the connection state, so it remains after CloseConn.
            If _dBUser_Disable Is Nothing Then _dBUser_Disable = New ZALRONOR.Common.DAL.Silos.DBUser_Disable.API(Me.DBConnection.AppDbCredentials)
            _dBUser_Disable_IsInstantiated = True
            Return _dBUser_Disable
        End Get
    End Property

    Public ReadOnly Property DBUser_ForcedLogOut_IsInstantiated As Boolean
        Get
            Return _dBUser_ForcedLogOut_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property DBUser_ForcedLogOut As ZALRONOR.Common.DAL.Silos.DBUser_ForcedLogOut.API
        Get
            ' DBUser_ForcedLogOut and DBUser_ForcedLogOutDateTime are separate. Reading this one
            ' makes no instance for the DateTime variant below.
            If _dBUser_ForcedLogOut Is Nothing Then _dBUser_ForcedLogOut = New ZALRONOR.Common.DAL.Silos.DBUser_ForcedLogOut.API(Me.DBConnection.AppDbCredentials)
            _dBUser_ForcedLogOut_IsInstantiated = True
            Return _dBUser_ForcedLogOut
        End Get
    End Property

    Public ReadOnly Property DBUser_ForcedLogOutDateTime_IsInstantiated As Boolean
        Get
            Return _dBUser_ForcedLogOutDateTime_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property DBUser_ForcedLogOutDateTime As ZALRONOR.Common.DAL.Silos.DBUser_ForcedLogOutDateTime.API
        Get
            If _dBUser_ForcedLogOutDateTime Is Nothing Then _dBUser_ForcedLogOutDateTime = New ZALRONOR.Common.DAL.Silos.DBUser_ForcedLogOutDateTime.API(Me.DBConnection.AppDbCredentials)
            _dBUser_ForcedLogOutDateTime_IsInstantiated = True
            Return _dBUser_ForcedLogOutDateTime
        End Get
    End Property

    Public ReadOnly Property DBUser_IsAllPasswordResetEmailPending_IsInstantiated As Boolean
        Get
            Return _dBUser_IsAllPasswordResetEmailPending_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property DBUser_IsAllPasswordResetEmailPending As ZALRONOR.Common.DAL.Silos.DBUser_IsAllPasswordResetEmailPending.API
        Get
            ' Another getter written with DBConnection rather than Me.DBConnection. It behaves the
            ' same as the others.
            If _dBUser_IsAllPasswordResetEmailPending Is Nothing Then _dBUser_IsAllPasswordResetEmailPending = New ZALRONOR.Common.DAL.Silos.DBUser_IsAllPasswordResetEmailPending.API(DBConnection.AppDbCredentials)
            _dBUser_IsAllPasswordResetEmailPending_IsInstantiated = True
            Return _dBUser_IsAllPasswordResetEmailPending
        End Get
    End Property

    Public ReadOnly Property DBUser_IsNotActive_IsInstantiated As Boolean
        Get
            Return _dBUser_IsNotActive_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property DBUser_IsNotActive As ZALRONOR.Common.DAL.Silos.DBUser_IsNotActive.API
        Get
            ' DBUser_IsNotActive can be read before OpenConn. Its creation depends only on
            ' DBConnection.AppDbCredentials, not on an open connection or a signed-in user.
            If _dBUser_IsNotActive Is Nothing Then _dBUser_IsNotActive = New ZALRONOR.Common.DAL.Silos.DBUser_IsNotActive.API(Me.DBConnection.AppDbCredentials)
            _dBUser_IsNotActive_IsInstantiated = True
            Return _dBUser_IsNotActive
        End Get
    End Property

    Public ReadOnly Property DBUser_IsNotTwoFactorSent_IsInstantiated As Boolean
        Get
            Return _dBUser_IsNotTwoFactorSent_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property DBUser_IsNotTwoFactorSent As ZALRONOR.Common.DAL.Silos.DBUser_IsNotTwoFactorSent.API
        Get
            If _dBUser_IsNotTwoFactorSent Is Nothing Then _dBUser_IsNotTwoFactorSent = New ZALRONOR.Common.DAL.Silos.DBUser_IsNotTwoFactorSent.API(Me.DBConnection.AppDbCredentials)
            _dBUser_IsNotTwoFactorSent_IsInstantiated = True
            Return _dBUser_IsNotTwoFactorSent
        End Get
    End Property

    Public ReadOnly Property DBUser_IsNotVerified_IsInstantiated As Boolean
        Get
            ' Covers DBUser_IsNotVerified only. The similarly named DBUser_IsVerified and
            ' DBUser_DeleteIsNotVerified keep separate flags.
            Return _dBUser_IsNotVerified_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property DBUser_IsNotVerified As ZALRONOR.Common.DAL.Silos.DBUser_IsNotVerified.API
        Get
            ' Reading DBUser_IsNotVerified, DBUser_IsVerified and DBUser_IsVerifyEmailPending
            ' makes three objects, none derived from another.
            If _dBUser_IsNotVerified Is Nothing Then _dBUser_IsNotVerified = New ZALRONOR.Common.DAL.Silos.DBUser_IsNotVerified.API(Me.DBConnection.AppDbCredentials)
            _dBUser_IsNotVerified_IsInstantiated = True
            Return _dBUser_IsNotVerified
        End Get
    End Property

    Public ReadOnly Property DBUser_IsPasswordResetRequired_IsInstantiated As Boolean
        Get
            Return _dBUser_IsPasswordResetRequired_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property DBUser_IsPasswordResetRequired As ZALRONOR.Common.DAL.Silos.DBUser_IsPasswordResetRequired.API
        Get
            If _dBUser_IsPasswordResetRequired Is Nothing Then _dBUser_IsPasswordResetRequired = New ZALRONOR.Common.DAL.Silos.DBUser_IsPasswordResetRequired.API(Me.DBConnection.AppDbCredentials)
            _dBUser_IsPasswordResetRequired_IsInstantiated = True
            Return _dBUser_IsPasswordResetRequired
        End Get
    End Property

    Public ReadOnly Property DBUser_IsTemporaryPassword_IsInstantiated As Boolean
        Get
            Return _dBUser_IsTemporaryPassword_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property DBUser_IsTemporaryPassword As ZALRONOR.Common.DAL.Silos.DBUser_IsTemporaryPassword.API
        Get
            ' This is a repository. The IsTemporaryPassword property on the WinForms User class is
            ' a plain property and is not set by this getter.
            If _dBUser_IsTemporaryPassword Is Nothing Then _dBUser_IsTemporaryPassword = New ZALRONOR.Common.DAL.Silos.DBUser_IsTemporaryPassword.API(Me.DBConnection.AppDbCredentials)
            _dBUser_IsTemporaryPassword_IsInstantiated = True
            Return _dBUser_IsTemporaryPassword
        End Get
    End Property

    Public ReadOnly Property DBUser_IsTwoFactorAuthenticatorEmailPending_IsInstantiated As Boolean
        Get
            Return _dBUser_IsTwoFactorAuthenticatorEmailPending_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property DBUser_IsTwoFactorAuthenticatorEmailPending As ZALRONOR.Common.DAL.Silos.DBUser_IsTwoFactorAuthenticatorEmailPending.API
        Get
            If _dBUser_IsTwoFactorAuthenticatorEmailPending Is Nothing Then _dBUser_IsTwoFactorAuthenticatorEmailPending = New ZALRONOR.Common.DAL.Silos.DBUser_IsTwoFactorAuthenticatorEmailPending.API(DBConnection.AppDbCredentials)
            _dBUser_IsTwoFactorAuthenticatorEmailPending_IsInstantiated = True
            Return _dBUser_IsTwoFactorAuthenticatorEmailPending
        End Get
    End Property

    Public ReadOnly Property DBUser_IsVerified_IsInstantiated As Boolean
        Get
            Return _dBUser_IsVerified_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property DBUser_IsVerified As ZALRONOR.Common.DAL.Silos.DBUser_IsVerified.API
        Get
            If _dBUser_IsVerified Is Nothing Then _dBUser_IsVerified = New ZALRONOR.Common.DAL.Silos.DBUser_IsVerified.API(Me.DBConnection.AppDbCredentials)
            _dBUser_IsVerified_IsInstantiated = True
            Return _dBUser_IsVerified
        End Get
    End Property

    Public ReadOnly Property DBUser_IsVerifyEmailPending_IsInstantiated As Boolean
        Get
            Return _dBUser_IsVerifyEmailPending_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property DBUser_IsVerifyEmailPending As ZALRONOR.Common.DAL.Silos.DBUser_IsVerifyEmailPending.API
        Get
            If _dBUser_IsVerifyEmailPending Is Nothing Then _dBUser_IsVerifyEmailPending = New ZALRONOR.Common.DAL.Silos.DBUser_IsVerifyEmailPending.API(DBConnection.AppDbCredentials)
            _dBUser_IsVerifyEmailPending_IsInstantiated = True
            Return _dBUser_IsVerifyEmailPending
        End Get
    End Property

    Public ReadOnly Property DBUser_List_IsInstantiated As Boolean
        Get
            Return _dBUser_List_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property DBUser_List As ZALRONOR.Common.DAL.Silos.DBUser_List.API
        Get
            ' DBUser_List and DBUser_SimpleList are distinct instances. A caller that reads both
            ' holds two repositories, each made once.
            If _dBUser_List Is Nothing Then _dBUser_List = New ZALRONOR.Common.DAL.Silos.DBUser_List.API(Me.DBConnection.AppDbCredentials)
            _dBUser_List_IsInstantiated = True
            Return _dBUser_List
        End Get
    End Property

    Public ReadOnly Property DBUser_Options_IsInstantiated As Boolean
        Get
            ' A True result means the DBUser_Options instance exists. It says nothing about
            ' whether any call has been made on it.
            Return _dBUser_Options_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property DBUser_Options As ZALRONOR.Common.DAL.Silos.DBUser_Options.API
        Get
            If _dBUser_Options Is Nothing Then _dBUser_Options = New ZALRONOR.Common.DAL.Silos.DBUser_Options.API(Me.DBConnection.AppDbCredentials)
            _dBUser_Options_IsInstantiated = True
            Return _dBUser_Options
        End Get
    End Property

    Public ReadOnly Property DBUser_PasswordResetEmailSent_IsInstantiated As Boolean
        Get
            Return _dBUser_PasswordResetEmailSent_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property DBUser_PasswordResetEmailSent As ZALRONOR.Common.DAL.Silos.DBUser_PasswordResetEmailSent.API
        Get
            ' The getter passes only the credentials to the DBUser_PasswordResetEmailSent
            ' constructor, with no user, id or flag.
            If _dBUser_PasswordResetEmailSent Is Nothing Then _dBUser_PasswordResetEmailSent = New ZALRONOR.Common.DAL.Silos.DBUser_PasswordResetEmailSent.API(Me.DBConnection.AppDbCredentials)
            _dBUser_PasswordResetEmailSent_IsInstantiated = True
            Return _dBUser_PasswordResetEmailSent
        End Get
    End Property

    Public ReadOnly Property DBUser_PasswordResetRequired_IsInstantiated As Boolean
        Get
            Return _dBUser_PasswordResetRequired_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property DBUser_PasswordResetRequired As ZALRONOR.Common.DAL.Silos.DBUser_PasswordResetRequired.API
        Get
            If _dBUser_PasswordResetRequired Is Nothing Then _dBUser_PasswordResetRequired = New ZALRONOR.Common.DAL.Silos.DBUser_PasswordResetRequired.API(Me.DBConnection.AppDbCredentials)
            _dBUser_PasswordResetRequired_IsInstantiated = True
            Return _dBUser_PasswordResetRequired
        End Get
    End Property

    Public ReadOnly Property DBUser_PasswordResetRequiredAll_IsInstantiated As Boolean
        Get
            Return _dBUser_PasswordResetRequiredAll_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property DBUser_PasswordResetRequiredAll As ZALRONOR.Common.DAL.Silos.DBUser_PasswordResetRequiredAll.API
        Get
            ' Reading the All variant creates nothing for DBUser_PasswordResetRequired and does
            ' not set its flag.
            If _dBUser_PasswordResetRequiredAll Is Nothing Then _dBUser_PasswordResetRequiredAll = New ZALRONOR.Common.DAL.Silos.DBUser_PasswordResetRequiredAll.API(Me.DBConnection.AppDbCredentials)
            _dBUser_PasswordResetRequiredAll_IsInstantiated = True
            Return _dBUser_PasswordResetRequiredAll
        End Get
    End Property

    Public ReadOnly Property DBUser_SimpleList_IsInstantiated As Boolean
        Get
            Return _dBUser_SimpleList_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property DBUser_SimpleList As ZALRONOR.Common.DAL.Silos.DBUser_SimpleList.API
        Get
            ' Written with DBConnection instead of Me.DBConnection. DBUser_SimpleList is built
            ' from the same property either way.
            If _dBUser_SimpleList Is Nothing Then _dBUser_SimpleList = New ZALRONOR.Common.DAL.Silos.DBUser_SimpleList.API(DBConnection.AppDbCredentials)
            _dBUser_SimpleList_IsInstantiated = True
            Return _dBUser_SimpleList
        End Get
    End Property

    Public ReadOnly Property DBUser_SqlLoginAgentPassword_IsInstantiated As Boolean
        Get
            Return _dBUser_SqlLoginAgentPassword_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Same first-read creation as the other DBUser_* repositories. It is built from
    ''' Me.DBConnection.AppDbCredentials like all of them, not from any separate credential.
    ''' </summary>
    Public ReadOnly Property DBUser_SqlLoginAgentPassword As ZALRONOR.Common.DAL.Silos.DBUser_SqlLoginAgentPassword.API
        Get
            If _dBUser_SqlLoginAgentPassword Is Nothing Then _dBUser_SqlLoginAgentPassword = New ZALRONOR.Common.DAL.Silos.DBUser_SqlLoginAgentPassword.API(Me.DBConnection.AppDbCredentials)
            _dBUser_SqlLoginAgentPassword_IsInstantiated = True
            Return _dBUser_SqlLoginAgentPassword
        End Get
    End Property

    Public ReadOnly Property DBUser_SQLServerList_IsInstantiated As Boolean
        Get
            Return _dBUser_SQLServerList_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property DBUser_SQLServerList As ZALRONOR.Common.DAL.Silos.DBUser_SQLServerList.API
        Get
            ' The SQLServerList repository is created from AppDbCredentials whether or not the
            ' connection was opened to master. OpenConn's master check affects only the DBProcData
            ' and Config reads.
            If _dBUser_SQLServerList Is Nothing Then _dBUser_SQLServerList = New ZALRONOR.Common.DAL.Silos.DBUser_SQLServerList.API(DBConnection.AppDbCredentials)
            _dBUser_SQLServerList_IsInstantiated = True
            Return _dBUser_SQLServerList
        End Get
    End Property

    Public ReadOnly Property DBUser_TwoFactorSentDateTime_IsInstantiated As Boolean
        Get
            Return _dBUser_TwoFactorSentDateTime_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property DBUser_TwoFactorSentDateTime As ZALRONOR.Common.DAL.Silos.DBUser_TwoFactorSentDateTime.API
        Get
            ' DBUser_TwoFactorSentDateTime and DBUser_IsNotTwoFactorSent are separate
            ' repositories. Reading either leaves the other's field and flag as they were.
            If _dBUser_TwoFactorSentDateTime Is Nothing Then _dBUser_TwoFactorSentDateTime = New ZALRONOR.Common.DAL.Silos.DBUser_TwoFactorSentDateTime.API(Me.DBConnection.AppDbCredentials)
            _dBUser_TwoFactorSentDateTime_IsInstantiated = True
            Return _dBUser_TwoFactorSentDateTime
        End Get
    End Property

    ''' <summary>
    ''' Returns the flag only. Reading it creates nothing.
    ''' </summary>
    Public ReadOnly Property DBUser_UnlockAccount_IsInstantiated As Boolean
        Get
            ' Nothing in the DBUser getter or any DBUser_* getter in this file writes this field,
            ' so reading them leaves the answer unchanged.
            Return _dBUser_UnlockAccount_IsInstantiated
        End Get
    End Property

#End Region

End Class
