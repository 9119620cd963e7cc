' Tests of the permissions procedures (database/procedures/permissions.sql) through the DAL's silos.
Imports Xunit
Imports ZALRONOR.Common.DAL
Imports ZALRONOR.Common.DAL.Framework

Namespace Database

    <Collection("Database")>
    Public Class PermissionsTests

        Private ReadOnly _db As SystemDatabaseFixture

        Public Sub New(fixture As SystemDatabaseFixture)
            _db = fixture
        End Sub

        <Fact>
        Public Sub LoginReturnsTheSignedInUsersId()
            Dim result As ProcResult = New Silos.Login.API(_db.Credentials).Execute(Nothing, 42, "test-pc", False, Nothing)

            Assert.True(result.Success, result.ErrorMessage)
            Assert.Equal(1, result.ReturnValue)
        End Sub

        <Fact>
        Public Sub AdministratorHasFullAccessToEveryGroupButUniversalReadOnly()
            Dim rows = New Silos.Permissions.API(_db.Credentials).Get(Nothing).Data.Rows.Cast(Of DataRow)()

            Assert.Equal(23, rows.Count())
            Assert.All(rows.Where(Function(r) CStr(r("SECURITYGROUPNAME")) <> "Universal Read Only"),
                       Sub(r) Assert.Equal(1, CInt(r("PERMISSIONTYPEID"))))
        End Sub

        <Fact>
        Public Sub BuiltInRolePermissionCannotBeChanged()
            Dim adminStock = New Silos.DBUserRoleSecurity_List.API(_db.Credentials).Get(False, 298, 1).Data.Rows(0)

            Dim result = New Silos.DBUserRoleSecurity.API(_db.Credentials).Save(3, CInt(adminStock("USERROLESECURITYID")))

            Assert.False(result.Success)
            Assert.Contains("built in", result.ErrorMessage)
        End Sub

        <Fact>
        Public Sub NewRoleStartsDeniedAndTakesTheSavedPermission()
            Dim role = New Silos.DBUserRole.API(_db.Credentials).Save(Nothing, "Stores Test")
            Assert.True(role.Success, role.ErrorMessage)
            Dim stock = New Silos.DBUserRoleSecurity_List.API(_db.Credentials).Get(False, 298, role.ReturnValue).Data.Rows(0)
            Assert.Equal("Access Denied", CStr(stock("PERMISSIONTYPENAME")))

            Assert.True(New Silos.DBUserRoleSecurity.API(_db.Credentials).Save(2, CInt(stock("USERROLESECURITYID"))).Success)

            Dim rows = New Silos.Permissions.API(_db.Credentials).Get(role.ReturnValue).Data.Rows.Cast(Of DataRow)()
            Assert.Equal(2, CInt(rows.Single(Function(r) CStr(r("SECURITYGROUPNAME")) = "Stock")("PERMISSIONTYPEID")))
        End Sub

        <Fact>
        Public Sub CheckPasswordReturnsTheUserOnlyForTheRightPassword()
            Dim api As New Silos.DBUser_CheckPassword.API(_db.Credentials)

            Assert.Equal(1, api.Execute(1, "Zalronor-Admin-2026", Nothing).ReturnValue)
            Assert.Null(api.Execute(1, "wrong", Nothing).ReturnValue)
        End Sub

        <Fact>
        Public Sub SecondUserWithTheSameUserNameIsRefused()
            Dim result = New Silos.DBUser.API(_db.Credentials).Save(Nothing, "Someone", Nothing, True, Nothing, Nothing, Nothing, "admin", 1, Nothing, False, False)

            Assert.False(result.Success)
            Assert.Contains("already exists", result.ErrorMessage)
        End Sub

    End Class

End Namespace
