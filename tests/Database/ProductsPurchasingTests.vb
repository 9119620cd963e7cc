' Tests of the products-purchasing procedures (database/procedures/products-purchasing.sql)
' through the DAL's silos: purchase order totals and status changes, supplier prices, product
' selections. Each test makes its own supplier and products in the fixture's shared database.
Imports Xunit
Imports ZALRONOR.Common.DAL
Imports ZALRONOR.Common.DAL.Framework

Namespace Database

    ''' <summary>
    ''' Runs in the shared "Database" collection with one fixture. Every supplier and product is
    ''' made fresh, so the tests do not depend on one another's rows.
    ''' </summary>
    <Collection("Database")>
    Public Class ProductsPurchasingTests

        Private ReadOnly _db As DatabaseFixture

        Public Sub New(fixture As DatabaseFixture)
            _db = fixture
        End Sub

        ''' <summary>
        ''' Turns a save into the new row's id, and fails the test with the procedure's error
        ''' message when the save did not succeed.
        ''' </summary>
        Private Shared Function Saved(result As ProcResult) As Integer
            Assert.True(result.Success, result.ErrorMessage)
            Return CInt(result.ReturnValue)
        End Function

        Private Function NewSupplier() As Integer
            ' A Guid in "N" format (32 hex digits) keeps each supplier name unique across repeated
            ' runs against the same database.
            Return Saved(New Silos.Supplier.API(_db.Credentials).Save(True, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, "Supplier " & Guid.NewGuid().ToString("N"), Nothing, Nothing))
        End Function

        Private Function NewProduct(productTypeID As Integer) As Integer
            ' The tests pass type 1 for plain parts and type 3 for a product that holds a
            ' selection of other products.
            Return Saved(New Silos.Product.API(_db.Credentials).Save(Nothing, 1, Nothing, True, False, Nothing, Nothing, "Part " & Guid.NewGuid().ToString("N"), productTypeID, Nothing))
        End Function

        Private Function NewPrice(supplierID As Integer, productID As Integer, code As String, isCurrent As Boolean) As Integer
            ' Every price is 100 per batch of 10 items. The totals asserted below, such as 3
            ' batches giving 30 items and 300 in goods, rest on these two numbers.
            Return Saved(New Silos.SupplierProduct.API(_db.Credentials).Save(100D, 10, True, isCurrent, code, productID, supplierID, Nothing))
        End Function

        ''' <summary>An open order with delivery 25 and one line of 3 batches at 100.</summary>
        Private Function NewOrder(ByRef lineID As Integer) As Integer
            Dim supplierID = NewSupplier()
            ' The price is current, so it is the one the order line is bought at.
            Dim priceID = NewPrice(supplierID, NewProduct(1), "X1", True)
            ' Delivery is 25. The False flag leaves the order empty; with True, as in the
            ' auto-populate test, the database adds lines itself.
            Dim orderID = Saved(New Silos.PurchaseOrder.API(_db.Credentials).Save(25D, 1, False, Nothing, Nothing, Nothing, Nothing, Date.Today, supplierID))
            ' The new line's id is handed back through the ByRef argument, for tests that edit or
            ' credit the line.
            lineID = Saved(New Silos.PurchaseOrderLine.API(_db.Credentials).Save(100D, 3D, 10, Nothing, Nothing, orderID, Nothing, priceID))
            Return orderID
        End Function

        ''' <summary>
        ''' Recalculates the line totals first and the order totals second, because the order sums
        ''' its lines, and only then reads the order row.
        ''' </summary>
        Private Function Order(orderID As Integer) As DataRow
            Assert.True(New Silos.PurchaseOrderLine_CalcTotals.API(_db.Credentials).Execute(orderID).Success)
            Assert.True(New Silos.PurchaseOrder_CalcTotals.API(_db.Credentials).Execute(orderID).Success)
            Return New Silos.PurchaseOrder.API(_db.Credentials).Get(orderID).Data.Rows(0)
        End Function

        <Fact>
        Public Sub OrderTotalIsTheLinesPlusDeliveryLessCredits()
            Dim lineID As Integer
            Dim orderID = NewOrder(lineID)

            Dim row = Order(orderID)
            ' Goods are 3 batches at 100, which is 300, and the total adds the delivery of 25 to
            ' give 325.
            Assert.Equal(300D, CDec(row("GOODSEXCVAT")))
            Assert.Equal(325D, CDec(row("TOTALEXCVAT")))
            ' Item quantity is 3 batches of 10, which is 30.
            Assert.Equal(30D, CDec(New Silos.PurchaseOrderLine.API(_db.Credentials).Get(lineID).Data.Rows(0)("ITEMQTY")))
            ' The line carries its share of the delivery.
            Assert.Equal(325D, CDec(New Silos.PurchaseOrderLine_GridList.API(_db.Credentials).Get(orderID).Data.Rows(0)("TOTALLINEPRICE")))

            ' A credit of 2 at 10 takes 20 off the total: 325 − 20 = 305.
            Saved(New Silos.PurchaseOrderCreditLine.API(_db.Credentials).Save(10D, 2D, Nothing, 6, Nothing, Nothing, Nothing, Nothing, orderID, lineID))
            Assert.Equal(305D, CDec(Order(orderID)("TOTALEXCVAT")))
        End Sub

        <Fact>
        Public Sub OrderIsConfirmedSentAndReopenedAndLockedWhileConfirmed()
            Dim lineID As Integer
            Dim orderID = NewOrder(lineID)
            Dim lines As New Silos.PurchaseOrderLine.API(_db.Credentials)

            ' Confirming puts the order in status 4. A later line save that tries to change the
            ' batches from 3 to 5 is refused with the "open" message, even though it keeps the
            ' line's own supplier price.
            Assert.True(New Silos.PurchaseOrder_Confirm.API(_db.Credentials).Execute(orderID).Success)
            Assert.Equal(4, CInt(Order(orderID)("ORDERSTATUSID")))
            Assert.Contains("while the Purchase Order is open", lines.Save(100D, 5D, 10, Nothing, Nothing, orderID, lineID, CInt(lines.Get(lineID).Data.Rows(0)("SUPPLIERPRODUCTID"))).ErrorMessage)

            ' Sending a confirmed order moves it to status 12.
            Assert.True(New Silos.PurchaseOrder_Sent.API(_db.Credentials).Execute(orderID).Success)
            Assert.Equal(12, CInt(Order(orderID)("ORDERSTATUSID")))

            ' Reopening brings the order back to status 1, and from there it can be cancelled.
            Assert.True(New Silos.PurchaseOrder_ReOpen.API(_db.Credentials).Execute(orderID).Success)
            Assert.Equal(1, CInt(Order(orderID)("ORDERSTATUSID")))
            Assert.True(New Silos.PurchaseOrder_Cancel.API(_db.Credentials).Execute(orderID).Success)
            Assert.True(CBool(Order(orderID)("ISCANCELLED")))
        End Sub

        <Fact>
        Public Sub APendingOrderIsSentAsAQuoteAndItsConfirmationIsSentAfresh()
            Dim lineID As Integer
            Dim orderID = NewOrder(lineID)
            ' Marking the order pending first makes the send below treat it as a quote.
            Assert.True(New Silos.PurchaseOrder_Pending.API(_db.Credentials).Execute(orderID).Success)

            Assert.True(New Silos.PurchaseOrder_Sent.API(_db.Credentials).Execute(orderID).Success)
            Dim row = Order(orderID)
            ' A pending order that is sent goes to status 11, stays a draft and gets a send time.
            Assert.Equal(11, CInt(row("ORDERSTATUSID")))
            Assert.True(CBool(row("ISDRAFT")))
            Assert.False(IsDBNull(row("SENTDATETIME")))

            Assert.True(New Silos.PurchaseOrder_Confirm.API(_db.Credentials).Execute(orderID).Success)
            ' Confirming clears the send time, so the confirmation is sent afresh.
            Assert.True(IsDBNull(Order(orderID)("SENTDATETIME")))
        End Sub

        <Fact>
        Public Sub AnOrderWithoutLinesCannotBeConfirmed()
            ' No line is ever saved, so confirming finds an empty order.
            Dim orderID = Saved(New Silos.PurchaseOrder.API(_db.Credentials).Save(0D, 1, False, Nothing, Nothing, Nothing, Nothing, Date.Today, NewSupplier()))

            Dim result = New Silos.PurchaseOrder_Confirm.API(_db.Credentials).Execute(orderID)

            Assert.False(result.Success)
            Assert.Contains("must have lines", result.ErrorMessage)
        End Sub

        <Fact>
        Public Sub AnAutoPopulatedOrderBuysWholeBatchesUpToTheTargetStock()
            Dim supplierID = NewSupplier()
            ' The last argument, 25, is the target stock the auto-populated order fills up to.
            Dim productID = Saved(New Silos.Product.API(_db.Credentials).Save(Nothing, 1, Nothing, True, False, Nothing, Nothing, "Bolt " & Guid.NewGuid().ToString("N"), 1, 25D))
            NewPrice(supplierID, productID, "B1", True)

            ' True auto-populates. The new product has no stock, and at 10 per batch the fewest
            ' whole batches reaching 25 are 3, or 30 items.
            Dim orderID = Saved(New Silos.PurchaseOrder.API(_db.Credentials).Save(0D, 1, True, Nothing, Nothing, Nothing, Nothing, Date.Today, supplierID))

            Dim line = New Silos.PurchaseOrderLine_GridList.API(_db.Credentials).Get(orderID).Data.Rows.Cast(Of DataRow)().Single()
            Assert.Equal(3D, CDec(line("BATCHQTY")))
            Assert.Equal(30D, CDec(line("ITEMQTY")))
        End Sub

        <Fact>
        Public Sub TheCurrentSupplierGivesTheProductItsCode()
            Dim productID = NewProduct(1)
            ' The first supplier's current price gives the product its code; the second price is
            ' saved as not current.
            NewPrice(NewSupplier(), productID, "FIRST", True)
            Dim secondSupplierID = NewSupplier()
            Dim secondID = NewPrice(secondSupplierID, productID, "SECOND", False)
            Dim products As New Silos.Product.API(_db.Credentials)
            Assert.Equal("FIRST", products.Get(productID).Data.Rows(0)("PRODUCTCODE"))

            ' Saving the second price again under its own id, now marked current, moves the
            ' product's code to it.
            Saved(New Silos.SupplierProduct.API(_db.Credentials).Save(100D, 10, True, True, "SECOND", productID, secondSupplierID, secondID))

            Assert.Equal("SECOND", New Silos.Product.API(_db.Credentials).Get(productID).Data.Rows(0)("PRODUCTCODE"))
        End Sub

        <Fact>
        Public Sub CopiedProductSelectionHasTheSameItems()
            ' The type 3 product is the selection, and the type 1 product is its only item, at
            ' quantity 5.
            Dim kit = NewProduct(3), part = NewProduct(1)
            Saved(New Silos.ProductSelectionItem.API(_db.Credentials).Save(5D, kit, part, Nothing, Nothing))

            ' The last argument names the selection to copy, and the copy's new id is returned.
            Dim copyID = Saved(New Silos.ProductSelection_Copy.API(_db.Credentials).Execute(Nothing, Nothing, Nothing, "Copy " & Guid.NewGuid().ToString("N"), kit))

            ' Reading items by the copy's id must give exactly one row, with the same product and
            ' quantity.
            Dim item = New Silos.ProductSelectionItem.API(_db.Credentials).Get(copyID).Data.Rows.Cast(Of DataRow)().Single()
            Assert.Equal(part, CInt(item("PRODUCTID")))
            Assert.Equal(5D, CDec(item("ITEMQTY")))
        End Sub

        <Fact>
        Public Sub ProductListIsFilteredBySupplierAfterTheWholeListWasRead()
            Dim supplierID = NewSupplier()
            Dim productID = NewProduct(1)
            NewPrice(supplierID, productID, "LIST", True)
            Dim products As New Silos.Product_List.API(_db.Credentials)
            ' The whole list is read first on the same API object, and the filtered call that
            ' follows must still succeed.
            Assert.True(products.Get().Success)

            Dim bySupplier = products.Get(SupplierID:=supplierID)

            Assert.True(bySupplier.Success, bySupplier.ExtendedErrorMessage)
            ' Only the new product has a price from this new supplier, so the filter leaves
            ' exactly one row.
            Assert.Equal(productID, CInt(Assert.Single(bySupplier.Data.Rows.Cast(Of DataRow)())("PRODUCTID")))
        End Sub

    End Class

End Namespace
