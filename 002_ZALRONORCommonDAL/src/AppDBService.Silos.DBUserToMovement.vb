' Gives this service object one accessor per data-access API, each building its API object from
' DBConnection.AppDbCredentials the first time the property is read and caching it in a backing
' field, so later reads return that same instance. Each getter also sets a companion
' _IsInstantiated Boolean, and most accessors pair with a read-only property that returns that
' flag without creating anything. No accessor calls another, and the only input they share is
' DBConnection.AppDbCredentials, read once per API when it is created. A caller who wants to know
' whether an API was already requested must read the flag property before the matching getter,
' because reading the getter sets the flag.
Imports RalnoRo.ReportingClient
Imports ZALRONOR.Common.Models.Silos

Partial Public Class AppDBService

#Region " Silo Stubs "


#Region "   DBUser_UnlockAccount "

  ''' <summary>
  ''' Creation is guarded only by the Nothing test, so the API object is built with whatever
  ''' DBConnection.AppDbCredentials holds at the first read; a later change to those credentials
  ''' does not reach the instance cached here.
  ''' </summary>
  Public ReadOnly Property DBUser_UnlockAccount() As ZALRONOR.Common.DAL.Silos.DBUser_UnlockAccount.API
    Get
      ' Worked case: first read finds _dBUser_UnlockAccount is Nothing and constructs the API; a
      ' second read finds it set, skips construction and hands back the same object.
      If _dBUser_UnlockAccount Is Nothing Then _dBUser_UnlockAccount = New ZALRONOR.Common.DAL.Silos.DBUser_UnlockAccount.API(DBConnection.AppDbCredentials)
      ' The flag assignment sits outside the If, so it runs on every read and not just the
      ' creating one; it only ever writes True, and nothing in these accessors sets it back to
      ' False.
      _dBUser_UnlockAccount_IsInstantiated = True
      Return _dBUser_UnlockAccount
    End Get
  End Property

#End Region

#Region "   DBUser_VerifyCode "

  ''' <summary>
  ''' Reading this property never triggers construction, so it can be polled safely before deciding
  ''' whether to touch DBUser_VerifyCode; until the getter runs it reports the backing field's
  ''' initial value.
  ''' </summary>
  Public ReadOnly Property DBUser_VerifyCode_IsInstantiated() As Boolean
    Get
      Return _dBUser_VerifyCode_IsInstantiated
    End Get
  End Property
  ''' <summary>
  ''' Same lazy pattern: one API instance per service object for this name, built on demand with the
  ''' application database credentials.
  ''' </summary>
  Public ReadOnly Property DBUser_VerifyCode() As ZALRONOR.Common.DAL.Silos.DBUser_VerifyCode.API
    Get
      If _dBUser_VerifyCode Is Nothing Then _dBUser_VerifyCode = New ZALRONOR.Common.DAL.Silos.DBUser_VerifyCode.API(DBConnection.AppDbCredentials)
      ' Because the flag is set after the If and before the Return, it is True by the time the
      ' caller receives the instance, whether this read created it or reused it.
      _dBUser_VerifyCode_IsInstantiated = True
      Return _dBUser_VerifyCode
    End Get
  End Property

#End Region

#Region "   DBUser_VerifyEmailSentDateTime "

  ''' <summary>
  ''' Flag property for DBUser_VerifyEmailSentDateTime; it turns True only after some caller has
  ''' read the accessor below, not when the service object itself is constructed.
  ''' </summary>
  Public ReadOnly Property DBUser_VerifyEmailSentDateTime_IsInstantiated() As Boolean
    Get
      Return _dBUser_VerifyEmailSentDateTime_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property DBUser_VerifyEmailSentDateTime() As ZALRONOR.Common.DAL.Silos.DBUser_VerifyEmailSentDateTime.API
    Get
      ' The Nothing check is the only thing preventing a second construction; if the field were
      ' cleared elsewhere, the next read would build a fresh API, again from the current
      ' credentials.
      If _dBUser_VerifyEmailSentDateTime Is Nothing Then _dBUser_VerifyEmailSentDateTime = New ZALRONOR.Common.DAL.Silos.DBUser_VerifyEmailSentDateTime.API(DBConnection.AppDbCredentials)
      _dBUser_VerifyEmailSentDateTime_IsInstantiated = True
      Return _dBUser_VerifyEmailSentDateTime
    End Get
  End Property

#End Region

#Region "   DBUserPassword "

  ''' <summary>
  ''' Returns the DBUserPassword flag without side effects, letting callers see whether this API was
  ''' ever requested on this service object.
  ''' </summary>
  Public ReadOnly Property DBUserPassword_IsInstantiated() As Boolean
    Get
      Return _dBUserPassword_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property DBUserPassword() As ZALRONOR.Common.DAL.Silos.DBUserPassword.API
    Get
      ' The password API is created lazily like the others, so constructing AppDbService does not
      ' open or prepare anything for it until this property is first read.
      If _dBUserPassword Is Nothing Then _dBUserPassword = New ZALRONOR.Common.DAL.Silos.DBUserPassword.API(DBConnection.AppDbCredentials)
      _dBUserPassword_IsInstantiated = True
      Return _dBUserPassword
    End Get
  End Property

#End Region

#Region "   DBUserPermission "

  ''' <summary>
  ''' Reports whether DBUserPermission has been read at least once; it does not show whether the API
  ''' did any work after being returned.
  ''' </summary>
  Public ReadOnly Property DBUserPermission_IsInstantiated() As Boolean
    Get
      Return _dBUserPermission_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property DBUserPermission() As ZALRONOR.Common.DAL.Silos.DBUserPermission.API
    Get
      ' First read builds the API and stores it; every later read returns the cached object, so
      ' any state it keeps lives as long as this service object.
      If _dBUserPermission Is Nothing Then _dBUserPermission = New ZALRONOR.Common.DAL.Silos.DBUserPermission.API(DBConnection.AppDbCredentials)
      _dBUserPermission_IsInstantiated = True
      Return _dBUserPermission
    End Get
  End Property

#End Region

#Region "   DBUserRole "

  ''' <summary>
  ''' Flag for DBUserRole; reading it before and after a block of work shows whether that work
  ''' touched the role API.
  ''' </summary>
  Public ReadOnly Property DBUserRole_IsInstantiated() As Boolean
    Get
      Return _dBUserRole_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property DBUserRole() As ZALRONOR.Common.DAL.Silos.DBUserRole.API
    Get
      ' Example: if DBUserRole_IsInstantiated is False, one read here makes it True and fills
      ' _dBUserRole, and the flag then stays True for the rest of this object's life.
      If _dBUserRole Is Nothing Then _dBUserRole = New ZALRONOR.Common.DAL.Silos.DBUserRole.API(DBConnection.AppDbCredentials)
      _dBUserRole_IsInstantiated = True
      Return _dBUserRole
    End Get
  End Property

#End Region

#Region "   DBUserRoleSecurity "

  ''' <summary>
  ''' Side-effect-free check for DBUserRoleSecurity, paired with the lazy accessor that follows.
  ''' </summary>
  Public ReadOnly Property DBUserRoleSecurity_IsInstantiated() As Boolean
    Get
      Return _dBUserRoleSecurity_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property DBUserRoleSecurity() As ZALRONOR.Common.DAL.Silos.DBUserRoleSecurity.API
    Get
      ' Each security-related accessor has its own field and flag, so reading DBUserRoleSecurity
      ' does not create or flag the _IsFullAccess, _List or _Refresh variants.
      If _dBUserRoleSecurity Is Nothing Then _dBUserRoleSecurity = New ZALRONOR.Common.DAL.Silos.DBUserRoleSecurity.API(DBConnection.AppDbCredentials)
      _dBUserRoleSecurity_IsInstantiated = True
      Return _dBUserRoleSecurity
    End Get
  End Property

#End Region

#Region "   DBUserRoleSecurity_IsFullAccess "

  ''' <summary>
  ''' Separate flag from DBUserRoleSecurity_IsInstantiated; the two change independently because
  ''' each is set only by its own getter.
  ''' </summary>
  Public ReadOnly Property DBUserRoleSecurity_IsFullAccess_IsInstantiated() As Boolean
    Get
      Return _dBUserRoleSecurity_IsFullAccess_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property DBUserRoleSecurity_IsFullAccess() As ZALRONOR.Common.DAL.Silos.DBUserRoleSecurity_IsFullAccess.API
    Get
      ' Constructed with the same DBConnection.AppDbCredentials as every other accessor here;
      ' there is no per-API credential choice.
      If _dBUserRoleSecurity_IsFullAccess Is Nothing Then _dBUserRoleSecurity_IsFullAccess = New ZALRONOR.Common.DAL.Silos.DBUserRoleSecurity_IsFullAccess.API(DBConnection.AppDbCredentials)
      _dBUserRoleSecurity_IsFullAccess_IsInstantiated = True
      Return _dBUserRoleSecurity_IsFullAccess
    End Get
  End Property

#End Region

#Region "   DBUserRoleSecurity_List "

  ''' <summary>
  ''' Reports only whether DBUserRoleSecurity_List was requested, not how many times, since repeated
  ''' reads set the same True value.
  ''' </summary>
  Public ReadOnly Property DBUserRoleSecurity_List_IsInstantiated() As Boolean
    Get
      Return _dBUserRoleSecurity_List_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property DBUserRoleSecurity_List() As ZALRONOR.Common.DAL.Silos.DBUserRoleSecurity_List.API
    Get
      ' The cached List API is reused across calls, so two callers reading this property get the
      ' same object rather than separate ones.
      If _dBUserRoleSecurity_List Is Nothing Then _dBUserRoleSecurity_List = New ZALRONOR.Common.DAL.Silos.DBUserRoleSecurity_List.API(DBConnection.AppDbCredentials)
      _dBUserRoleSecurity_List_IsInstantiated = True
      Return _dBUserRoleSecurity_List
    End Get
  End Property

#End Region

#Region "   DBUserRoleSecurity_Refresh "

  ''' <summary>
  ''' Flag for the refresh accessor, readable without building the refresh API.
  ''' </summary>
  Public ReadOnly Property DBUserRoleSecurity_Refresh_IsInstantiated() As Boolean
    Get
      Return _dBUserRoleSecurity_Refresh_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property DBUserRoleSecurity_Refresh() As ZALRONOR.Common.DAL.Silos.DBUserRoleSecurity_Refresh.API
    Get
      ' As with the other getters, construction happens inside the property getter, so an
      ' exception from the API constructor surfaces at the first read here and leaves the field
      ' Nothing, making the next read try again.
      If _dBUserRoleSecurity_Refresh Is Nothing Then _dBUserRoleSecurity_Refresh = New ZALRONOR.Common.DAL.Silos.DBUserRoleSecurity_Refresh.API(DBConnection.AppDbCredentials)
      ' This line is reached only if construction succeeded or the field was already set, so the
      ' flag is never True for a failed first construction.
      _dBUserRoleSecurity_Refresh_IsInstantiated = True
      Return _dBUserRoleSecurity_Refresh
    End Get
  End Property

#End Region

#Region "   DBWebCacheExpiry "

  ''' <summary>
  ''' Flag for DBWebCacheExpiry; it tracks requests for the API object, not anything about cache
  ''' contents.
  ''' </summary>
  Public ReadOnly Property DBWebCacheExpiry_IsInstantiated() As Boolean
    Get
      Return _dBWebCacheExpiry_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property DBWebCacheExpiry() As ZALRONOR.Common.DAL.Silos.DBWebCacheExpiry.API
    Get
      ' Built on first access with the application credentials; later reads bypass the constructor
      ' entirely.
      If _dBWebCacheExpiry Is Nothing Then _dBWebCacheExpiry = New ZALRONOR.Common.DAL.Silos.DBWebCacheExpiry.API(DBConnection.AppDbCredentials)
      _dBWebCacheExpiry_IsInstantiated = True
      Return _dBWebCacheExpiry
    End Get
  End Property

#End Region

#Region "   DeliveryStatus "

  ''' <summary>
  ''' Returns the DeliveryStatus flag without side effects.
  ''' </summary>
  Public ReadOnly Property DeliveryStatus_IsInstantiated() As Boolean
    Get
      Return _deliveryStatus_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property DeliveryStatus() As ZALRONOR.Common.DAL.Silos.DeliveryStatus.API
    Get
      ' One cached DeliveryStatus API per service object, created on the first read of this
      ' property.
      If _deliveryStatus Is Nothing Then _deliveryStatus = New ZALRONOR.Common.DAL.Silos.DeliveryStatus.API(DBConnection.AppDbCredentials)
      _deliveryStatus_IsInstantiated = True
      Return _deliveryStatus
    End Get
  End Property

#End Region

#Region "   DimensionType "

  ''' <summary>
  ''' Flag for DimensionType, True once the accessor below has been read.
  ''' </summary>
  Public ReadOnly Property DimensionType_IsInstantiated() As Boolean
    Get
      Return _dimensionType_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property DimensionType() As ZALRONOR.Common.DAL.Silos.DimensionType.API
    Get
      ' Lazy construction keeps services that never use DimensionType from paying for creating its
      ' API.
      If _dimensionType Is Nothing Then _dimensionType = New ZALRONOR.Common.DAL.Silos.DimensionType.API(DBConnection.AppDbCredentials)
      _dimensionType_IsInstantiated = True
      Return _dimensionType
    End Get
  End Property

#End Region

#Region "   DropAllFunctions "

  ''' <summary>
  ''' Lets a caller see whether DropAllFunctions was ever requested, without creating it by asking.
  ''' </summary>
  Public ReadOnly Property DropAllFunctions_IsInstantiated() As Boolean
    Get
      Return _dropAllFunctions_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property DropAllFunctions() As ZALRONOR.Common.DAL.Silos.DropAllFunctions.API
    Get
      ' Reading this property only returns the API object; nothing here runs any operation on it.
      If _dropAllFunctions Is Nothing Then _dropAllFunctions = New ZALRONOR.Common.DAL.Silos.DropAllFunctions.API(DBConnection.AppDbCredentials)
      _dropAllFunctions_IsInstantiated = True
      Return _dropAllFunctions
    End Get
  End Property

#End Region

#Region "   EndClient "

  ''' <summary>
  ''' Flag for EndClient, set only by the EndClient getter.
  ''' </summary>
  Public ReadOnly Property EndClient_IsInstantiated() As Boolean
    Get
      Return _endClient_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property EndClient() As ZALRONOR.Common.DAL.Silos.EndClient.API
    Get
      ' First read constructs with DBConnection.AppDbCredentials; the instance is then shared by
      ' every later reader of this service.
      If _endClient Is Nothing Then _endClient = New ZALRONOR.Common.DAL.Silos.EndClient.API(DBConnection.AppDbCredentials)
      _endClient_IsInstantiated = True
      Return _endClient
    End Get
  End Property

#End Region

#Region "   ErrorLog "

  ''' <summary>
  ''' ErrorLog flag; checking it is how to tell whether any error-log API exists on this service
  ''' object.
  ''' </summary>
  Public ReadOnly Property ErrorLog_IsInstantiated() As Boolean
    Get
      Return _errorLog_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property ErrorLog() As ZALRONOR.Common.DAL.Silos.ErrorLog.API
    Get
      ' Each ErrorLog variant below keeps its own field, so reading ErrorLog does not create the
      ' overnight, retry or SQL timeout APIs.
      If _errorLog Is Nothing Then _errorLog = New ZALRONOR.Common.DAL.Silos.ErrorLog.API(DBConnection.AppDbCredentials)
      _errorLog_IsInstantiated = True
      Return _errorLog
    End Get
  End Property

#End Region

#Region "   ErrorLog_Overnight "

  ''' <summary>
  ''' Independent of ErrorLog_IsInstantiated; each flag changes only through its own getter.
  ''' </summary>
  Public ReadOnly Property ErrorLog_Overnight_IsInstantiated() As Boolean
    Get
      Return _errorLog_Overnight_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property ErrorLog_Overnight() As ZALRONOR.Common.DAL.Silos.ErrorLog_Overnight.API
    Get
      ' Same create-once rule; the overnight API is built only when first asked for.
      If _errorLog_Overnight Is Nothing Then _errorLog_Overnight = New ZALRONOR.Common.DAL.Silos.ErrorLog_Overnight.API(DBConnection.AppDbCredentials)
      _errorLog_Overnight_IsInstantiated = True
      Return _errorLog_Overnight
    End Get
  End Property

#End Region

#Region "   ErrorLog_Retry "

  ''' <summary>
  ''' Flag for ErrorLog_Retry, readable before deciding whether to touch the retry API.
  ''' </summary>
  Public ReadOnly Property ErrorLog_Retry_IsInstantiated() As Boolean
    Get
      Return _errorLog_Retry_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property ErrorLog_Retry() As ZALRONOR.Common.DAL.Silos.ErrorLog_Retry.API
    Get
      ' Cached after first read, so repeated reads inside the same service return one shared retry
      ' API.
      If _errorLog_Retry Is Nothing Then _errorLog_Retry = New ZALRONOR.Common.DAL.Silos.ErrorLog_Retry.API(DBConnection.AppDbCredentials)
      _errorLog_Retry_IsInstantiated = True
      Return _errorLog_Retry
    End Get
  End Property

  ''' <summary>
  ''' Side-effect-free flag for the SQL timeout list API; it follows the same rule as the
  ''' parenthesised flag properties even though it is declared without parentheses.
  ''' </summary>
  Public ReadOnly Property ErrorLog_SQLTimeoutList_IsInstantiated As Boolean
    Get
      Return _errorLog_SQLTimeoutList_IsInstantiated
    End Get
  End Property

  Public ReadOnly Property ErrorLog_SQLTimeoutList As ZALRONOR.Common.DAL.Silos.ErrorLog_SQLTimeoutList.API
    Get
      ' Lazily built with the application credentials; the missing parentheses on the property
      ' change nothing about how callers read it.
      If _errorLog_SQLTimeoutList Is Nothing Then _errorLog_SQLTimeoutList = New ZALRONOR.Common.DAL.Silos.ErrorLog_SQLTimeoutList.API(DBConnection.AppDbCredentials)
      _errorLog_SQLTimeoutList_IsInstantiated = True
      Return _errorLog_SQLTimeoutList
    End Get
  End Property

  ''' <summary>
  ''' Flag for the SQL timeout alert text API, separate from the timeout list flag above.
  ''' </summary>
  Public ReadOnly Property ErrorLog_SQLTimeoutAlertText_IsInstantiated As Boolean
    Get
      Return _errorLog_SQLTimeoutAlertText_IsInstantiated
    End Get
  End Property

  Public ReadOnly Property ErrorLog_SQLTimeoutAlertText As ZALRONOR.Common.DAL.Silos.ErrorLog_SQLTimeoutAlertText.API
    Get
      ' Constructed on first read and reused afterwards, independent of ErrorLog_SQLTimeoutList.
      If _errorLog_SQLTimeoutAlertText Is Nothing Then _errorLog_SQLTimeoutAlertText = New ZALRONOR.Common.DAL.Silos.ErrorLog_SQLTimeoutAlertText.API(DBConnection.AppDbCredentials)
      _errorLog_SQLTimeoutAlertText_IsInstantiated = True
      Return _errorLog_SQLTimeoutAlertText
    End Get
  End Property

#End Region

#Region "   ErrorType "

  ''' <summary>
  ''' Reports whether ErrorType has been requested on this service object.
  ''' </summary>
  Public ReadOnly Property ErrorType_IsInstantiated() As Boolean
    Get
      Return _errorType_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property ErrorType() As ZALRONOR.Common.DAL.Silos.ErrorType.API
    Get
      ' One ErrorType API per service object, built from DBConnection.AppDbCredentials when first
      ' read.
      If _errorType Is Nothing Then _errorType = New ZALRONOR.Common.DAL.Silos.ErrorType.API(DBConnection.AppDbCredentials)
      _errorType_IsInstantiated = True
      Return _errorType
    End Get
  End Property

#End Region

#Region "   EventLog "

  ''' <summary>
  ''' EventLog flag; like the others it stays True once set.
  ''' </summary>
  Public ReadOnly Property EventLog_IsInstantiated() As Boolean
    Get
      Return _eventLog_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property EventLog() As ZALRONOR.Common.DAL.Silos.EventLog.API
    Get
      ' The event log variants below each have their own cached instance; reading EventLog creates
      ' only this one.
      If _eventLog Is Nothing Then _eventLog = New ZALRONOR.Common.DAL.Silos.EventLog.API(DBConnection.AppDbCredentials)
      _eventLog_IsInstantiated = True
      Return _eventLog
    End Get
  End Property

#End Region

#Region "   EventLog_AutoComplete "

  ''' <summary>
  ''' Flag for the auto-complete event log API.
  ''' </summary>
  Public ReadOnly Property EventLog_AutoComplete_IsInstantiated() As Boolean
    Get
      Return _eventLog_AutoComplete_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property EventLog_AutoComplete() As ZALRONOR.Common.DAL.Silos.EventLog_AutoComplete.API
    Get
      ' Built on demand; until then _eventLog_AutoComplete stays Nothing.
      If _eventLog_AutoComplete Is Nothing Then _eventLog_AutoComplete = New ZALRONOR.Common.DAL.Silos.EventLog_AutoComplete.API(DBConnection.AppDbCredentials)
      _eventLog_AutoComplete_IsInstantiated = True
      Return _eventLog_AutoComplete
    End Get
  End Property

#End Region

#Region "   EventLog_Complete "

  ''' <summary>
  ''' Independent flag for EventLog_Complete.
  ''' </summary>
  Public ReadOnly Property EventLog_Complete_IsInstantiated() As Boolean
    Get
      Return _eventLog_Complete_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property EventLog_Complete() As ZALRONOR.Common.DAL.Silos.EventLog_Complete.API
    Get
      ' Same lazy pattern, so the first caller fixes which credentials this instance uses.
      If _eventLog_Complete Is Nothing Then _eventLog_Complete = New ZALRONOR.Common.DAL.Silos.EventLog_Complete.API(DBConnection.AppDbCredentials)
      _eventLog_Complete_IsInstantiated = True
      Return _eventLog_Complete
    End Get
  End Property

#End Region

#Region "   EventLog_DeploymentList "

  ''' <summary>
  ''' Flag for EventLog_DeploymentList, readable without creating the API.
  ''' </summary>
  Public ReadOnly Property EventLog_DeploymentList_IsInstantiated() As Boolean
    Get
      Return _eventLog_DeploymentList_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property EventLog_DeploymentList() As ZALRONOR.Common.DAL.Silos.EventLog_DeploymentList.API
    Get
      ' Cached after first construction; later reads return the stored reference unchanged.
      If _eventLog_DeploymentList Is Nothing Then _eventLog_DeploymentList = New ZALRONOR.Common.DAL.Silos.EventLog_DeploymentList.API(DBConnection.AppDbCredentials)
      _eventLog_DeploymentList_IsInstantiated = True
      Return _eventLog_DeploymentList
    End Get
  End Property

#End Region

#Region "   EventLog_List "

  ''' <summary>
  ''' Reports whether EventLog_List was requested.
  ''' </summary>
  Public ReadOnly Property EventLog_List_IsInstantiated() As Boolean
    Get
      Return _eventLog_List_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property EventLog_List() As ZALRONOR.Common.DAL.Silos.EventLog_List.API
    Get
      ' First read constructs, later reads reuse; there is no path in this getter that replaces an
      ' existing instance.
      If _eventLog_List Is Nothing Then _eventLog_List = New ZALRONOR.Common.DAL.Silos.EventLog_List.API(DBConnection.AppDbCredentials)
      _eventLog_List_IsInstantiated = True
      Return _eventLog_List
    End Get
  End Property

#End Region

#Region "   EventLog_Notes "

  ''' <summary>
  ''' Flag for EventLog_Notes.
  ''' </summary>
  Public ReadOnly Property EventLog_Notes_IsInstantiated() As Boolean
    Get
      Return _eventLog_Notes_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property EventLog_Notes() As ZALRONOR.Common.DAL.Silos.EventLog_Notes.API
    Get
      ' Lazy creation with the application credentials, following the same rule as the other event
      ' log accessors.
      If _eventLog_Notes Is Nothing Then _eventLog_Notes = New ZALRONOR.Common.DAL.Silos.EventLog_Notes.API(DBConnection.AppDbCredentials)
      _eventLog_Notes_IsInstantiated = True
      Return _eventLog_Notes
    End Get
  End Property

#End Region

#Region "   EventLog_Overnight "

  ''' <summary>
  ''' Flag for the overnight event log API, independent of EventLog_IsInstantiated.
  ''' </summary>
  Public ReadOnly Property EventLog_Overnight_IsInstantiated() As Boolean
    Get
      Return _eventLog_Overnight_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property EventLog_Overnight() As ZALRONOR.Common.DAL.Silos.EventLog_Overnight.API
    Get
      ' Created on first read and then reused by every caller of this service object.
      If _eventLog_Overnight Is Nothing Then _eventLog_Overnight = New ZALRONOR.Common.DAL.Silos.EventLog_Overnight.API(DBConnection.AppDbCredentials)
      _eventLog_Overnight_IsInstantiated = True
      Return _eventLog_Overnight
    End Get
  End Property

#End Region

#Region "   EventStatus "

  ''' <summary>
  ''' EventStatus flag, set only by the getter below.
  ''' </summary>
  Public ReadOnly Property EventStatus_IsInstantiated() As Boolean
    Get
      Return _eventStatus_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property EventStatus() As ZALRONOR.Common.DAL.Silos.EventStatus.API
    Get
      ' Constructed once per service object when first needed.
      If _eventStatus Is Nothing Then _eventStatus = New ZALRONOR.Common.DAL.Silos.EventStatus.API(DBConnection.AppDbCredentials)
      _eventStatus_IsInstantiated = True
      Return _eventStatus
    End Get
  End Property

#End Region

#Region "   HourOfDay "

  ''' <summary>
  ''' Flag for HourOfDay.
  ''' </summary>
  Public ReadOnly Property HourOfDay_IsInstantiated() As Boolean
    Get
      Return _hourOfDay_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property HourOfDay() As ZALRONOR.Common.DAL.Silos.HourOfDay.API
    Get
      ' Lazily built and cached; reading the flag above first avoids creating it just to check.
      If _hourOfDay Is Nothing Then _hourOfDay = New ZALRONOR.Common.DAL.Silos.HourOfDay.API(DBConnection.AppDbCredentials)
      _hourOfDay_IsInstantiated = True
      Return _hourOfDay
    End Get
  End Property

#End Region

#Region "   ItemType "

  ''' <summary>
  ''' Flag for ItemType.
  ''' </summary>
  Public ReadOnly Property ItemType_IsInstantiated() As Boolean
    Get
      Return _itemType_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property ItemType() As ZALRONOR.Common.DAL.Silos.ItemType.API
    Get
      ' Same guard: construction only while _itemType is Nothing.
      If _itemType Is Nothing Then _itemType = New ZALRONOR.Common.DAL.Silos.ItemType.API(DBConnection.AppDbCredentials)
      _itemType_IsInstantiated = True
      Return _itemType
    End Get
  End Property

#End Region

#Region "   Job "

  ''' <summary>
  ''' Job flag; the many Job_ accessors below each keep their own flag, so this one covers only the
  ''' Job API.
  ''' </summary>
  Public ReadOnly Property Job_IsInstantiated() As Boolean
    Get
      Return _job_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property Job() As ZALRONOR.Common.DAL.Silos.Job.API
    Get
      ' Reading Job creates only the Job API; Job_Cancel, Job_Copy and the rest stay Nothing until
      ' read themselves.
      If _job Is Nothing Then _job = New ZALRONOR.Common.DAL.Silos.Job.API(DBConnection.AppDbCredentials)
      _job_IsInstantiated = True
      Return _job
    End Get
  End Property

#End Region

#Region "   Job_ByPurchaseOrder "

  Public ReadOnly Property Job_ByPurchaseOrder_IsInstantiated() As Boolean
    Get
      Return _job_ByPurchaseOrder_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property Job_ByPurchaseOrder() As ZALRONOR.Common.DAL.Silos.Job_ByPurchaseOrder.API
    Get
      ' Built on demand like the others and then shared by every reader.
      If _job_ByPurchaseOrder Is Nothing Then _job_ByPurchaseOrder = New ZALRONOR.Common.DAL.Silos.Job_ByPurchaseOrder.API(DBConnection.AppDbCredentials)
      _job_ByPurchaseOrder_IsInstantiated = True
      Return _job_ByPurchaseOrder
    End Get
  End Property

#End Region

#Region "   Job_CalcTotals "

  Public ReadOnly Property Job_CalcTotals_IsInstantiated() As Boolean
    Get
      Return _job_CalcTotals_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property Job_CalcTotals() As ZALRONOR.Common.DAL.Silos.Job_CalcTotals.API
    Get
      ' Cached on first read; no totals are computed by reading this property, which only returns
      ' the API object.
      If _job_CalcTotals Is Nothing Then _job_CalcTotals = New ZALRONOR.Common.DAL.Silos.Job_CalcTotals.API(DBConnection.AppDbCredentials)
      _job_CalcTotals_IsInstantiated = True
      Return _job_CalcTotals
    End Get
  End Property

#End Region

#Region "   Job_Cancel "

  Public ReadOnly Property Job_Cancel_IsInstantiated() As Boolean
    Get
      Return _job_Cancel_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property Job_Cancel() As ZALRONOR.Common.DAL.Silos.Job_Cancel.API
    Get
      ' Returning the API performs no cancellation; reading this getter only constructs or fetches
      ' the object.
      If _job_Cancel Is Nothing Then _job_Cancel = New ZALRONOR.Common.DAL.Silos.Job_Cancel.API(DBConnection.AppDbCredentials)
      _job_Cancel_IsInstantiated = True
      Return _job_Cancel
    End Get
  End Property

#End Region

#Region "   Job_Copy "

  Public ReadOnly Property Job_Copy_IsInstantiated() As Boolean
    Get
      Return _job_Copy_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property Job_Copy() As ZALRONOR.Common.DAL.Silos.Job_Copy.API
    Get
      ' Lazy creation with the shared credentials, then reuse.
      If _job_Copy Is Nothing Then _job_Copy = New ZALRONOR.Common.DAL.Silos.Job_Copy.API(DBConnection.AppDbCredentials)
      _job_Copy_IsInstantiated = True
      Return _job_Copy
    End Get
  End Property

#End Region

#Region "   Job_Cost "

  Public ReadOnly Property Job_Cost_IsInstantiated() As Boolean
    Get
      Return _job_Cost_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property Job_Cost() As ZALRONOR.Common.DAL.Silos.Job_Cost.API
    Get
      ' Same pattern; the flag above becomes True after the first read here.
      If _job_Cost Is Nothing Then _job_Cost = New ZALRONOR.Common.DAL.Silos.Job_Cost.API(DBConnection.AppDbCredentials)
      _job_Cost_IsInstantiated = True
      Return _job_Cost
    End Get
  End Property

#End Region

#Region "   Job_CostSummary "

  Public ReadOnly Property Job_CostSummary_IsInstantiated() As Boolean
    Get
      Return _job_CostSummary_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property Job_CostSummary() As ZALRONOR.Common.DAL.Silos.Job_CostSummary.API
    Get
      ' One instance per service object, built when first requested.
      If _job_CostSummary Is Nothing Then _job_CostSummary = New ZALRONOR.Common.DAL.Silos.Job_CostSummary.API(DBConnection.AppDbCredentials)
      _job_CostSummary_IsInstantiated = True
      Return _job_CostSummary
    End Get
  End Property

#End Region

#Region "   Job_CreateFromQuote "

  Public ReadOnly Property Job_CreateFromQuote_IsInstantiated() As Boolean
    Get
      Return _job_CreateFromQuote_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property Job_CreateFromQuote() As ZALRONOR.Common.DAL.Silos.Job_CreateFromQuote.API
    Get
      ' Reading this property does not act on any quote; it only yields the cached API.
      If _job_CreateFromQuote Is Nothing Then _job_CreateFromQuote = New ZALRONOR.Common.DAL.Silos.Job_CreateFromQuote.API(DBConnection.AppDbCredentials)
      _job_CreateFromQuote_IsInstantiated = True
      Return _job_CreateFromQuote
    End Get
  End Property

#End Region

#Region "   Job_Editor "

  Public ReadOnly Property Job_Editor_IsInstantiated() As Boolean
    Get
      Return _job_Editor_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property Job_Editor() As ZALRONOR.Common.DAL.Silos.Job_Editor.API
    Get
      ' Constructed on first read with DBConnection.AppDbCredentials.
      If _job_Editor Is Nothing Then _job_Editor = New ZALRONOR.Common.DAL.Silos.Job_Editor.API(DBConnection.AppDbCredentials)
      _job_Editor_IsInstantiated = True
      Return _job_Editor
    End Get
  End Property

#End Region

#Region "   Job_List "

  Public ReadOnly Property Job_List_IsInstantiated() As Boolean
    Get
      Return _job_List_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property Job_List() As ZALRONOR.Common.DAL.Silos.Job_List.API
    Get
      ' Cached instance reused on every later read.
      If _job_List Is Nothing Then _job_List = New ZALRONOR.Common.DAL.Silos.Job_List.API(DBConnection.AppDbCredentials)
      _job_List_IsInstantiated = True
      Return _job_List
    End Get
  End Property

#End Region

#Region "   Job_MarkAsComplete "

  Public ReadOnly Property Job_MarkAsComplete_IsInstantiated() As Boolean
    Get
      Return _job_MarkAsComplete_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property Job_MarkAsComplete() As ZALRONOR.Common.DAL.Silos.Job_MarkAsComplete.API
    Get
      ' Fetching this API marks nothing complete by itself; only the flag and backing field
      ' change.
      If _job_MarkAsComplete Is Nothing Then _job_MarkAsComplete = New ZALRONOR.Common.DAL.Silos.Job_MarkAsComplete.API(DBConnection.AppDbCredentials)
      _job_MarkAsComplete_IsInstantiated = True
      Return _job_MarkAsComplete
    End Get
  End Property

#End Region

#Region "   Job_SimpleList "

  Public ReadOnly Property Job_SimpleList_IsInstantiated() As Boolean
    Get
      Return _job_SimpleList_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property Job_SimpleList() As ZALRONOR.Common.DAL.Silos.Job_SimpleList.API
    Get
      ' Lazy, create-once accessor like Job_List but with its own field and flag.
      If _job_SimpleList Is Nothing Then _job_SimpleList = New ZALRONOR.Common.DAL.Silos.Job_SimpleList.API(DBConnection.AppDbCredentials)
      _job_SimpleList_IsInstantiated = True
      Return _job_SimpleList
    End Get
  End Property

#End Region

#Region "   Job_UnMarkAsComplete "

  Public ReadOnly Property Job_UnMarkAsComplete_IsInstantiated() As Boolean
    Get
      Return _job_UnMarkAsComplete_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property Job_UnMarkAsComplete() As ZALRONOR.Common.DAL.Silos.Job_UnMarkAsComplete.API
    Get
      ' Independent of Job_MarkAsComplete; each has its own cached API and flag.
      If _job_UnMarkAsComplete Is Nothing Then _job_UnMarkAsComplete = New ZALRONOR.Common.DAL.Silos.Job_UnMarkAsComplete.API(DBConnection.AppDbCredentials)
      _job_UnMarkAsComplete_IsInstantiated = True
      Return _job_UnMarkAsComplete
    End Get
  End Property

#End Region

#Region "   JobItem "

  Public ReadOnly Property JobItem_IsInstantiated() As Boolean
    Get
      Return _jobItem_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property JobItem() As ZALRONOR.Common.DAL.Silos.JobItem.API
    Get
      ' JobItem API, created when first read and reused afterwards.
      If _jobItem Is Nothing Then _jobItem = New ZALRONOR.Common.DAL.Silos.JobItem.API(DBConnection.AppDbCredentials)
      _jobItem_IsInstantiated = True
      Return _jobItem
    End Get
  End Property

#End Region

#Region "   JobItem_Report "

  Public ReadOnly Property JobItem_Report_IsInstantiated() As Boolean
    Get
      Return _jobItem_Report_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property JobItem_Report() As ZALRONOR.Common.DAL.Silos.JobItem_Report.API
    Get
      ' Same create-once rule for the JobItem report API.
      If _jobItem_Report Is Nothing Then _jobItem_Report = New ZALRONOR.Common.DAL.Silos.JobItem_Report.API(DBConnection.AppDbCredentials)
      _jobItem_Report_IsInstantiated = True
      Return _jobItem_Report
    End Get
  End Property

#End Region

#Region "   JobOption "

  Public ReadOnly Property JobOption_IsInstantiated() As Boolean
    Get
      Return _jobOption_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property JobOption() As ZALRONOR.Common.DAL.Silos.JobOption.API
    Get
      ' Built on first access with the shared credentials.
      If _jobOption Is Nothing Then _jobOption = New ZALRONOR.Common.DAL.Silos.JobOption.API(DBConnection.AppDbCredentials)
      _jobOption_IsInstantiated = True
      Return _jobOption
    End Get
  End Property

#End Region

#Region "   JobProduct "

  Public ReadOnly Property JobProduct_IsInstantiated() As Boolean
    Get
      Return _jobProduct_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property JobProduct() As ZALRONOR.Common.DAL.Silos.JobProduct.API
    Get
      ' The JobProduct variants below are separate instances; reading this one creates only the
      ' JobProduct API.
      If _jobProduct Is Nothing Then _jobProduct = New ZALRONOR.Common.DAL.Silos.JobProduct.API(DBConnection.AppDbCredentials)
      _jobProduct_IsInstantiated = True
      Return _jobProduct
    End Get
  End Property

#End Region

#Region "   JobProduct_Required "

  Public ReadOnly Property JobProduct_Required_IsInstantiated() As Boolean
    Get
      Return _jobProduct_Required_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property JobProduct_Required() As ZALRONOR.Common.DAL.Silos.JobProduct_Required.API
    Get
      ' Lazy creation, independent of the other JobProduct accessors.
      If _jobProduct_Required Is Nothing Then _jobProduct_Required = New ZALRONOR.Common.DAL.Silos.JobProduct_Required.API(DBConnection.AppDbCredentials)
      _jobProduct_Required_IsInstantiated = True
      Return _jobProduct_Required
    End Get
  End Property

#End Region

#Region "   JobProduct_StockRequiredList "

  Public ReadOnly Property JobProduct_StockRequiredList_IsInstantiated() As Boolean
    Get
      Return _jobProduct_StockRequiredList_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property JobProduct_StockRequiredList() As ZALRONOR.Common.DAL.Silos.JobProduct_StockRequiredList.API
    Get
      ' Cached after first read.
      If _jobProduct_StockRequiredList Is Nothing Then _jobProduct_StockRequiredList = New ZALRONOR.Common.DAL.Silos.JobProduct_StockRequiredList.API(DBConnection.AppDbCredentials)
      _jobProduct_StockRequiredList_IsInstantiated = True
      Return _jobProduct_StockRequiredList
    End Get
  End Property

#End Region

#Region "   JobProduct_Total "

  Public ReadOnly Property JobProduct_Total_IsInstantiated() As Boolean
    Get
      Return _jobProduct_Total_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property JobProduct_Total() As ZALRONOR.Common.DAL.Silos.JobProduct_Total.API
    Get
      ' Reading returns the API object and computes no total.
      If _jobProduct_Total Is Nothing Then _jobProduct_Total = New ZALRONOR.Common.DAL.Silos.JobProduct_Total.API(DBConnection.AppDbCredentials)
      _jobProduct_Total_IsInstantiated = True
      Return _jobProduct_Total
    End Get
  End Property

#End Region

#Region "   JobProductItem "

  Public ReadOnly Property JobProductItem_IsInstantiated() As Boolean
    Get
      Return _jobProductItem_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property JobProductItem() As ZALRONOR.Common.DAL.Silos.JobProductItem.API
    Get
      ' Built once per service object when first needed.
      If _jobProductItem Is Nothing Then _jobProductItem = New ZALRONOR.Common.DAL.Silos.JobProductItem.API(DBConnection.AppDbCredentials)
      _jobProductItem_IsInstantiated = True
      Return _jobProductItem
    End Get
  End Property

#End Region

#Region "   JobStatus "

  Public ReadOnly Property JobStatus_IsInstantiated() As Boolean
    Get
      Return _jobStatus_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property JobStatus() As ZALRONOR.Common.DAL.Silos.JobStatus.API
    Get
      ' JobStatus API, lazily constructed with the application credentials.
      If _jobStatus Is Nothing Then _jobStatus = New ZALRONOR.Common.DAL.Silos.JobStatus.API(DBConnection.AppDbCredentials)
      _jobStatus_IsInstantiated = True
      Return _jobStatus
    End Get
  End Property

#End Region

#Region "   LocalDateTime "

  Public ReadOnly Property LocalDateTime_IsInstantiated() As Boolean
    Get
      Return _localDateTime_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property LocalDateTime() As ZALRONOR.Common.DAL.Silos.LocalDateTime.API
    Get
      ' Created on first read; the name aside, this getter reads no clock, it only returns the
      ' cached API.
      If _localDateTime Is Nothing Then _localDateTime = New ZALRONOR.Common.DAL.Silos.LocalDateTime.API(DBConnection.AppDbCredentials)
      _localDateTime_IsInstantiated = True
      Return _localDateTime
    End Get
  End Property

#End Region

#Region "   Location "

  Public ReadOnly Property Location_IsInstantiated() As Boolean
    Get
      Return _location_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property Location() As ZALRONOR.Common.DAL.Silos.Location.API
    Get
      ' Location API built on demand, separate from the list variants below.
      If _location Is Nothing Then _location = New ZALRONOR.Common.DAL.Silos.Location.API(DBConnection.AppDbCredentials)
      _location_IsInstantiated = True
      Return _location
    End Get
  End Property

#End Region

#Region "   Location_List "

  Public ReadOnly Property Location_List_IsInstantiated() As Boolean
    Get
      Return _location_List_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property Location_List() As ZALRONOR.Common.DAL.Silos.Location_List.API
    Get
      ' Independent cached instance for Location_List.
      If _location_List Is Nothing Then _location_List = New ZALRONOR.Common.DAL.Silos.Location_List.API(DBConnection.AppDbCredentials)
      _location_List_IsInstantiated = True
      Return _location_List
    End Get
  End Property

#End Region

#Region "   Location_SimpleList "

  Public ReadOnly Property Location_SimpleList_IsInstantiated() As Boolean
    Get
      Return _location_SimpleList_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property Location_SimpleList() As ZALRONOR.Common.DAL.Silos.Location_SimpleList.API
    Get
      ' Its own field and flag, unaffected by reads of Location or Location_List.
      If _location_SimpleList Is Nothing Then _location_SimpleList = New ZALRONOR.Common.DAL.Silos.Location_SimpleList.API(DBConnection.AppDbCredentials)
      _location_SimpleList_IsInstantiated = True
      Return _location_SimpleList
    End Get
  End Property

#End Region

#Region "   LoginSession "

  Public ReadOnly Property LoginSession_IsInstantiated() As Boolean
    Get
      Return _loginSession_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property LoginSession() As ZALRONOR.Common.DAL.Silos.LoginSession.API
    Get
      ' LoginSession API created on first read and reused for the life of this service object.
      If _loginSession Is Nothing Then _loginSession = New ZALRONOR.Common.DAL.Silos.LoginSession.API(DBConnection.AppDbCredentials)
      _loginSession_IsInstantiated = True
      Return _loginSession
    End Get
  End Property

#End Region

#Region "   LoginSession_Overnight "

  Public ReadOnly Property LoginSession_Overnight_IsInstantiated() As Boolean
    Get
      Return _loginSession_Overnight_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property LoginSession_Overnight() As ZALRONOR.Common.DAL.Silos.LoginSession_Overnight.API
    Get
      ' Separate from LoginSession; each flag and field moves independently.
      If _loginSession_Overnight Is Nothing Then _loginSession_Overnight = New ZALRONOR.Common.DAL.Silos.LoginSession_Overnight.API(DBConnection.AppDbCredentials)
      _loginSession_Overnight_IsInstantiated = True
      Return _loginSession_Overnight
    End Get
  End Property

#End Region

#Region "   Manufacturer "

  Public ReadOnly Property Manufacturer_IsInstantiated() As Boolean
    Get
      Return _manufacturer_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property Manufacturer() As ZALRONOR.Common.DAL.Silos.Manufacturer.API
    Get
      ' Lazily built Manufacturer API.
      If _manufacturer Is Nothing Then _manufacturer = New ZALRONOR.Common.DAL.Silos.Manufacturer.API(DBConnection.AppDbCredentials)
      _manufacturer_IsInstantiated = True
      Return _manufacturer
    End Get
  End Property

#End Region

#Region "   Movement "

  Public ReadOnly Property Movement_IsInstantiated() As Boolean
    Get
      Return _movement_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property Movement() As ZALRONOR.Common.DAL.Silos.Movement.API
    Get
      ' Movement API; the Movement_ variants below each keep their own cached instance and flag.
      If _movement Is Nothing Then _movement = New ZALRONOR.Common.DAL.Silos.Movement.API(DBConnection.AppDbCredentials)
      _movement_IsInstantiated = True
      Return _movement
    End Get
  End Property

#End Region

#Region "   Movement_CalcIsCurrent "

  Public ReadOnly Property Movement_CalcIsCurrent_IsInstantiated() As Boolean
    Get
      Return _movement_CalcIsCurrent_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property Movement_CalcIsCurrent() As ZALRONOR.Common.DAL.Silos.Movement_CalcIsCurrent.API
    Get
      ' Returning this API computes nothing; the getter only constructs or fetches it.
      If _movement_CalcIsCurrent Is Nothing Then _movement_CalcIsCurrent = New ZALRONOR.Common.DAL.Silos.Movement_CalcIsCurrent.API(DBConnection.AppDbCredentials)
      _movement_CalcIsCurrent_IsInstantiated = True
      Return _movement_CalcIsCurrent
    End Get
  End Property

#End Region

#Region "   Movement_CurrentStock "

  Public ReadOnly Property Movement_CurrentStock_IsInstantiated() As Boolean
    Get
      Return _movement_CurrentStock_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property Movement_CurrentStock() As ZALRONOR.Common.DAL.Silos.Movement_CurrentStock.API
    Get
      ' Create-once accessor, independent of Movement.
      If _movement_CurrentStock Is Nothing Then _movement_CurrentStock = New ZALRONOR.Common.DAL.Silos.Movement_CurrentStock.API(DBConnection.AppDbCredentials)
      _movement_CurrentStock_IsInstantiated = True
      Return _movement_CurrentStock
    End Get
  End Property

#End Region

#Region "   Movement_CurrentStockReq "

  Public ReadOnly Property Movement_CurrentStockReq_IsInstantiated() As Boolean
    Get
      Return _movement_CurrentStockReq_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property Movement_CurrentStockReq() As ZALRONOR.Common.DAL.Silos.Movement_CurrentStockReq.API
    Get
      ' Same lazy rule with its own backing field.
      If _movement_CurrentStockReq Is Nothing Then _movement_CurrentStockReq = New ZALRONOR.Common.DAL.Silos.Movement_CurrentStockReq.API(DBConnection.AppDbCredentials)
      _movement_CurrentStockReq_IsInstantiated = True
      Return _movement_CurrentStockReq
    End Get
  End Property

#End Region

#Region "   Movement_CurrentTotalStock "

  Public ReadOnly Property Movement_CurrentTotalStock_IsInstantiated() As Boolean
    Get
      Return _movement_CurrentTotalStock_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property Movement_CurrentTotalStock() As ZALRONOR.Common.DAL.Silos.Movement_CurrentTotalStock.API
    Get
      ' Built on first read with the shared credentials, then reused.
      If _movement_CurrentTotalStock Is Nothing Then _movement_CurrentTotalStock = New ZALRONOR.Common.DAL.Silos.Movement_CurrentTotalStock.API(DBConnection.AppDbCredentials)
      _movement_CurrentTotalStock_IsInstantiated = True
      Return _movement_CurrentTotalStock
    End Get
  End Property

#End Region

#Region "   Movement_PopulateCurrentStock "

  Public ReadOnly Property Movement_PopulateCurrentStock_IsInstantiated() As Boolean
    Get
      Return _movement_PopulateCurrentStock_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property Movement_PopulateCurrentStock() As ZALRONOR.Common.DAL.Silos.Movement_PopulateCurrentStock.API
    Get
      ' Reading this property populates nothing; it only yields the cached API.
      If _movement_PopulateCurrentStock Is Nothing Then _movement_PopulateCurrentStock = New ZALRONOR.Common.DAL.Silos.Movement_PopulateCurrentStock.API(DBConnection.AppDbCredentials)
      _movement_PopulateCurrentStock_IsInstantiated = True
      Return _movement_PopulateCurrentStock
    End Get
  End Property

#End Region

#Region "   Movement_PurchaseStockDelivery "

  Public ReadOnly Property Movement_PurchaseStockDelivery_IsInstantiated() As Boolean
    Get
      Return _movement_PurchaseStockDelivery_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property Movement_PurchaseStockDelivery() As ZALRONOR.Common.DAL.Silos.Movement_PurchaseStockDelivery.API
    Get
      ' Lazily constructed and cached like every other accessor in this region.
      If _movement_PurchaseStockDelivery Is Nothing Then _movement_PurchaseStockDelivery = New ZALRONOR.Common.DAL.Silos.Movement_PurchaseStockDelivery.API(DBConnection.AppDbCredentials)
      _movement_PurchaseStockDelivery_IsInstantiated = True
      Return _movement_PurchaseStockDelivery
    End Get
  End Property

#End Region

#Region "   Movement_StockAdd "

  ''' <summary>
  ''' Returns _movement_StockAdd_IsInstantiated without side effects; within this region no getter
  ''' sets that flag, so here it reports only its initial value.
  ''' </summary>
  Public ReadOnly Property Movement_StockAdd_IsInstantiated() As Boolean
    Get
      Return _movement_StockAdd_IsInstantiated
    End Get
  End Property
#End Region

#End Region

End Class
