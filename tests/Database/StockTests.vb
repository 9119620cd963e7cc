' Tests of the stock procedures (database/procedures/stock-lookups.sql) through the DAL's silos.
' They share the fixture's product 1, so each compares the stock with what it was before.
Imports Xunit
Imports ZALRONOR.Common.DAL
Imports ZALRONOR.Common.DAL.Framework

Namespace Database

    ''' <summary>
    ''' Shares the "Database" collection. Because the fixture's products and jobs are shared,
    ''' assertions compare with amounts read just before rather than fixed totals, except where the
    ''' fixture's data sets them.
    ''' </summary>
    <Collection("Database")>
    Public Class StockTests

        Private ReadOnly _db As DatabaseFixture

        Public Sub New(fixture As DatabaseFixture)
            _db = fixture
        End Sub

        ''' <summary>
        ''' Sums the current stock of product 1 over every row at one location.
        ''' </summary>
        Private Function StockAt(stockLocationID As Integer) As Decimal
            Dim rows = New Silos.Movement_CurrentStock.API(_db.Credentials).Get(Nothing, Nothing, 1, Nothing, stockLocationID).Data.Rows.Cast(Of DataRow)()
            Return rows.Sum(Function(r) CDec(r("STOCKQTY")))
        End Function

        <Fact>
        Public Sub AddedStockShowsInTheCurrentStockRowReturned()
            Dim before As Decimal = StockAt(1)

            ' Adds 7 of product 1 at location 1. ReturnValue is then used as the second filter of
            ' the current-stock lookup, which must give back the row at location 1.
            Dim result = New Silos.Movement_StockAdd.API(_db.Credentials).Execute(Nothing, "test", 1, Nothing, 1, 7D)

            Assert.True(result.Success, result.UserErrorMessage)
            Dim row = New Silos.Movement_CurrentStock.API(_db.Credentials).Get(Nothing, result.ReturnValue, Nothing, Nothing, Nothing).Data.Rows(0)
            Assert.Equal(1, CInt(row("STOCKLOCATIONID")))
            ' This holds because the collection runs one test at a time, so nothing else changes
            ' this stock between the two reads.
            Assert.Equal(before + 7D, CDec(row("STOCKQTY")))
        End Sub

        <Fact>
        Public Sub ScrappingMoreThanTheStockIsRefused()
            ' Asking for one more than the whole stock at location 1 always exceeds it.
            Dim result = New Silos.Movement_StockScrap.API(_db.Credentials).Execute(Nothing, "test", 1, Nothing, 1, StockAt(1) + 1D)

            Assert.False(result.Success)
            Assert.Contains("more than the stock", result.ErrorMessage)
        End Sub

        <Fact>
        Public Sub MoveWithoutAFromLocationTakesTheLocationHoldingMost()
            ' Adds location 2's stock plus 4 to location 1, so location 1 holds at least 4 more
            ' than location 2, enough to move 3 from.
            Assert.True(New Silos.Movement_StockAdd.API(_db.Credentials).Execute(Nothing, Nothing, 1, Nothing, 1, StockAt(2) + 4D).Success)
            Dim from As Decimal = StockAt(1), [to] As Decimal = StockAt(2)

            ' No from-location is given, and the destination is location 2. The asserts check that
            ' the 3 came out of location 1.
            Dim result = New Silos.Movement_StockMove.API(_db.Credentials).Execute(Nothing, Nothing, 1, Nothing, 3D, 2)

            Assert.True(result.Success, result.UserErrorMessage)
            Assert.Equal(from - 3D, StockAt(1))
            Assert.Equal([to] + 3D, StockAt(2))
            ' The move's returned value leads to its row at the destination location.
            Assert.Equal(2, CInt(New Silos.Movement_CurrentStock.API(_db.Credentials).Get(Nothing, result.ReturnValue, Nothing, Nothing, Nothing).Data.Rows(0)("STOCKLOCATIONID")))
        End Sub

        <Fact>
        Public Sub ConfirmedStocktakeSetsTheStockToTheCountAndRecordsTheDifference()
            ' Adds 5 at location 2 so a count of 2 below the stock is possible.
            Assert.True(New Silos.Movement_StockAdd.API(_db.Credentials).Execute(Nothing, Nothing, 1, Nothing, 2, 5D).Success)
            Dim take = New Silos.StockTake.API(_db.Credentials).Save(1, Nothing, 2)
            Assert.True(take.Success, take.ErrorMessage)
            Dim expected As Decimal = StockAt(2)

            Dim confirm As New Silos.StockTake_Confirm.API(_db.Credentials)
            ' A stocktake with no counted items cannot be confirmed.
            Assert.Contains("no items", confirm.Execute(take.ReturnValue).ErrorMessage)
            ' Counts 2 fewer than the stock at location 2.
            Assert.True(New Silos.StocktakeItem.API(_db.Credentials).Save(expected - 2D, 1, Nothing, 2, take.ReturnValue, Nothing).Success)
            Assert.True(confirm.Execute(take.ReturnValue).Success)

            Assert.Equal(expected - 2D, StockAt(2))
            ' Movements of type 4 linked to this stocktake hold the correction.
            Dim corrections = New Silos.Movement.API(_db.Credentials).Get(Nothing, Nothing, False, Nothing, 4, Nothing, Nothing, Nothing, Nothing, Nothing, take.ReturnValue, Nothing).Data
            ' The correction is −2, the count less the stock.
            Assert.Equal(-2D, CDec(corrections.Rows(0)("ITEMQTY")))
            ' A second confirmation is refused.
            Assert.Contains("already been confirmed", confirm.Execute(take.ReturnValue).ErrorMessage)
        End Sub

        <Fact>
        Public Sub AddedStockIsAllocatedToTheFirstJobNeedingItAndCanBeTransferred()
            ' Adds 5 of product 2, and the correction shares it out to jobs in turn: by the
            ' asserts, job 1 takes 4 and job 2 the remaining 1.
            Dim added = New Silos.Movement_StockAdd.API(_db.Credentials).Execute(Nothing, Nothing, 2, Nothing, 1, 5D)
            Assert.True(New Silos.StockAllocation_Correction.API(_db.Credentials).Execute(added.ReturnValue).Success)
            Assert.Equal(4D, Allocated(1))
            Assert.Equal(1D, Allocated(2))

            Dim transfer As New Silos.StockAllocation_Transfer.API(_db.Credentials)
            ' Job 1 holds 4, so moving 5 is refused. Moving 2 leaves 4 − 2 = 2 on job 1 and gives
            ' 1 + 2 = 3 to job 2.
            Assert.Contains("more than the Job holds", transfer.Execute(5D, 1, Nothing, 2).ErrorMessage)
            Assert.True(transfer.Execute(2D, 1, Nothing, 2).Success)

            Assert.Equal(2D, Allocated(1))
            Assert.Equal(3D, Allocated(2))
        End Sub

        ''' <summary>
        ''' Sums the quantity allocated to a job for one product, which is product 2 unless another
        ''' is given.
        ''' </summary>
        Private Function Allocated(jobID As Integer, Optional productID As Integer = 2) As Decimal
            Return New Silos.StockAllocation_Available_List.API(_db.Credentials).Get(Nothing, Nothing, jobID, productID, Nothing).Data.Rows.Cast(Of DataRow)().
                Sum(Function(r) CDec(r("ALLOCATEDQTY")))
        End Function

        <Fact>
        Public Sub ReallocatingMovesTheProductChosenWhenTheJobHoldsOthersWithoutAPurchaseOrderLine()
            ' Adds 2 each of products 3 and 4 and allocates them.
            For Each productID In {3, 4}
                Dim added = New Silos.Movement_StockAdd.API(_db.Credentials).Execute(Nothing, Nothing, productID, Nothing, 1, 2D)
                Assert.True(New Silos.StockAllocation_Correction.API(_db.Credentials).Execute(added.ReturnValue).Success)
            Next
            Dim plate As Decimal = Allocated(3, 3), box As Decimal = Allocated(3, 4)
            ' ROWID picks job 3's allocation row for product 4, and the single-row read gives its
            ' purchase order line, which may be empty.
            Dim rowID = New Silos.StockAllocation_Available_List.API(_db.Credentials).Get(Nothing, Nothing, 3, 4, Nothing).Data.Rows(0)("ROWID")
            Dim chosen = New Silos.StockAllocation_Available.API(_db.Credentials).Get(rowID)

            ' Moves 1 from job 3 to job 2 using that row's purchase order line. Only product 4
            ' must drop by 1, while product 3 stays as it was.
            Dim result = New Silos.StockAllocation_Transfer.API(_db.Credentials).Execute(1D, 3, chosen.GetSingleValue(Of Integer?)("PURCHASEORDERLINEID"), 2)

            Assert.True(result.Success, result.ErrorMessage)
            Assert.Equal(box - 1D, Allocated(3, 4))
            Assert.Equal(plate, Allocated(3, 3))
        End Sub

        <Fact>
        Public Sub NewVatTypeWithoutSortOrderGoesLastAndAnEditKeepsItsOrder()
            ' Ticks make the name unique, and Nothing as sort order asks the database to choose
            ' one.
            Dim saved = New Silos.VATType.API(_db.Credentials).Save(True, Nothing, Nothing, "Sort test " & Date.Now.Ticks)
            Assert.True(saved.Success, saved.ErrorMessage)
            Dim rows = New Silos.VATType.API(_db.Credentials).Get().Data.Rows.Cast(Of DataRow)()
            Dim order As Integer = CInt(rows.Single(Function(r) CInt(r("VATTYPEID")) = CInt(saved.ReturnValue))("SORTORDER"))
            ' The new type's sort order must be above every other type's.
            Assert.True(order > rows.Where(Function(r) CInt(r("VATTYPEID")) <> CInt(saved.ReturnValue)).Max(Function(r) CInt(r("SORTORDER"))))

            ' Editing the type without giving a sort order keeps the one it was given.
            Assert.True(New Silos.VATType.API(_db.Credentials).Save(False, Nothing, saved.ReturnValue, "Sort test edited " & Date.Now.Ticks).Success)
            Dim edited = New Silos.VATType.API(_db.Credentials).Get().Data.Rows.Cast(Of DataRow)().Single(Function(r) CInt(r("VATTYPEID")) = CInt(saved.ReturnValue))
            Assert.Equal(order, CInt(edited("SORTORDER")))
        End Sub

        <Fact>
        Public Sub StockRequirementIsWhatTheJobsNeedBeyondTheStockAndCanBeAskedAgain()
            Dim api As New Silos.Movement_CurrentStockReq.API(_db.Credentials)
            ' The requirement is asked for twice, with the third argument True and then False, and
            ' both calls must succeed.
            Dim first = api.Get(Nothing, False, True, Nothing, 2, Nothing, Nothing)
            Dim result = api.Get(Nothing, False, False, Nothing, 2, Nothing, Nothing)

            Assert.True(first.Success, first.UserErrorMessage)
            Assert.True(result.Success, result.UserErrorMessage)
            Dim row = result.Data.Rows(0)
            Assert.Equal(7D, CDec(row("BOMQTY")))
            ' PURCHASEQTY is the need beyond stock and pending, never below 0. For example, BOM 7
            ' with target 0, stock 3 and pending 0 gives 4.
            Assert.Equal(Math.Max(0D, 7D + CDec(row("TARGETQTY")) - CDec(row("STOCKQTY")) - CDec(row("PENDINGQTY"))), CDec(row("PURCHASEQTY")))
        End Sub

        <Fact>
        Public Sub EachProductNeedingAPurchaseLinksToItsOwnJobs()
            ' Stock of product 4 is added before the requirement of product 3 is read.
            Assert.True(New Silos.Movement_StockAdd.API(_db.Credentials).Execute(Nothing, Nothing, 4, Nothing, 1, 5D).Success)

            Dim product = New Silos.Movement_CurrentStockReq.API(_db.Credentials).Get(Nothing, False, True, 3, Nothing, Nothing, Nothing).Data.Rows(0)
            Dim jobs = New Silos.JobProduct_StockRequiredList.API(_db.Credentials).Get(Nothing, False, 3, Nothing, Nothing, Nothing).Data.Rows.Cast(Of DataRow)()

            Assert.Equal(3, CInt(product("PRODUCTID")))
            ' The product's requirement row and its job row share a ROWNO, and that job row must
            ' be for the same product.
            Assert.Equal(3, CInt(jobs.Single(Function(r) CInt(r("ROWNO")) = CInt(product("ROWNO")))("PRODUCTID")))
        End Sub

        <Fact>
        Public Sub OverlappingVatRateIsRefused()
            ' A new rate for VAT type 1 whose period overlaps an existing one is refused.
            Dim result = New Silos.VATRate.API(_db.Credentials).Save(#2020-01-01#, Nothing, 17.5D, Nothing, 1)

            Assert.False(result.Success)
            Assert.Contains("overlap", result.ErrorMessage)
        End Sub

    End Class

End Namespace
