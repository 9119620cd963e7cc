' Tests of the sales-jobs procedures (database/procedures/sales-jobs.sql) through the DAL's silos:
' quotes to jobs, bills of materials, pick lists moving stock, timesheet costs. Each test makes
' its own client, quote, job and products in the shared database of the fixture.
Imports Xunit
Imports ZALRONOR.Common.DAL
Imports ZALRONOR.Common.DAL.Framework

Namespace Database

    ''' <summary>
    ''' Shares the "Database" collection and fixture. Every client, quote and job is made fresh, so
    ''' counts and totals are those of this test alone.
    ''' </summary>
    <Collection("Database")>
    Public Class SalesJobsTests

        Private ReadOnly _db As DatabaseFixture

        Public Sub New(fixture As DatabaseFixture)
            _db = fixture
        End Sub

        ''' <summary>
        ''' Turns a save into the new row's id, or fails the test with the procedure's message.
        ''' </summary>
        Private Shared Function Saved(result As ProcResult) As Integer
            Assert.True(result.Success, result.ErrorMessage)
            Return CInt(result.ReturnValue)
        End Function

        Private Function NewQuote() As Integer
            Dim clientID = Saved(New Silos.Client.API(_db.Credentials).Save(Nothing, Nothing, Nothing, "Client " & Guid.NewGuid().ToString("N"), Nothing, Nothing, True, Nothing, Nothing, Nothing, Nothing, Nothing))
            ' The quote price of 20000 is what the job is expected to take over as its job price.
            Return Saved(New Silos.Quote.API(_db.Credentials).Save(Nothing, Nothing, Nothing, Nothing, clientID, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Date.Today, Nothing, 20000D, Nothing, Nothing, Nothing, 1, Nothing, Nothing))
        End Function

        Private Function QuoteRow(quoteID As Integer) As DataRow
            Return New Silos.Quote.API(_db.Credentials).Get(quoteID).Data.Rows(0)
        End Function

        Private Function JobOf(quoteID As Integer) As DataRow
            ' Finds the job by the quote it came from, because the create call's result is not
            ' used as an id.
            Return New Silos.Job_List.API(_db.Credentials).Get(QuoteID:=quoteID).Data.Rows(0)
        End Function

        Private Function NewJob() As Integer
            Dim quoteID = NewQuote()
            ' Creates a job from a fresh quote and looks its id up through the quote.
            Assert.True(New Silos.Job_CreateFromQuote.API(_db.Credentials).Execute(Nothing, Nothing, quoteID, Date.Today).Success)
            Return CInt(JobOf(quoteID)("JOBID"))
        End Function

        Private Function NewProduct(productTypeID As Integer) As Integer
            Return Saved(New Silos.Product.API(_db.Credentials).Save(Nothing, 1, Nothing, True, False, Nothing, Nothing, "Part " & Guid.NewGuid().ToString("N"), productTypeID, Nothing))
        End Function

        Private Function StockOf(productID As Integer) As Decimal
            ' Adds up STOCKQTY over every row for the product at location 1.
            Return New Silos.Movement_CurrentStock.API(_db.Credentials).Get(Nothing, Nothing, productID, Nothing, 1).Data.Rows.Cast(Of DataRow)().Sum(Function(r) CDec(r("STOCKQTY")))
        End Function

        <Fact>
        Public Sub QuoteBecomesAJobWithItsConfirmedOptionsAndIsAccepted()
            Dim quoteID = NewQuote()
            Dim options As New Silos.QuoteOption.API(_db.Credentials)
            ' The True option counts as confirmed and the False one does not, so only the first
            ' should reach the job.
            Saved(options.Save(True, "Tail lift", 1500D, quoteID, Nothing))
            Saved(options.Save(False, "Paint", 500D, quoteID, Nothing))

            Assert.True(New Silos.Job_CreateFromQuote.API(_db.Credentials).Execute(Nothing, Nothing, quoteID, Date.Today).Success)

            Dim job = JobOf(quoteID)
            ' The job price is the quote's 20000 alone, without the option prices.
            Assert.Equal(20000D, CDec(job("JOBPRICE")))
            Dim jobOptions = New Silos.JobOption.API(_db.Credentials).Get(CInt(job("JOBID"))).Data
            Assert.Equal(1, jobOptions.Rows.Count)
            Assert.Equal(1500D, CDec(jobOptions.Rows(0)("PRICEEXCVAT")))
            ' Making the job moves the quote to status 3, and the quote can no longer be
            ' cancelled.
            Assert.Equal(3, CInt(QuoteRow(quoteID)("QUOTESTATUSID")))
            Assert.Contains("has a Job", New Silos.Quote_Cancel.API(_db.Credentials).Execute(quoteID).ErrorMessage)
        End Sub

        <Fact>
        Public Sub SavingOrDeletingAJobOptionKeepsTheJobsOptionTotal()
            Dim jobID = NewJob()
            Dim options As New Silos.JobOption.API(_db.Credentials)
            ' Each save or delete of a job option keeps the job's option total up to date: 1500 +
            ' 500 = 2000, then 1500 once the paint option goes.
            Saved(options.Save(jobID, Nothing, "Tail lift", 1500D))
            Dim paintID = Saved(options.Save(jobID, Nothing, "Paint", 500D))
            Assert.Equal(2000D, CDec(New Silos.Job.API(_db.Credentials).Get(jobID).Data.Rows(0)("TOTALOPTIONPRICEEXCVAT")))

            Assert.True(options.Delete(paintID).Success)

            Assert.Equal(1500D, CDec(New Silos.Job.API(_db.Credentials).Get(jobID).Data.Rows(0)("TOTALOPTIONPRICEEXCVAT")))
        End Sub

        <Fact>
        Public Sub CopyMakesANewVersionOrANewQuoteNumber()
            Dim quoteID = NewQuote()
            Dim copy As New Silos.Quote_Copy.API(_db.Credentials)

            ' False keeps the quote number and makes version 2, while True gives the copy a new
            ' quote number.
            Dim version = Saved(copy.Execute(Nothing, Nothing, False, Nothing, Nothing, Date.Today, quoteID))
            Dim fresh = Saved(copy.Execute(Nothing, Nothing, True, Nothing, Nothing, Date.Today, quoteID))

            Assert.Equal(QuoteRow(quoteID)("QUOTENO"), QuoteRow(version)("QUOTENO"))
            Assert.Equal(2, CInt(QuoteRow(version)("VERSIONNO")))
            Assert.NotEqual(QuoteRow(quoteID)("QUOTENO"), QuoteRow(fresh)("QUOTENO"))
        End Sub

        <Fact>
        Public Sub StatusFollowsSendingButARejectionStays()
            Dim quoteID = NewQuote()
            Dim setStatus As New Silos.Quote_SetStatus.API(_db.Credentials)

            Assert.True(New Silos.Quote_MarkAsSent.API(_db.Credentials).Execute(quoteID).Success)
            ' With no status given, the status is worked out from the quote having been sent,
            ' which gives 2.
            Assert.True(setStatus.Execute(quoteID, Nothing).Success)
            Assert.Equal(2, CInt(QuoteRow(quoteID)("QUOTESTATUSID")))

            ' An explicit status of 4 is kept when the status is worked out again.
            Assert.True(setStatus.Execute(quoteID, 4).Success)
            Assert.True(setStatus.Execute(quoteID, Nothing).Success)
            Assert.Equal(4, CInt(QuoteRow(quoteID)("QUOTESTATUSID")))
        End Sub

        <Fact>
        Public Sub AProductSelectionOnTheBillOfMaterialsStandsForItsItemsTimesTheQuantity()
            ' The type 3 kit holds 2 of a and 3 of b.
            Dim kit = NewProduct(3), a = NewProduct(1), b = NewProduct(1)
            Saved(New Silos.ProductSelectionItem.API(_db.Credentials).Save(2D, kit, a, Nothing, Nothing))
            Saved(New Silos.ProductSelectionItem.API(_db.Credentials).Save(3D, kit, b, Nothing, Nothing))
            Dim jobID = NewJob()

            ' Two kits on the bill of materials stand for 2 × 2 = 4 of a and 3 × 2 = 6 of b. The
            ' sums below allow for each product being spread over several rows.
            Saved(New Silos.JobProduct.API(_db.Credentials).Save(2D, jobID, Nothing, kit, Nothing))

            Dim items = New Silos.JobProductItem.API(_db.Credentials).Get(False, jobID).Data.Rows.Cast(Of DataRow)()
            Assert.Equal(4D, items.Where(Function(r) CInt(r("PRODUCTID")) = a).Sum(Function(r) CDec(r("ITEMQTY"))))
            Assert.Equal(6D, items.Where(Function(r) CInt(r("PRODUCTID")) = b).Sum(Function(r) CDec(r("ITEMQTY"))))
        End Sub

        <Fact>
        Public Sub PickListTakesStockIntoProductionAndAReturnListBringsItBack()
            Dim productID = NewProduct(1), jobID = NewJob()
            ' Puts 10 of the product into location 1, the location StockOf reads.
            Assert.True(New Silos.Movement_StockAdd.API(_db.Credentials).Execute(Nothing, Nothing, productID, Nothing, 1, 10D).Success)
            Saved(New Silos.JobProduct.API(_db.Credentials).Save(4D, jobID, Nothing, productID, Nothing))

            ' The pick list is made from the job's need of 4. While it is unconfirmed, the job
            ' cannot be completed.
            Dim pickID = Saved(New Silos.ProductionList_Generate.API(_db.Credentials).Execute(jobID, Nothing))
            Assert.Contains("unconfirmed Production List", New Silos.Job_MarkAsComplete.API(_db.Credentials).Execute(jobID).ErrorMessage)
            Assert.True(New Silos.ProductionList_Confirm.API(_db.Credentials).Execute(pickID).Success)

            ' Confirming takes the 4 into production, leaving 10 − 4 = 6. The job shows 4 used,
            ' nothing still required, and status 5.
            Assert.Equal(6D, StockOf(productID))
            Dim total = New Silos.JobProduct_Total.API(_db.Credentials).Get(JobID:=jobID).Data.Rows(0)
            Assert.Equal(4D, CDec(total("USEDQTY")))
            Assert.Equal(0D, CDec(total("REQUIREDQTY")))
            Assert.Equal(5, CInt(New Silos.Job.API(_db.Credentials).Get(jobID).Data.Rows(0)("JOBSTATUSID")))

            Dim returnID = Saved(New Silos.ProductionList_GenerateReturnToStock.API(_db.Credentials).Execute(jobID, Nothing))
            Dim item = New Silos.ProductionListItem_ReturnToStock.API(_db.Credentials).Get(Nothing, returnID).Data.Rows(0)
            Dim returns As New Silos.ProductionListItem_ReturnToStock.API(_db.Credentials)
            ' Only 4 were taken, so returning 5 is refused. Returning 1 then brings stock to 6 + 1
            ' = 7 on confirmation.
            Assert.Contains("more than the quantity taken", returns.Save(5D, CInt(item("PRODUCTIONLISTITEMID")), 1).ErrorMessage)
            Assert.True(returns.Save(1D, CInt(item("PRODUCTIONLISTITEMID")), 1).Success)
            Assert.True(New Silos.ProductionList_Confirm.API(_db.Credentials).Execute(returnID).Success)

            Assert.Equal(7D, StockOf(productID))
        End Sub

        <Fact>
        Public Sub TimesheetHoursAreCostedAtTheTeamRolesRate()
            Dim jobID = NewJob()
            ' The team role costs 30 an hour.
            Dim roleID = Saved(New Silos.TeamRole.API(_db.Credentials).Save(30D, True, Nothing, "Fitter " & Guid.NewGuid().ToString("N")))

            Saved(New Silos.Timesheet.API(_db.Credentials).Save(Nothing, jobID, Nothing, Nothing, roleID, Date.Today, 7.5D, Nothing))

            ' 7.5 hours at 30 is 225.
            Assert.Equal(225D, CDec(New Silos.Timesheet.API(_db.Credentials).Get(JobID:=jobID).Data.Rows(0)("LINECOST")))
            ' The cost summary covers all jobs and is narrowed to this one. Labour is its only
            ' cost, so the total equals the labour cost.
            Dim summary = New Silos.Job_CostSummary.API(_db.Credentials).Get().Data.Rows.Cast(Of DataRow)().Single(Function(r) CInt(r("JOBID")) = jobID)
            Assert.Equal(225D, CDec(summary("LABOURCOST")))
            Assert.Equal(225D, CDec(summary("TOTALCOST")))
        End Sub

    End Class

End Namespace
