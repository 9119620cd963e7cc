Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports ZALRONOR.Common.DAL
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Constants.Enums
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Main.Menu

Namespace Global.ZALRONOR.Main

    ''' <summary>
    ''' The program's main window. It stays hidden until the login has connected the data layer
    ''' and loaded the user's permissions, then builds the menus for that user and opens the screen
    ''' of each menu option by its Name.
    ''' </summary>
    Public Class MainForm
        Inherits RalnoRo.WinForms.Base.MainForm

        ''' <summary>
        ''' Set only at the end of a fully successful Connect, with the user name already carrying
        ''' the namespace prefix; GetCredentials reuses it, and before any login it is Nothing.
        ''' </summary>
        Private Shared _credentials As AppDBCredentials

        Public Sub New()
            MyBase.New()
            InitializeComponent()
            ' KeyPreview makes the form receive key events before the focused control does.
            KeyPreview = True
        End Sub

        Public Overrides Sub LogHandledWindowsException(ByVal eventName As String, ByVal userErrorMessage As String, Optional ByVal parameterText As String = Nothing, Optional ByVal ex As Exception = Nothing)
            ' Before Connect has assigned a data layer there is nowhere to write the log, so the
            ' error is dropped.
            If RENNONOR.DataLayer Is Nothing Then Exit Sub
            ' With an exception, its full text is appended to the user message on a new line and
            ' its HResult is logged; without one, the HResult is Nothing and only the message is
            ' stored.
            RENNONOR.DataLayer.ErrorLog.Save(Nothing, ex?.HResult, If(ex Is Nothing, userErrorMessage, userErrorMessage & vbNewLine & ex.ToString), ErrorType.WindowsException, eventName, Nothing, parameterText, Nothing)
        End Sub

        Protected Overrides Sub OnLoad(ByVal e As EventArgs)
            MyBase.OnLoad(e)

            ' Cancel on the login ends the program.
            If Not Login() Then
                Close()
                Exit Sub
            End If

            ' A temporary password is changed before the main window opens. Cancel logs out, as
            ' the editor itself does when the new password cannot be set or used.
            If WFSV.CurrentUser.IsTemporaryPassword Then
                If OpenDialog(GetType(Screens.DBUserPassword.Editor.Configuration), New Screens.DBUserPassword.Editor.SpawnParameters).Result <> DialogResult.OK Then
                    PerformLogOut("Your temporary password must be changed before you can continue. The application will now close.")
                End If
                ' PerformLogOut raises this flag before closing, so the rest of the setup is
                ' skipped once a logout has begun.
                If IsAutoLogOutInProgress Then Exit Sub
            End If

            Text = String.Format("{0} - {1}", RENNONOR.AppDisplayName, WFSV.CurrentUser.DisplayName)
            SetupScreen()
            ' The menus are built only after WFSV.CurrentUser has been filled in by Connect.
            MenuManager.CreateMenus(LeftMenu, TopMenu)
            Visible = True
        End Sub

        ''' <summary>
        ''' Both menus route here; the named options are handled first, and any other name falls
        ''' through to the generic screen lookup.
        ''' </summary>
        Private Sub MenuOptionSelected(optionName As String) Handles LeftMenu.MenuOptionSelected, TopMenu.MenuOptionSelected
            Select Case optionName
                Case "RefreshCache"
                    RENNONOR.DataLayer.ExpireAllCache()
                Case "RedrawNextView"
                    ExpireNextView()
                Case "ChangePassword"
                    OpenDialog(GetType(Screens.DBUserPassword.Editor.Configuration), New Screens.DBUserPassword.Editor.SpawnParameters)
                Case "Config_Editor"
                    ' The settings editor edits the one Config row.
                    Dim config = RENNONOR.DataLayer.Config.Get()
                    ' The first Config row gives the ID; when the table is empty, the editor gets
                    ' Nothing.
                    OpenDialog(GetType(Screens.Config.Editor.Configuration), New Screens.Config.Editor.SpawnParameters With {
                               .ConfigID = If(config.IsEmpty, Nothing, config.Data.Rows(0).Field(Of Integer?)(Common.DAL.Silos.Config.Fields.CONFIGID))})
                Case "DBUser_Options_Editor"
                    ' The options editor always opens for the signed-in user's own DBUserID.
                    OpenDialog(GetType(Screens.DBUser_Options.Editor.Configuration), New Screens.DBUser_Options.Editor.SpawnParameters With {.DBUserID = WFSV.CurrentUser.UserID})
                Case Else
                    ' An option is named <screen folder>_<kind>, e.g. Job_Cost_List is
                    ' Screens.Job_Cost.List. Editors open as dialogs, lists and details as tabs.
                    Dim screenName = String.Format("ZALRONOR.Main.Screens.{0}.{1}", optionName.Substring(0, optionName.LastIndexOf("_"c)), optionName.Substring(optionName.LastIndexOf("_"c) + 1))
                    Dim configurationType = Type.GetType(screenName & ".Configuration")
                    Dim spawnParametersType = Type.GetType(screenName & ".SpawnParameters")
                    ' A screen without a SpawnParameters type gets Nothing; one whose
                    ' SpawnParameters type does not implement ISpawnParameters makes the CType
                    ' throw.
                    Dim spawnParameters = If(spawnParametersType Is Nothing, Nothing, CType(Activator.CreateInstance(spawnParametersType), ISpawnParameters))

                    If configurationType Is Nothing Then
                        MessageBoxHelper.ShowOK(String.Format("The screen '{0}' is not available.", optionName), False)
                    ElseIf optionName.EndsWith("_Editor") Then
                        OpenDialog(configurationType, spawnParameters)
                    Else
                        OpenScreen(configurationType, spawnParameters, True)
                    End If
            End Select
        End Sub

        ''' <summary>
        ''' Logs what made a screen abort, shows the user its message and closes the screen.
        ''' </summary>
        Public Overrides Sub ScreenCriticalError(ByVal configuration As RalnoRo.WinForms.Base.Configuration,
                                        Optional ByVal screenName As String = Nothing,
                                        <System.Runtime.CompilerServices.CallerFilePath()> Optional filePath As String = Nothing,
                                        <System.Runtime.CompilerServices.CallerMemberName()> Optional methodName As String = Nothing)
            With configuration
                RENNONOR.DataLayer?.ErrorLog.Save(Nothing, Nothing, .AbortErrorMessage, .AbortErrorType, If(screenName, methodName), Nothing, String.Format("{0}{1}{2}", filePath, vbNewLine, .AbortParameterText), Nothing)
                MessageBoxHelper.ShowOK(If(.UserAbortErrorMessage, String.Format("The screen could not continue and will close:{0}{0}{1}", vbNewLine, .AbortErrorMessage)), True)
                If .DialogForm IsNot Nothing Then
                    .DialogForm.DialogResult = DialogResult.Abort
                Else
                    CloseScreen(configuration)
                End If
            End With
        End Sub

        ''' <summary>
        ''' Tells the user why, then closes the program.
        ''' </summary>
        Public Sub PerformLogOut(message As String)
            IsAutoLogOutInProgress = True
            MessageBoxHelper.ShowOK(message, True)
            Close()
        End Sub

        ''' <summary>
        ''' Logs a failed call a screen made, with the screen's file and method, beside the row the
        ''' data layer logged for the call itself.
        ''' </summary>
        Public Sub LogScreenProcResultError(procResult As ProcResult, Optional fileName As String = Nothing, Optional methodName As String = Nothing)
            RENNONOR.DataLayer.ErrorLog.Save(Nothing, procResult.ErrorNumber, procResult.ExtendedErrorMessage, ErrorType.ScreenProcResultError, If(methodName, procResult.EventName), procResult.ExecutionTime, fileName, Nothing)
        End Sub

        Public Sub LogCustomMethodException(ex As Exception, Optional fileName As String = Nothing, Optional methodName As String = Nothing)
            RENNONOR.DataLayer.ErrorLog.Save(Nothing, ex.HResult, ex.ToString, ErrorType.CustomMethodUnhandledError, methodName, Nothing, fileName, Nothing)
        End Sub

#Region " Login "

        ''' <summary>
        ''' Shows the login until the user connects or cancels. Login_Instance comes first where
        ''' instances are configured; Alt+F5 there goes on to the full login.
        ''' </summary>
        Private Function Login() As Boolean
            ' InitialiseMAINFORMSV sets an empty AppInstances list, so with it the first pass goes
            ' straight to Login_Full.
            Dim isFullLogin As Boolean = MAINFORMSV.AppInstances.Count = 0

            ' The loop repeats after each failed Connect, which has already shown its message, and
            ' ends only on a successful Connect or a cancelled dialog.
            Do
                ' A fresh object is needed on every pass because Connect prefixes UserName in
                ' place; reusing one would prefix the name twice.
                Dim credentials As New AppDBCredentials With {.APPNAMESPACE = RENNONOR.AppNamespace}

                If isFullLogin Then
                    Dim result = OpenDialog(GetType(Screens.Login_Full.Editor.Configuration), New Screens.Login_Full.Editor.SpawnParameters With {
                                            .ServerName = WFSV.PersistentSettings.LastDatabaseServer,
                                            .DatabaseName = WFSV.PersistentSettings.LastDatabase})
                    If result.Result <> DialogResult.OK Then Return False
                    With CType(result.Fields, Screens.Login_Full.Editor.Fields)
                        credentials.Server = .ServerNameTextBox.Value
                        credentials.Database = .DatabaseNameTextBox.Value
                        credentials.UserName = .UserNameTextBox.Value
                        credentials.Password = .PasswordNameTextBox.Value
                    End With
                Else
                    Dim result = OpenDialog(GetType(Screens.Login_Instance.Editor.Configuration), New Screens.Login_Instance.Editor.SpawnParameters With {
                                            .AppInstance = WFSV.PersistentSettings.LastAppInstance})
                    ' Fields are read before the result is checked because IsFullLogin is needed
                    ' even when the dialog was cancelled.
                    Dim fields = CType(result.Fields, Screens.Login_Instance.Editor.Fields)
                    If result.Result <> DialogResult.OK Then
                        If fields.IsFullLogin Then
                            isFullLogin = True
                            ' Once switched to the full login, the loop never returns to the
                            ' instance login.
                            Continue Do
                        End If
                        Return False
                    End If
                    credentials.Server = fields.ServerName
                    credentials.Database = fields.DatabaseName
                    credentials.UserName = fields.UserNameTextBox.Value
                    credentials.Password = fields.PasswordNameTextBox.Value
                    ' The chosen instance is remembered before Connect, so it is kept even when
                    ' the attempt fails, unlike the server and database below.
                    WFSV.PersistentSettings.LastAppInstance = fields.AppInstanceComboBox.SelectedValue
                End If

                If Connect(credentials) Then
                    ' The server and database are stored only after a successful Connect, so they
                    ' prefill the next full login.
                    WFSV.PersistentSettings.LastDatabaseServer = credentials.Server
                    WFSV.PersistentSettings.LastDatabase = credentials.Database
                    Return True
                End If
            Loop
        End Function

        ''' <summary>
        ''' Connects the data layer, runs the login procedure (through the two-factor dialogs when
        ''' the user has two-factor on) and loads the user's permissions into WFSV.CurrentUser. A
        ''' failure shows its message and returns False, so the login is shown again.
        ''' </summary>
        Private Function Connect(credentials As AppDBCredentials) As Boolean
            ' The SQL login is the application namespace, an underscore, then the user name.
            credentials.UserName = RENNONOR.AppNamespace & "_" & credentials.UserName
            Dim dataLayer As New AppDBService(credentials)
            ' The shared data layer is replaced before OpenConn, so even a failed attempt leaves
            ' the new one in place for the logging methods.
            RENNONOR.DataLayer = dataLayer
            RENNONOR.LastDatabaseServer = credentials.Server

            If Not dataLayer.OpenConn(credentials.Server, credentials.Database, credentials.UserName, credentials.Password) Then
                MessageBoxHelper.ShowOK(String.Format("Could not connect to {0} on {1}:{2}{2}{3}", credentials.Database, credentials.Server, vbNewLine, dataLayer.DBConnection.ConnectionError), False)
                Return False
            End If

            ' The lookup uses the prefixed name. A successful call with no rows gives the "not set
            ' up" message, while a failed call shows the data layer's own message.
            Dim user = dataLayer.DBUser_ByUserName.Get(credentials.UserName)
            If Not user.Success OrElse user.IsEmpty Then
                MessageBoxHelper.ShowOK(If(user.Success, String.Format("The user '{0}' is not set up in {1}.", credentials.UserName, credentials.Database), user.UserErrorMessage), False)
                Return False
            End If
            Dim userRow = user.Data.Rows(0)
            ' Field(Of Integer) is not nullable, so DBUSERID must never be null here.
            Dim dbUserID = userRow.Field(Of Integer)(Common.DAL.Silos.DBUser_ByUserName.Fields.DBUSERID)

            Dim isTrustDevice As Boolean = False
            Dim twoFactorTypeID As Integer? = Nothing
            ' A null HASTWOFACTOR counts as off. A null stored machine name compares as an empty
            ' string, which never equals MachineName, so the prompts appear; only a matching
            ' machine skips them.
            If If(userRow.Field(Of Boolean?)(Common.DAL.Silos.DBUser_ByUserName.Fields.HASTWOFACTOR), False) AndAlso
                userRow.Field(Of String)(Common.DAL.Silos.DBUser_ByUserName.Fields.TWOFACTORMACHINENAME) <> Environment.MachineName Then

                Dim typeResult = OpenDialog(GetType(Screens.Login_TwoFactor.Editor.Configuration), New Screens.Login_TwoFactor.Editor.SpawnParameters)
                If typeResult.Result <> DialogResult.OK Then Return False
                ' The chosen two-factor type decides which request procedure runs and is later
                ' passed to the Login procedure.
                twoFactorTypeID = CType(typeResult.Fields, Screens.Login_TwoFactor.Editor.Fields).TwoFactorTypeIDComboBox.SelectedValue

                ' The code is requested (queued for mailing, or set up for the authenticator app) before it is asked for.
                Dim requestResult = If(twoFactorTypeID = TwoFactorType.Authenticator_App,
                                       New Common.DAL.Silos.DBUser_TwoFactorAuthenticatorRequest.API(credentials).Execute(dbUserID),
                                       New Common.DAL.Silos.DBUser_TwoFactorAccessCodeRequest.API(credentials).Execute(dbUserID))
                ' Any failed request or validation call ends this attempt, and the loop in Login
                ' shows the login again.
                If Not MainFormHelpers.HandleProcResult(requestResult) Then Return False
                Dim config = dataLayer.Config.Get()
                ' A missing email address becomes an empty string before masking.
                Dim emailAddress = If(userRow.Field(Of String)(Common.DAL.Silos.DBUser_ByUserName.Fields.EMAILADDRESS), "")

                ' The mask keeps the first character and everything from the last @ onward,
                ' replacing the rest with ***; text without an @ is left unchanged. Setup text
                ' shows only while no secret key is stored.
                Dim validateResult = OpenDialog(GetType(Screens.Login_TwoFactorValidate.Editor.Configuration), New Screens.Login_TwoFactorValidate.Editor.SpawnParameters With {
                                                .CompositeUserName = userRow.Field(Of String)(Common.DAL.Silos.DBUser_ByUserName.Fields.COMPOSITEUSERNAME),
                                                .TwoFactorTypeID = twoFactorTypeID,
                                                .IsAppSetupTextVisible = String.IsNullOrEmpty(userRow.Field(Of String)(Common.DAL.Silos.DBUser_ByUserName.Fields.TWOFACTORSECRETKEY)),
                                                .MaskedEmailAddress = System.Text.RegularExpressions.Regex.Replace(emailAddress, "(?<=^.).*(?=@)", "***"),
                                                .TwoFactorExpiryDays = If(config.IsEmpty, Nothing, config.Data.Rows(0).Field(Of Integer?)(Common.DAL.Silos.Config.Fields.TWOFACTOREXPIRYDAYS))})
                If validateResult.Result <> DialogResult.OK Then Return False
                With CType(validateResult.Fields, Screens.Login_TwoFactorValidate.Editor.Fields)
                    ' The entered code is checked by the DBUser_ValidateCode procedure, not in the
                    ' dialog.
                    Dim codeResult = New Common.DAL.Silos.DBUser_ValidateCode.API(credentials).Execute(dbUserID, ValidationCode:= .AccessCodeTextBox.Value)
                    If Not MainFormHelpers.HandleProcResult(codeResult) Then Return False
                    ' An unchecked box or a null IsChecked both mean the device is not trusted.
                    isTrustDevice = If(.IsTrustDeviceCheckBox.IsChecked, False)
                End With
            End If

            ' Every user reaches the Login procedure, and a user who skipped two-factor passes
            ' Nothing as the type and False for trust.
            If Not MainFormHelpers.HandleProcResult(New Common.DAL.Silos.Login.API(credentials).Execute(dbUserID, Nothing, Environment.MachineName, isTrustDevice, twoFactorTypeID)) Then Return False

            ' Permissions are also fetched by the prefixed user name and become the
            ' SecurityContext below.
            Dim permissions = dataLayer.DBUserPermission.Get(credentials.UserName)
            If Not permissions.Success Then
                MessageBoxHelper.ShowOK(permissions.UserErrorMessage, False)
                Return False
            End If

            ' The credentials and CurrentUser are set only after every step has passed, so a
            ' failed attempt does not replace them.
            _credentials = credentials
            WFSV.CurrentUser = New User With {
                .UserID = dbUserID,
                .UserName = userRow.Field(Of String)(Common.DAL.Silos.DBUser_ByUserName.Fields.USERNAME),
                .DisplayName = userRow.Field(Of String)(Common.DAL.Silos.DBUser_ByUserName.Fields.DISPLAYNAME),
                .UserRole = userRow.Field(Of String)(Common.DAL.Silos.DBUser_ByUserName.Fields.USERROLENAME),
                .IsTemporaryPassword = If(userRow.Field(Of Boolean?)(Common.DAL.Silos.DBUser_ByUserName.Fields.ISTEMPORARYPASSWORD), False),
                .SecurityContext = New SecurityContext(permissions.Data)}
            Return True
        End Function

        ''' <summary>
        ''' The signed-in user's credentials for another database of the same login.
        ''' </summary>
        Public Shared Function GetCredentials(appNamespace As String, server As String, database As String) As AppDBCredentials
            ' Only the server, database and namespace change. The user name keeps the prefix of
            ' this program's namespace, and before any login the user name and password are
            ' Nothing.
            Return New AppDBCredentials With {.APPNAMESPACE = appNamespace, .Server = server, .Database = database, .UserName = _credentials?.UserName, .Password = _credentials?.Password}
        End Function

#End Region

    End Class

End Namespace
