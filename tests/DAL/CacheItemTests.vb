Imports Xunit
Imports ZALRONOR.Common.DAL
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers

Namespace DAL
    ''' <summary>
    ''' Cache expiry and the row cap (MaxRows), through a silo read against the seeded database
    ''' behind the SQL Server stand-in. The read uses DBProcData's settings for its procedure, so the
    ''' test sets them for usp_System_GetDayOfWeek (seven rows) and puts them back after.
    ''' </summary>
    <Collection("Database")>
    Public Class CacheItemTests

        ''' <summary>
        ''' The DBProcData row of usp_System_GetDayOfWeek, which SetProcData updates.
        ''' </summary>
        Private Const DayOfWeekProcID As Integer = 10020
        Private ReadOnly _fixture As Global.ZALRONOR.Tests.Database.DatabaseFixture

        Public Sub New(fixture As Global.ZALRONOR.Tests.Database.DatabaseFixture)
            _fixture = fixture
        End Sub

        ''' <summary>
        ''' Pipes one UPDATE to the mysql client as root on the test database. The settings text is
        ''' inserted verbatim, and the exit code is not checked.
        ''' </summary>
        Private Shared Sub SetProcData(settings As String)
            Using mysql As Process = Process.Start(New ProcessStartInfo("mysql", "-uroot " & Global.ZALRONOR.Tests.Database.DatabaseFixture.Database) With {
                    .UseShellExecute = False, .RedirectStandardInput = True})
                mysql.StandardInput.Write($"UPDATE DBProcData SET {settings} WHERE ProcID = {DayOfWeekProcID};")
                mysql.StandardInput.Close()
                mysql.WaitForExit()
            End Using
        End Sub

        ''' <summary>
        ''' The seven-row procedure is capped at 3 rows and reported as IsMaxRows, and
        ''' HandleDALIsMaxRows receives that same item. Expiry falls about 5 minutes ahead; the 4.9
        ''' lower bound allows for time spent in the call.
        ''' </summary>
        <Fact>
        Public Sub ReadIsCappedAtMaxRowsAndExpiresAfterItsMinutes()
            SetProcData("MaxRows = 3, CacheExpiryMins = 5")
            ' The global data layer and handler are saved so that Finally can restore them for the
            ' other tests that share the fixture.
            Dim saved = RENNONOR.DataLayer
            Dim savedHandler = RENNONOR.HandleDALIsMaxRows
            Dim handled As CacheItem = Nothing
            Try
                Dim c = _fixture.Credentials
                Dim db As New AppDBService(c)
                ' On failure, the connection error becomes the assertion message.
                Assert.True(db.OpenConn(c.Server, c.Database, c.UserName, c.Password), db.DBConnection.ConnectionError)
                RENNONOR.DataLayer = db
                RENNONOR.HandleDALIsMaxRows = Sub(item) handled = item

                Dim result = db.DayOfWeek.Get()

                Assert.True(result.Success, result.ExtendedErrorMessage)
                Assert.True(result.IsMaxRows)
                Assert.Equal(3, result.Data.Rows.Count)
                Assert.Same(result, handled)
                Assert.InRange(result.ExpiryDateTime, Date.Now.AddMinutes(4.9), Date.Now.AddMinutes(5))
                ' A second read within the expiry is served from the cache.
                Assert.Equal(result.CacheItemID, db.DayOfWeek.Get().CacheItemID)
            Finally
                RENNONOR.DataLayer = saved
                RENNONOR.HandleDALIsMaxRows = savedHandler
                ' NULL puts both settings back, so other tests read the procedure uncapped.
                SetProcData("MaxRows = NULL, CacheExpiryMins = NULL")
            End Try
        End Sub

        ''' <summary>
        ''' The active-only read is cached first, so it is the older entry. Backdating the second
        ''' entry expires it at once, and the next active-only read must come from the cache while
        ''' the expired entry leaves the list.
        ''' </summary>
        <Fact>
        Public Sub AnExpiredEntryIsDroppedWhenItIsNotTheOldest()
            Dim types As New Silos.CabType.API(_fixture.Credentials)
            Dim activeID = types.Get(IsActive:=True).CacheItemID
            Dim allID = types.Get().CacheItemID
            types.CacheItemList.Single(Function(i) i.CacheItemID = allID).ExpiryDateTime = Date.Now.AddMinutes(-1)

            ' The active-only entry, older but unexpired, serves the request; the expired one is gone.
            Assert.Equal(activeID, types.Get(IsActive:=True).CacheItemID)
            Assert.DoesNotContain(types.CacheItemList, Function(i) i.CacheItemID = allID)
        End Sub

        ''' <summary>
        ''' A failed Finalise must not be reusable: despite CacheExpiryMins of 5, the item is
        ''' already expired, holds no data and is sorted as a DALException.
        ''' </summary>
        <Fact>
        Public Sub FailedReadIsExpiredAndHoldsNoData()
            Dim item As New CacheItem(New DataTable()) With {.ProcName = "usp_System_GetDayOfWeek", .CacheExpiryMins = 5}
            item.Finalise(Nothing, Nothing, Nothing, New InvalidOperationException("Connection lost"))
            Assert.False(item.Success)
            Assert.True(item.ExpiryDateTime <= Date.Now)
            Assert.Null(item.Data)
            Assert.Equal(Constants.Enums.ErrorType.DALException, item.ErrorType)
        End Sub

    End Class
End Namespace
