' Tests of the permissions procedures (database/procedures/permissions.sql) through the DAL's silos.
Imports Xunit
Imports ZALRONOR.Common.DAL
Imports ZALRONOR.Common.DAL.Framework

Namespace Database

    ''' <summary>
    ''' The "Database" collection makes xUnit run these test classes one after another and give each
    ''' the same DatabaseFixture. All of them therefore share one database, and each must leave the
    ''' data the others rely on as it found it.
    ''' </summary>
    <Collection("Database")>
    Public Class PermissionsTests

        ''' <summary>
        ''' Shared fixture whose Credentials open every silo API built in these tests.
        ''' </summary>
        Private ReadOnly _db As DatabaseFixture

        Public Sub New(fixture As DatabaseFixture)
            _db = fixture
        End Sub

        <Fact>
        Public Sub LoginReturnsTheSignedInUsersId()
            ' The login is expected to return user 1, the same id that the password and two-factor
            ' tests below treat as the signed-in user.
            Dim result As ProcResult = New Silos.Login.API(_db.Credentials).Execute(Nothing, 42, "test-pc", False, Nothing)

            Assert.True(result.Success, result.ErrorMessage)
            Assert.Equal(1, result.ReturnValue)
        End Sub

        <Fact>
        Public Sub AdministratorHasFullAccessToEveryGroupButUniversalReadOnly()
            ' With no role given, the rows read are one per security group, and the count fixes
            ' the number of groups at 23.
            Dim rows = New Silos.Permissions.API(_db.Credentials).Get(Nothing).Data.Rows.Cast(Of DataRow)()

            Assert.Equal(23, rows.Count())
            ' PERMISSIONTYPEID 1 is treated as full access. The "Universal Read Only" group is
            ' filtered out, so its value is not checked.
            Assert.All(rows.Where(Function(r) CStr(r("SECURITYGROUPNAME")) <> "Universal Read Only"),
                       Sub(r) Assert.Equal(1, CInt(r("PERMISSIONTYPEID"))))
        End Sub

        <Fact>
        Public Sub BuiltInRolePermissionCannotBeChanged()
            ' Reads role 1's row for security group 298, the group that a later test finds under
            ' the name "Stock".
            Dim adminStock = New Silos.DBUserRoleSecurity_List.API(_db.Credentials).Get(False, 298, 1).Data.Rows(0)

            ' Setting permission type 3 on role 1's own row must be refused. Only the words "built
            ' in" in the message are matched.
            Dim result = New Silos.DBUserRoleSecurity.API(_db.Credentials).Save(3, CInt(adminStock("USERROLESECURITYID")))

            Assert.False(result.Success)
            Assert.Contains("built in", result.ErrorMessage)
        End Sub

        <Fact>
        Public Sub NewRoleStartsDeniedAndTakesTheSavedPermission()
            ' A Nothing id creates the role, and ReturnValue carries its new id into both the
            ' lookup and the permissions read below.
            Dim role = New Silos.DBUserRole.API(_db.Credentials).Save(Nothing, "Stores Test")
            Assert.True(role.Success, role.ErrorMessage)
            Dim stock = New Silos.DBUserRoleSecurity_List.API(_db.Credentials).Get(False, 298, role.ReturnValue).Data.Rows(0)
            Assert.Equal("Access Denied", CStr(stock("PERMISSIONTYPENAME")))

            ' Unlike the built-in role's row, the new role's row accepts permission type 2.
            Assert.True(New Silos.DBUserRoleSecurity.API(_db.Credentials).Save(2, CInt(stock("USERROLESECURITYID"))).Success)

            Dim rows = New Silos.Permissions.API(_db.Credentials).Get(role.ReturnValue).Data.Rows.Cast(Of DataRow)()
            ' Single fails unless exactly one "Stock" row comes back, and that row must show the
            ' saved type 2.
            Assert.Equal(2, CInt(rows.Single(Function(r) CStr(r("SECURITYGROUPNAME")) = "Stock")("PERMISSIONTYPEID")))
        End Sub

        <Fact>
        Public Sub CheckPasswordReturnsTheUserOnlyForTheRightPassword()
            Dim api As New Silos.DBUser_CheckPassword.API(_db.Credentials)

            ' The right password returns the user id.
            Assert.Equal(1, api.Execute(1, "Zalronor-Admin-2026", Nothing).ReturnValue)
            ' A wrong password is not an error; the call simply returns no value.
            Assert.Null(api.Execute(1, "wrong", Nothing).ReturnValue)
        End Sub

        <Fact>
        Public Sub SecondUserWithTheSameUserNameIsRefused()
            ' The user name "admin" is already taken in the fixture's data, so a second user saved
            ' with it is refused.
            Dim result = New Silos.DBUser.API(_db.Credentials).Save(Nothing, "Someone", Nothing, True, Nothing, Nothing, Nothing, "admin", 1, Nothing, False, False)

            Assert.False(result.Success)
            Assert.Contains("already exists", result.ErrorMessage)
        End Sub

        <Fact>
        Public Sub TwoFactorCodeIsTheAuthenticatorAppsCodeAndAWrongOneIsRefused()
            ' The request gives user 1 a secret key. The test reads the key back so it can work
            ' out the current code itself.
            Assert.True(New Silos.DBUser_TwoFactorAuthenticatorRequest.API(_db.Credentials).Execute(1).Success)
            Dim secret = CStr(New Silos.DBUser.API(_db.Credentials).Get(1).Data.Rows(0)("TWOFACTORSECRETKEY"))
            Dim api As New Silos.DBUser_ValidateCode.API(_db.Credentials)

            ' The wrong code is picked to differ from the right one: "000000" normally, or
            ' "111111" when the current code happens to be "000000".
            Assert.False(api.Execute(1, ValidationCode:=If(TotpCode(secret) = "000000", "111111", "000000")).Success)
            Assert.Equal(1, api.Execute(1, ValidationCode:=TotpCode(secret)).ReturnValue)
        End Sub

        ' RFC 6238 code of a base32 secret, as an authenticator app shows it.
        Private Shared Function TotpCode(secret As String) As String
            ' Each base32 character becomes its 5-bit index as text. For example, 'C' (index 2)
            ' gives "00010", and the bits of the whole secret are joined into one string.
            Dim bits = String.Concat(secret.Select(Function(c) Convert.ToString("ABCDEFGHIJKLMNOPQRSTUVWXYZ234567".IndexOf(c), 2).PadLeft(5, "0"c)))
            ' Cuts the bit string into whole bytes, and trailing bits that do not fill 8 are
            ' dropped. For example, a 16-character secret (80 bits) gives 10 bytes.
            Dim key = Enumerable.Range(0, bits.Length \ 8).Select(Function(i) Convert.ToByte(bits.Substring(i * 8, 8), 2)).ToArray()
            ' The counter is the number of 30-second steps since the Unix epoch as an 8-byte Long.
            ' Reverse turns BitConverter's little-endian bytes into the big-endian order the HMAC
            ' input needs.
            Dim counter = BitConverter.GetBytes(DateTimeOffset.UtcNow.ToUnixTimeSeconds() \ 30).Reverse().ToArray()
            Dim hash = New System.Security.Cryptography.HMACSHA1(key).ComputeHash(counter)
            ' The low 4 bits of the last byte of the 20-byte SHA-1 hash pick an offset from 0 to
            ' 15, so offset + 3 never passes byte 19.
            Dim offset = hash(19) And 15
            ' The four bytes from the offset form a 31-bit number with the top bit masked off. It
            ' is taken mod 1,000,000 and padded to six digits, so 1234 gives "001234".
            Return (((CInt(hash(offset)) And &H7F) << 24 Or CInt(hash(offset + 1)) << 16 Or CInt(hash(offset + 2)) << 8 Or hash(offset + 3)) Mod 1000000).ToString("000000")
        End Function

        <Fact>
        Public Sub PasswordSavedWithoutAnIdIsTheSignedInUsers()
            Try
                ' With no user id, the password is saved for the signed-in user, and the save
                ' returns that user's id, 1.
                Dim result = New Silos.DBUserPassword.API(_db.Credentials).Save(Nothing, "Other-Pass-7", Nothing)

                Assert.True(result.Success, result.ErrorMessage)
                Assert.Equal(1, result.ReturnValue)
                Assert.Equal(1, New Silos.DBUser_CheckPassword.API(_db.Credentials).Execute(1, "Other-Pass-7", Nothing).ReturnValue)
            Finally
                ' Finally puts back the fixture's admin password even if an assertion failed, so
                ' the other tests can still check and use it.
                Call New Silos.DBUserPassword.API(_db.Credentials).Save(1, "Zalronor-Admin-2026", Nothing)
            End Try
        End Sub

        <Fact>
        Public Sub NewUserIsVerifiedAndWaitsForItsTemporaryPassword()
            Dim api As New Silos.DBUser.API(_db.Credentials)
            ' No id is given, so a new user is created, and its ReturnValue is used for the read
            ' and the delete below.
            Dim saved = api.Save(Nothing, "New Person", "new@example.com", True, Nothing, Nothing, "NP", "newperson", 1, Nothing, False, False)
            Assert.True(saved.Success, saved.ErrorMessage)

            Dim row = api.Get(saved.ReturnValue).Data.Rows(0)
            Assert.True(CBool(row("ISVERIFIED")))
            ' A new user is saved already verified but must reset its password before use.
            Assert.True(CBool(row("ISPASSWORDRESETREQUIRED")))
            ' Deleting the user keeps the shared database as the other tests expect it.
            Assert.True(api.Delete(saved.ReturnValue).Success)
        End Sub

    End Class

End Namespace
