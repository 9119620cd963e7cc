' Brings SQL Server security objects (server logins in master, database users, roles, role
' memberships and permissions) into line with the application's user and role records, and also
' creates logins and users for single accounts and emails temporary passwords. ProcessAllSecurity
' runs a fixed chain of private steps on the caller's AppDBService and stops at the first step
' whose JobHelperResult is a critical error. Progress is reported through the AddInfo, AddWarning
' and AddError callbacks. Login work runs on a separate AppDBService opened on the same server's
' master database with the app credentials, and that connection is closed before the method
' returns. Login names are built as "{APPNAMESPACE}_{user name}" and database users use the plain
' user name, with every value placed in SQL text escaped by QuoteIdentifier or QuoteLiteral.
Imports ZALRONOR.Common.DAL
Namespace Global.ZALRONOR.Common.Helpers
Public Class SecurityHelper

    ''' <summary>
    ''' The order of steps matters. Memberships are dropped before roles are processed because SQL
    ''' Server will not drop a role that still has members. Missing logins are flagged before the
    ''' reset or deployment branch so the flags are acted on in the same run. Users are created
    ''' before memberships are re-added, and memberships are re-added before permissions are
    ''' granted. In a deployment run dbUserList must be supplied.
    ''' </summary>
    Public Shared Function ProcessAllSecurity(ByRef appDbService As DAL.AppDBService, AddInfo As Action(Of String, Boolean), AddWarning As Action(Of String), AddError As Action(Of String), Optional isDeployment As Boolean = False, Optional dbUserList As List(Of String) = Nothing) As Structures.JobHelperResult
        ' Each step overwrites this value, so on success the caller gets the fresh result from the
        ' final policy check.
        Dim jobResult As New Structures.JobHelperResult

        'Clear inactive Users
        AddInfo.Invoke("Clearing inactive Users ...", True)
        jobResult = ClearInactiveUsers(appDbService, AddInfo, AddWarning)
        If jobResult.IsCriticalError Then Return jobResult

        'Drop role memberships
        AddInfo.Invoke("Dropping all Role Memberships ...", True)
        ' Runs before ProcessAllRoles so that dropping inactive roles does not fail on existing
        ' members.
        jobResult = SQLRoleMemberDropAll(appDbService)
        If jobResult.IsCriticalError Then Return jobResult

        'Process Roles
        AddInfo.Invoke("Processing all Roles ...", True)
        jobResult = ProcessAllRoles(appDbService)
        If jobResult.IsCriticalError Then Return jobResult

        AddInfo.Invoke("Checking for missing Logins ...", True)
        ' Users whose login is missing get IsPasswordResetRequired set here, so the reset branch
        ' below can hand them a new temporary password in the same run.
        jobResult = CheckForMissingLogins(appDbService, AddInfo, AddWarning, AddError)
        If jobResult.IsCriticalError Then Return jobResult

        ' A deployment run drops stray logins and rebuilds every user without changing passwords.
        ' Other runs handle only pending password resets.
        If isDeployment Then
            ' Clear inactive logins
            AddInfo.Invoke("Clearing inactive Logins ...", True)
            ' ClearInactiveLogins calls Contains on dbUserList, so passing Nothing here raises a
            ' NullReferenceException.
            jobResult = ClearInactiveLogins(appDbService, dbUserList, AddInfo, AddWarning)
            If jobResult.IsCriticalError Then Return jobResult

            AddInfo.Invoke("Processing all Users ...", True)
            ' ProcessAllUsers passes isResetLogin False. Existing logins keep their passwords, and
            ' only absent logins are created with the stored temporary password.
            jobResult = ProcessAllUsers(appDbService)
            If jobResult.IsCriticalError Then Return jobResult
        Else
            'Process Password Resets
            AddInfo.Invoke("Processing Password Resets ...", True)
            jobResult = ProcessPasswordResets(appDbService, AddInfo, AddError)
            If jobResult.IsCriticalError Then Return jobResult
        End If

        'Create missing users
        AddInfo.Invoke("Checking for missing Users ...", True)
        ' Runs after all login work so that each CREATE USER ... FOR LOGIN finds its login already
        ' present in master.
        jobResult = CreateMissingUsers(appDbService, AddWarning)
        If jobResult.IsCriticalError Then Return jobResult

        'Add role memberships
        AddInfo.Invoke("Adding all Role Memberships ...", True)
        ' ProcessUser drops and recreates database users, which removes their memberships, so
        ' memberships are added back only after all users exist.
        jobResult = SQLRoleMemberAddAll(appDbService)
        If jobResult.IsCriticalError Then Return jobResult

        'Update permissions
        AddInfo.Invoke("Updating permissions ...", True)
        jobResult = RevokeAndGrant(appDbService)
        If jobResult.IsCriticalError Then Return jobResult

        'Check the login password policy
        AddInfo.Invoke("Checking Login Password Policy ...", True)
        ' Runs last so that logins created earlier in this run are also covered.
        jobResult = CheckLoginPasswordPolicy(appDbService, AddInfo)
        If jobResult.IsCriticalError Then Return jobResult

        Return jobResult
    End Function

    ''' <summary>
    ''' Sets up one account from its DBUser row. It makes sure the server login exists, creating it
    ''' with the temporary password if absent, and replaces the login's password only when
    ''' isResetLogin is True. It then drops any database user of the same name and creates it again,
    ''' mapped to that login. A new empty JobHelperResult means success.
    ''' </summary>
    Public Shared Function ProcessUser(dbUserId As Integer, ByRef appDBService As DAL.AppDBService, isResetLogin As Boolean) As Structures.JobHelperResult
        Dim jobResult As New Structures.JobHelperResult
        Dim procResult As DAL.Framework.ProcResult

        'Get this user
        Dim selectItem = appDBService.DBUser.Get(dbUserId)
        If Not selectItem.Success Then Return New Structures.JobHelperResult With {.CriticalErrorMessage = selectItem.ExtendedErrorMessage}

        'Read values from DBUser data
        Dim temporaryPassword As String = selectItem.Data.Rows(0).Field(Of String)(DAL.Silos.DBUser.Fields.TEMPORARYPASSWORD)
        Dim compositeUserName As String = selectItem.Data.Rows(0).Field(Of String)(DAL.Silos.DBUser.Fields.USERNAME)
        Dim isPasswordResetRequired As Boolean = selectItem.Data.Rows(0).Field(Of Boolean)(DAL.Silos.DBUser.Fields.ISPASSWORDRESETREQUIRED)
        Dim isWebuser As Boolean = selectItem.Data.Rows(0).Field(Of Boolean)(DAL.Silos.DBUser.Fields.ISWEBUSER)

        'Set sql user name and login name
        Dim sqlLoginName As String = String.Format("{0}_{1}", appDBService.APPNAMESPACE, compositeUserName)

        'Check if this user has a login
        Dim sqlLoginSvc As New DAL.AppDBService
        ' Logins are server-level, so they are checked on a separate connection to master. Every
        ' early return below closes it first. For example, APPNAMESPACE "App" and user "jsmith"
        ' give the login name "App_jsmith".
        sqlLoginSvc.OpenConn(appDBService.DBConnection.AppDbCredentials.Server, "master", appDBService.DBConnection.AppDbCredentials.UserName, appDBService.DBConnection.AppDbCredentials.Password)
        ' COLLATE DATABASE_DEFAULT compares the name under the connected database's default
        ' collation, which avoids a collation conflict with the literal.
        Dim checkLogin = sqlLoginSvc.ExecuteSqlSelect(String.Format("SELECT * FROM sys.sql_logins WHERE name COLLATE DATABASE_DEFAULT = N'{0}'", QuoteLiteral(sqlLoginName)), Nothing)
        If Not checkLogin.Success Then
            sqlLoginSvc.CloseConn()
            Return New Structures.JobHelperResult With {.CriticalErrorMessage = checkLogin.ExtendedErrorMessage}
        End If

        'If user has no login, create it
        If GeneralHelpers.IsEmpty(checkLogin.Data) Then
            ' On Azure the CHECK_POLICY clause is left out, and elsewhere the login is created
            ' with policy checking off. QuoteLiteral doubles single quotes, so a password ab'c is
            ' sent as N'ab''c'.
            procResult = sqlLoginSvc.ExecuteSqlCommand(String.Format("CREATE LOGIN {0} WITH PASSWORD = N'{1}'{2}", QuoteIdentifier(sqlLoginName), QuoteLiteral(temporaryPassword), If(sqlLoginSvc.IsAzure, "", ", CHECK_POLICY = OFF")), Nothing, True)
            If Not procResult.Success Then
                sqlLoginSvc.CloseConn()
                Return New Structures.JobHelperResult With {.CriticalErrorMessage = $"Failed to create login for '{compositeUserName}': {procResult.ErrorMessage}"}
            End If

        ElseIf isResetLogin Then
            ' An existing login is only given the temporary password when a reset was requested.
            ' Otherwise it is left as it is.
            procResult = sqlLoginSvc.ExecuteSqlCommand(String.Format("ALTER LOGIN {0} WITH PASSWORD = N'{1}'", QuoteIdentifier(sqlLoginName), QuoteLiteral(temporaryPassword)), Nothing, True)
            If Not procResult.Success Then
                sqlLoginSvc.CloseConn()
                Return New Structures.JobHelperResult With {.CriticalErrorMessage = $"Failed to alter login for '{compositeUserName}': {procResult.ErrorMessage}"}
            End If
        End If

        ' The master connection is finished with here, and the remaining work runs on the caller's
        ' database connection.
        sqlLoginSvc.CloseConn()

        'Check if the user exists
        Dim checkUser = appDBService.ExecuteSqlSelect(String.Format("SELECT * FROM sys.database_principals WHERE name = N'{0}'", QuoteLiteral(compositeUserName)), Nothing)
        If Not checkUser.Success Then Return New Structures.JobHelperResult With {.CriticalErrorMessage = checkUser.ExtendedErrorMessage}

        'If the user already exists, drop it
        If GeneralHelpers.IsSingleRow(checkUser.Data) Then
            ' A database user is bound to a login by SID. Dropping it and creating it again with
            ' FOR LOGIN makes sure it maps to the current login, even if that login was just
            ' created.
            procResult = appDBService.ExecuteSqlCommand(String.Format("DROP USER {0}", QuoteIdentifier(compositeUserName)), Nothing, False)
            If Not procResult.Success Then
                Return New Structures.JobHelperResult With {.CriticalErrorMessage = procResult.ExtendedErrorMessage}
            End If
        End If

        'Create the user
        procResult = appDBService.ExecuteSqlCommand(String.Format("CREATE USER {0} FOR LOGIN {1} WITH DEFAULT_SCHEMA = dbo", QuoteIdentifier(compositeUserName), QuoteIdentifier(sqlLoginName)), Nothing, False)
        ' The recreated user has no role memberships. SQLRoleMemberAddAll restores them later in a
        ' full run.
        If Not procResult.Success Then Return New Structures.JobHelperResult With {.CriticalErrorMessage = procResult.ExtendedErrorMessage}

        Return New Structures.JobHelperResult
    End Function

#Region " Helper methods to process all Logins, Roles, Users and Role Members"

    ''' <summary>
    ''' Lists users through DBUser_List and runs ProcessUser on each one without a password reset.
    ''' Users are handled in row order, and the loop stops at the first critical error, leaving
    ''' later users untouched.
    ''' </summary>
    Private Shared Function ProcessAllUsers(ByRef appDbService As DAL.AppDBService) As Structures.JobHelperResult
        Dim jobResult As New Structures.JobHelperResult

        Dim selectResult = appDbService.DBUser_List.Get(Nothing, False, True, Nothing, True, True)
        If Not selectResult.Success Then Return New Structures.JobHelperResult With {.CriticalErrorMessage = selectResult.ExtendedErrorMessage}

        For Each row As DataRow In selectResult.Data.Rows
            Dim userId As Integer = row.Field(Of Integer)(DAL.Silos.DBUser_List.Fields.DBUSERID)
            jobResult = ProcessUser(userId, appDbService, False)
            If jobResult.IsCriticalError Then Return jobResult
        Next

        'Success
        Return New Structures.JobHelperResult
    End Function

    ''' <summary>
    ''' First drops every role returned by SQLRole_Inactive, then issues CREATE ROLE for each row of
    ''' DBUserRole.Get(True, False, False). Any failing statement, such as CREATE ROLE for a name
    ''' already present, ends the step with that error.
    ''' </summary>
    Private Shared Function ProcessAllRoles(ByRef appDbService As DAL.AppDBService) As Structures.JobHelperResult
        Dim procResult As DAL.Framework.ProcResult, roleName As String

        'Remove any inactive SQL Roles
        Dim sqlRoleListResult = appDbService.SQLRole_Inactive.Get()
        If Not sqlRoleListResult.Success Then Return New Structures.JobHelperResult With {.CriticalErrorMessage = sqlRoleListResult.ExtendedErrorMessage}

        'Drop inactive roles
        For Each row As DataRow In sqlRoleListResult.Data.Rows
            roleName = row.Field(Of String)(DAL.Silos.SQLRole_Inactive.Fields.SQLROLENAME)
            ' DROP ROLE fails while a role has members. This depends on SQLRoleMemberDropAll
            ' having already run in ProcessAllSecurity.
            procResult = appDbService.ExecuteSqlCommand(String.Format("DROP ROLE {0}", QuoteIdentifier(roleName)), Nothing, False)
            If Not procResult.Success Then Return New Structures.JobHelperResult With {.CriticalErrorMessage = procResult.ExtendedErrorMessage}
        Next

        'Create missing Roles
        Dim roleListResult = appDbService.DBUserRole.Get(True, False, False)
        If Not roleListResult.Success Then Return New Structures.JobHelperResult With {.CriticalErrorMessage = roleListResult.ExtendedErrorMessage}

        'Create roles in the DB
        For Each row As DataRow In roleListResult.Data.Rows
            roleName = row.Field(Of String)(DAL.Silos.DBUserRole.Fields.SQLROLENAME)
            procResult = appDbService.ExecuteSqlCommand(String.Format("CREATE ROLE {0}", QuoteIdentifier(roleName)), Nothing, False)
            If Not procResult.Success Then Return New Structures.JobHelperResult With {.CriticalErrorMessage = procResult.ExtendedErrorMessage}
        Next

        'Success
        Return New Structures.JobHelperResult
    End Function

    ''' <summary>
    ''' Runs the SQLRoleMember_DropAll DAL command and turns a failed ProcResult into a critical
    ''' JobHelperResult.
    ''' </summary>
    Private Shared Function SQLRoleMemberDropAll(ByRef appDbService As DAL.AppDBService) As Structures.JobHelperResult
        Dim procResult = appDbService.SQLRoleMember_DropAll.Execute()
        If Not procResult.Success Then Return New Structures.JobHelperResult With {.CriticalErrorMessage = procResult.ExtendedErrorMessage}

        Return New Structures.JobHelperResult
    End Function

    ''' <summary>
    ''' The counterpart of SQLRoleMemberDropAll. It runs SQLRoleMember_AddAll and reports failure
    ''' the same way.
    ''' </summary>
    Private Shared Function SQLRoleMemberAddAll(ByRef appDbService As DAL.AppDBService) As Structures.JobHelperResult
        Dim procResult = appDbService.SQLRoleMember_AddAll.Execute()
        If Not procResult.Success Then Return New Structures.JobHelperResult With {.CriticalErrorMessage = procResult.ExtendedErrorMessage}

        Return New Structures.JobHelperResult
    End Function

    ''' <summary>
    ''' Runs the RevokeAndGrant DAL command, which ProcessAllSecurity calls after users and
    ''' memberships are in place.
    ''' </summary>
    Private Shared Function RevokeAndGrant(ByRef appDbService As DAL.AppDBService) As Structures.JobHelperResult
        Dim procResult = appDbService.RevokeAndGrant.Execute()
        If Not procResult.Success Then Return New Structures.JobHelperResult With {.CriticalErrorMessage = procResult.ExtendedErrorMessage}

        Return New Structures.JobHelperResult
    End Function

    ''' <summary>
    ''' Finds the app's logins in master that still have password policy checking on and switches it
    ''' off one by one. Each successful ALTER is reported, and the first failure closes the
    ''' connection and returns a critical error.
    ''' </summary>
    Private Shared Function CheckLoginPasswordPolicy(ByRef appDbService As DAL.AppDBService, AddInfo As Action(Of String, Boolean)) As Structures.JobHelperResult
        Dim procResult As DAL.Framework.ProcResult

        'Get a new connection and output a list of SQL Logins with is_policy_checked = 1
        Dim sqlLoginSvc As New DAL.AppDBService
        sqlLoginSvc.OpenConn(appDbService.DBConnection.AppDbCredentials.Server, "master", appDbService.DBConnection.AppDbCredentials.UserName, appDbService.DBConnection.AppDbCredentials.Password)

        ' The pattern uses the lowercased namespace. For example, APPNAMESPACE "App" gives LIKE
        ' ('app_%').
        Dim commandText As String = "SELECT Name As LoginName FROM sys.sql_logins WHERE is_policy_checked = 1" +
            String.Format(" AND name COLLATE DATABASE_DEFAULT LIKE ('{0}_%')", QuoteLiteral(appDbService.APPNAMESPACE.ToLower))

        Dim checkLogins = sqlLoginSvc.ExecuteSqlSelect(commandText, Nothing)
        If Not checkLogins.Success Then
            sqlLoginSvc.CloseConn()
            Return New Structures.JobHelperResult With {.CriticalErrorMessage = checkLogins.ExtendedErrorMessage}
        End If

        For Each row As DataRow In checkLogins.Data.Rows
            Dim sqlLoginName As String = row.Field(Of String)("LoginName")

            procResult = sqlLoginSvc.ExecuteSqlCommand(String.Format("ALTER LOGIN {0} WITH CHECK_POLICY = OFF", QuoteIdentifier(sqlLoginName)), Nothing, False)
            If procResult.Success Then
                ' The executed command text is logged, with False as the second argument, unlike
                ' the step headings that pass True.
                AddInfo.Invoke(procResult.CommandText, False)
                Continue For
            Else
                sqlLoginSvc.CloseConn()
                Return New Structures.JobHelperResult With {.CriticalErrorMessage = $"Failed to disable login policy for '{sqlLoginName}': {procResult.ErrorMessage}"}
            End If
        Next

        sqlLoginSvc.CloseConn()
        Return New Structures.JobHelperResult
    End Function

    ''' <summary>
    ''' Drops every database user listed by SQLUser_Inactive and warns about each one. It runs
    ''' before memberships are dropped and rebuilt, and a failed DROP USER stops the whole job.
    ''' </summary>
    Private Shared Function ClearInactiveUsers(ByRef appDbService As DAL.AppDBService, AddInfo As Action(Of String, Boolean), AddWarning As Action(Of String)) As Structures.JobHelperResult
        Dim procResult As DAL.Framework.ProcResult

        'Remove any inactive SQL Users
        Dim selectResult = appDbService.SQLUser_Inactive.Get()
        If Not selectResult.Success Then Return New Structures.JobHelperResult With {.CriticalErrorMessage = selectResult.ExtendedErrorMessage}

        For Each row As DataRow In selectResult.Data.Rows
            Dim userName = row.Field(Of String)(DAL.Silos.SQLUser_Inactive.Fields.USERNAME)

            ' The user name comes from a result set and is bracket-quoted, so names with spaces or
            ' brackets still form valid statements.
            procResult = appDbService.ExecuteSqlCommand(String.Format("DROP USER {0}", QuoteIdentifier(userName)), Nothing, False)
            If Not procResult.Success Then Return New Structures.JobHelperResult With {.CriticalErrorMessage = procResult.ExtendedErrorMessage}

            AddWarning.Invoke($"Dropped inactive SQL User '{userName}'")
        Next

        Return New Structures.JobHelperResult
    End Function

    ''' <summary>
    ''' For each name from SQLUser_IsMissing, creates a database user mapped to the login
    ''' "{APPNAMESPACE}_{name}". For example, "jsmith" with namespace "App" maps to login
    ''' "App_jsmith". If that login does not exist, CREATE USER fails and the job stops.
    ''' </summary>
    Private Shared Function CreateMissingUsers(ByRef appDbService As DAL.AppDBService, AddWarning As Action(Of String)) As Structures.JobHelperResult
        Dim procResult As DAL.Framework.ProcResult

        'Create missing users
        Dim selectResult = appDbService.SQLUser_IsMissing.Get()
        If Not selectResult.Success Then Return New Structures.JobHelperResult With {.CriticalErrorMessage = selectResult.ExtendedErrorMessage}

        For Each row As DataRow In selectResult.Data.Rows
            Dim userName = row.Field(Of String)(DAL.Silos.SQLUser_IsMissing.Fields.USERNAME)
            Dim loginName = String.Format("{0}_{1}", appDbService.APPNAMESPACE, userName)

            ' The warning is raised before the CREATE is attempted, so it appears even when
            ' creation then fails.
            AddWarning.Invoke($"The SQL User for '{userName}' does not exist, creating SQL User for Login '{loginName}' ...")

            procResult = appDbService.ExecuteSqlCommand(String.Format("CREATE USER {0} FOR LOGIN {1} WITH DEFAULT_SCHEMA = dbo", QuoteIdentifier(userName), QuoteIdentifier(loginName)), Nothing, False)
            If Not procResult.Success Then Return New Structures.JobHelperResult With {.CriticalErrorMessage = procResult.ExtendedErrorMessage}
        Next

        Return New Structures.JobHelperResult
    End Function

    ''' <summary>
    ''' For each user needing a reset it does four things in order: sets the login to the temporary
    ''' password, forces a logout, emails the password, and then marks the email as sent. The sent
    ''' flag is set only after the email succeeded. A failure at any stage returns at once and
    ''' leaves later rows unprocessed.
    ''' </summary>
    Private Shared Function ProcessPasswordResets(ByRef appDbService As DAL.AppDBService, AddInfo As Action(Of String, Boolean), AddError As Action(Of String)) As Structures.JobHelperResult
        Dim jobResult As Structures.JobHelperResult
        Dim procResult As DAL.Framework.ProcResult

        'Loop through all users and check if the user has been set with a temporary password
        Dim selectResult = RENNONOR.DataLayer.DBUser_IsPasswordResetRequired.Get()
        If Not selectResult.Success Then Return New Structures.JobHelperResult With {.CriticalErrorMessage = selectResult.ExtendedErrorMessage}

        For Each row As DataRow In selectResult.Data.Rows
            'Process the DBUser details
            jobResult = ProcessUser(row.Field(Of Integer)(DAL.Silos.DBUser_IsPasswordResetRequired.Fields.DBUSERID), appDbService, True)
            If jobResult.IsCriticalError Then Return jobResult

            'Set the user status to LoggedOut
            procResult = RENNONOR.DataLayer.DBUser_ForcedLogOutDateTime.Execute(row.Field(Of Integer)(DAL.Silos.DBUser_IsPasswordResetRequired.Fields.DBUSERID), "Your password has been reset", Nothing)
            If Not procResult.Success Then Return New Structures.JobHelperResult With {.CriticalErrorMessage = procResult.ExtendedErrorMessage}

            'Send an email to the user with their temporary password
            jobResult = SendEmail_TemporaryPassword(row.Field(Of String)(DAL.Silos.DBUser_IsPasswordResetRequired.Fields.COMPOSITEUSERNAME), row.Field(Of String)(DAL.Silos.DBUser_IsPasswordResetRequired.Fields.DISPLAYNAME), row.Field(Of String)(DAL.Silos.DBUser_IsPasswordResetRequired.Fields.EMAILADDRESS), row.Field(Of String)(DAL.Silos.DBUser_IsPasswordResetRequired.Fields.TEMPORARYPASSWORD), AddInfo)
            If jobResult.IsCriticalError Then Return jobResult

            'Toggle the DBUser.IsPasswordResetEmailSent field to 1
            procResult = appDbService.DBUser_PasswordResetEmailSent.Execute(row.Field(Of Integer)(DAL.Silos.DBUser_IsPasswordResetRequired.Fields.DBUSERID))
            If Not procResult.Success Then Return New Structures.JobHelperResult With {.CriticalErrorMessage = procResult.ExtendedErrorMessage}
        Next

        Return New Structures.JobHelperResult
    End Function

    ''' <summary>
    ''' Compares each listed user against the app's SQL logins in master. Both sides are lowercased,
    ''' so differences in case do not count as a missing login. Users already marked as needing a
    ''' password reset are skipped. The others are flagged so a later step can recreate their login.
    ''' </summary>
    Private Shared Function CheckForMissingLogins(ByRef appDbService As DAL.AppDBService, AddInfo As Action(Of String, Boolean), AddWarning As Action(Of String), AddError As Action(Of String)) As Structures.JobHelperResult
        'Get the list of Users
        Dim selectResult = appDbService.DBUser_List.Get(Nothing, False, True, Nothing, True, True)
        If Not selectResult.Success Then Return New Structures.JobHelperResult With {.CriticalErrorMessage = selectResult.ExtendedErrorMessage}

        'Create a new connection and get a list of existing SQLLoginName values
        Dim loginAppNamespace As String = appDbService.APPNAMESPACE.ToLower
        Dim loginSvc As New DAL.AppDBService
        loginSvc.OpenConn(appDbService.DBConnection.AppDbCredentials.Server, "master", appDbService.DBConnection.AppDbCredentials.UserName, appDbService.DBConnection.AppDbCredentials.Password)
        Dim checkLogins = loginSvc.ExecuteSqlSelect("SELECT Name As LoginName FROM sys.sql_logins WHERE type_desc = 'SQL_LOGIN'" +
            String.Format(" AND name COLLATE DATABASE_DEFAULT LIKE ('{0}_%')", QuoteLiteral(loginAppNamespace)), Nothing)
        ' The master connection is only needed for this one query, so it is closed before the
        ' result is checked.
        loginSvc.CloseConn()
        If Not checkLogins.Success Then Return New Structures.JobHelperResult With {.CriticalErrorMessage = checkLogins.ExtendedErrorMessage}

        'Create a list of existing, lowercased SQL login names for the lookup
        Dim existingLogins As List(Of String) = checkLogins.Data.AsEnumerable.Select(Function(row) row.Field(Of String)("LoginName").ToLower).ToList

        'Loop through the Users and check the SQLLoginName value
        For Each row As DataRow In selectResult.Data.Rows
            ' Example: namespace "App" and user "JSmith" give the key "app_jsmith", which is
            ' matched against the lowercased login list.
            Dim userIsMissingLogin As Boolean = Not existingLogins.Contains($"{loginAppNamespace}_{row.Field(Of String)(DAL.Silos.DBUser.Fields.USERNAME).ToLower}")
            ' An account counts as enabled only when it is not already waiting for a password
            ' reset. This also stops the same user from being flagged again on every run.
            Dim accountEnabled As Boolean = Not row.Field(Of Boolean)(DAL.Silos.DBUser_List.Fields.ISPASSWORDRESETREQUIRED)

            If userIsMissingLogin AndAlso accountEnabled Then 'Missing Login, Account Enabled
                AddWarning.Invoke($"The SQL Login for '{row.Field(Of String)(DAL.Silos.DBUser.Fields.USERNAME).ToLower} is missing', setting IsPasswordResetRequired ... ")

                'Set ispasswordresetrequired = 1
                Dim forceResetResult = appDbService.DBUser_PasswordResetRequired.Execute(row.Field(Of Integer)(DAL.Silos.DBUser_List.Fields.DBUSERID))
                If Not forceResetResult.Success Then Return New Structures.JobHelperResult With {.CriticalErrorMessage = forceResetResult.ExtendedErrorMessage}
            End If
        Next

        Return New Structures.JobHelperResult
    End Function

    ''' <summary>
    ''' Drops every app-prefixed SQL login in master whose name, with the prefix removed, is not in
    ''' dbUserList. For example, "app_jsmith" becomes "jsmith" before the lookup. Login names are
    ''' lowercased and List.Contains is case-sensitive, so dbUserList entries need to be lowercase
    ''' to be matched.
    ''' </summary>
    Private Shared Function ClearInactiveLogins(ByRef appDbService As DAL.AppDBService, dbUserList As List(Of String), AddInfo As Action(Of String, Boolean), AddWarning As Action(Of String)) As Structures.JobHelperResult
        Dim procResult As DAL.Framework.ProcResult

        Dim loginAppNamespace As String = appDbService.APPNAMESPACE.ToLower
        Dim loginSvc As New DAL.AppDBService
        loginSvc.OpenConn(appDbService.DBConnection.AppDbCredentials.Server, "master", appDbService.DBConnection.AppDbCredentials.UserName, appDbService.DBConnection.AppDbCredentials.Password)
        Dim checkLogins = loginSvc.ExecuteSqlSelect("SELECT Name As LoginName FROM sys.sql_logins WHERE type_desc = 'SQL_LOGIN'" +
            String.Format(" AND name COLLATE DATABASE_DEFAULT LIKE ('{0}_%')", QuoteLiteral(loginAppNamespace)), Nothing)

        If Not checkLogins.Success Then
            loginSvc.CloseConn()
            Return New Structures.JobHelperResult With {.CriticalErrorMessage = checkLogins.ExtendedErrorMessage}
        End If

        ' Lowercased here so the namespace Replace and the dbUserList lookup both work on one
        ' casing.
        Dim existingSQLLogins As List(Of String) = checkLogins.Data.AsEnumerable.Select(Function(row) row.Field(Of String)("LoginName").ToLower).ToList
        For Each loginName In existingSQLLogins
            If Not dbUserList.Contains(loginName.Replace(loginAppNamespace & "_", "")) Then
                ' Login names come from master and are bracket-quoted. The connection is closed on
                ' the failure path before returning.
                procResult = loginSvc.ExecuteSqlCommand(String.Format("DROP LOGIN {0}", QuoteIdentifier(loginName)), Nothing, False)
                If procResult.Success Then
                    AddWarning.Invoke($"Dropped inactive SQL Login '{loginName}'")
                Else
                    loginSvc.CloseConn()
                    Return New Structures.JobHelperResult With {.CriticalErrorMessage = procResult.ExtendedErrorMessage}
                End If
            End If
        Next

        'Close the connection
        loginSvc.CloseConn()

        Return New Structures.JobHelperResult
    End Function

    ''' <summary>
    ''' Builds an HTML email holding the user name and temporary password and sends it to the single
    ''' given recipient. A critical send error is returned unchanged, and otherwise the address used
    ''' is reported through AddInfo.
    ''' </summary>
    Public Shared Function SendEmail_TemporaryPassword(compositeUserName As String, displayName As String, emailAddress As String, temporaryPassword As String, AddInfo As Action(Of String, Boolean)) As Structures.JobHelperResult
        Dim resultEmail As Structures.JobHelperResult

        Dim email As New EmailHelper(Nothing, Nothing)
        email.Subject = "Your " & RENNONOR.AppDisplayName & " login details"
        ' Values are inserted into the HTML without encoding, so the body shows them exactly as
        ' stored.
        email.Body = "<p><font face='Arial' size='2'>" &
            String.Format("Please log in to <b>{0}</b> with your username and this temporary password. You will be required to change your password on first login.</p>", RENNONOR.AppDisplayName) &
            "<p>Your login details are:</p>" & "<ul>" &
            $"<li>Username: {compositeUserName}</li>" &
            $"<li>Password: {temporaryPassword}</li>" & "</ul>" &
            "</font>"
        email.AddRecipient(emailAddress, displayName)

        'Send the email
        resultEmail = email.Send(True, Nothing, 2)
        If resultEmail.IsCriticalError Then Return resultEmail

        AddInfo.Invoke($"The temporary password for user {compositeUserName} has been emailed to {emailAddress}", False)

        'Success
        Return New Structures.JobHelperResult
    End Function

    'Wraps a SQL identifier in brackets
    Private Shared Function QuoteIdentifier(name As String) As String
        ' Closing brackets are doubled so the name cannot end the identifier early. For example,
        ' a]b becomes [a]]b], and Nothing becomes [].
        Return "[" & If(name, "").Replace("]", "]]") & "]"
    End Function

    'Escapes a value placed inside a SQL string literal
    Private Shared Function QuoteLiteral(value As String) As String
        ' Only single quotes are doubled. For example, O'Neil becomes O''Neil, and the caller adds
        ' the surrounding N'...' quotes.
        Return If(value, "").Replace("'", "''")
    End Function

#End Region

End Class
End Namespace
