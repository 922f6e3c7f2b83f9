''' <summary>
''' fabSupplier: the supplier's ProcessMaterialOrder service on FabSupplier.
''' </summary>
Public Class SupplierTests

    Private ReadOnly conn As SqlClient.SqlConnection = Db.Supplier()
    Private ReadOnly customer As String = Db.NewKey("C")
    ''' <summary>
    ''' The first item has 100 in stock at 2.5 and the second only 1 at 4. Both share the same next
    ''' delivery date, so tests can tell in-stock lines from short ones.
    ''' </summary>
    Private ReadOnly skuInStock As String = Db.NewKey("S")
    Private ReadOnly skuLow As String = Db.NewKey("S")
    Private ReadOnly nextDelivery As New Date(2030, 5, 1)

    Public Sub New()
        Db.Query(conn, "INSERT INTO Customers (CustomerID, CompanyName) VALUES (@p0, 'Fabricator')", customer)
        Db.Query(conn, "INSERT INTO Addresses (CustomerID, AddressLine1, City, IsDefault) VALUES (@p0, '1 Mill Lane', 'Leeds', @p1)", customer, True)
        Db.Query(conn, "INSERT INTO Items (sku, Name, UnitCost, StockAmount, NextDeliveryDate) VALUES (@p0, 'Oak board', 2.5, 100, @p1)", skuInStock, nextDelivery)
        Db.Query(conn, "INSERT INTO Items (sku, Name, UnitCost, StockAmount, NextDeliveryDate) VALUES (@p0, 'Brass hinge', 4, 1, @p1)", skuLow, nextDelivery)
    End Sub

    Private Function Detail(ByVal qtyInStock As Integer, ByVal qtyLow As Integer) As String
        ' The in-stock item always comes first and the low item second, so result rows 0 and 1
        ' follow that order.
        Return "<MaterialOrder><MaterialOrderItems><sku>" & skuInStock & "</sku><Qty>" & qtyInStock & "</Qty></MaterialOrderItems>" &
               "<MaterialOrderItems><sku>" & skuLow & "</sku><Qty>" & qtyLow & "</Qty></MaterialOrderItems></MaterialOrder>"
    End Function

    <Fact>
    Public Sub ProposeMaterialOrderPricesDatesStoresAndDecrementsStock()
        ' a server that writes the day before the month dates the items the same
        Dim culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        ' The culture is switched only for this call. Finally restores it even if the call throws,
        ' so later tests keep the runner's culture.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-GB")
        Dim rows As DataTable
        Try
            rows = Db.Table(New fabSupplier.ProcessMaterialOrder().ProposeMaterialOrder(customer, "PO1", Detail(4, 3)), "MaterialOrderItems")
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try

        Assert.Equal(2.5, CDbl(rows.Rows(0)("UnitCost")))
        Assert.Equal(10.0, CDbl(rows.Rows(0)("LineItemCost")))
        Assert.Equal(Today, CDate(rows.Rows(0)("DateAvailable")).Date)
        Assert.Equal(12.0, CDbl(rows.Rows(1)("LineItemCost")))
        Assert.Equal(nextDelivery, CDate(rows.Rows(1)("DateAvailable")).Date)

        Dim orderId As Integer = CInt(Db.Query(conn, "SELECT OrderID FROM MaterialOrders WHERE CustomerID = @p0 AND RelatedCustOrderID = 'PO1' AND OrderState = 'P'", customer))
        Assert.Equal(3, CInt(Db.Query(conn, "SELECT Quantity FROM MaterialOrderItems WHERE OrderID = @p0 AND ItemSKU = @p1", orderId, skuLow)))
        Assert.Equal(nextDelivery, CDate(Db.Query(conn, "SELECT DateAvailable FROM MaterialOrderItems WHERE OrderID = @p0 AND ItemSKU = @p1", orderId, skuLow)))
        ' Stock drops by the full quantity even below zero: 100 - 4 = 96 and 1 - 3 = -2.
        Assert.Equal(96D, CDec(Db.Query(conn, "SELECT StockAmount FROM Items WHERE sku = @p0", skuInStock)))
        Assert.Equal(-2D, CDec(Db.Query(conn, "SELECT StockAmount FROM Items WHERE sku = @p0", skuLow)))
    End Sub

    <Fact>
    Public Sub ProposeMaterialOrderPricesTheItemsItHoldsAndLeavesAnUnknownSkuUnpriced()
        ' Only the second SKU is swapped, so the known line is still priced at 10. The unknown
        ' line comes back with a null UnitCost and is not stored.
        Dim withUnknown As String = Detail(4, 3).Replace("<sku>" & skuLow & "</sku>", "<sku>NOSUCHSKU</sku>")
        Dim rows As DataTable = Db.Table(New fabSupplier.ProcessMaterialOrder().ProposeMaterialOrder(customer, "PO4", withUnknown), "MaterialOrderItems")

        Assert.Equal(10.0, CDbl(rows.Rows(0)("LineItemCost")))
        Assert.True(rows.Rows(1).IsNull("UnitCost"))
        Dim orderId As Integer = CInt(Db.Query(conn, "SELECT OrderID FROM MaterialOrders WHERE CustomerID = @p0 AND RelatedCustOrderID = 'PO4'", customer))
        Assert.Equal(1, CInt(Db.Query(conn, "SELECT COUNT(*) FROM MaterialOrderItems WHERE OrderID = @p0", orderId)))
    End Sub

    <Fact>
    Public Sub ProposeMaterialOrderForACustomerWithoutAddressGivesErr()
        Dim unknown As String = Db.NewKey("X")
        ' This customer key was never inserted, so it has no address. The call must return "err"
        ' and create no order.
        Assert.Equal("err", New fabSupplier.ProcessMaterialOrder().ProposeMaterialOrder(unknown, "PO1", Detail(1, 1)))
        Assert.Equal(0, CInt(Db.Query(conn, "SELECT COUNT(*) FROM MaterialOrders WHERE CustomerID = @p0", unknown)))
    End Sub

    <Fact>
    Public Sub MaterialsListAndMaterialsListXMLHoldEveryItem()
        Dim sessions As Integer = Db.SqlSessions(emptyPools:=True)
        Dim doc As XmlDocument = New fabSupplier.ProcessMaterialOrder().MaterialsListXML()
        Assert.Equal("MaterialsList", doc.DocumentElement.Name)
        Dim item As XmlNode = doc.SelectSingleNode("/MaterialsList/MaterialListItem[sku='" & skuInStock & "']")
        Assert.Equal("Oak board", item("Name").InnerText)
        ' XmlConvert reads the culture-invariant number form that XML uses.
        Assert.Equal(2.5D, XmlConvert.ToDecimal(item("UnitCost").InnerText))

        Dim text As String = New fabSupplier.ProcessMaterialOrder().MaterialsList()
        Dim parsed As New XmlDocument
        ' MaterialsList returns text rather than a document, so it is parsed before the low item's
        ' NextDeliveryDate element is checked.
        parsed.LoadXml(text)
        Assert.NotNull(parsed.SelectSingleNode("/MaterialsList/MaterialListItem[sku='" & skuLow & "']/NextDeliveryDate"))
        ' the second list reuses the first one's connection
        Assert.InRange(Db.SqlSessions(), 0, sessions + 1)
    End Sub

    <Fact>
    Public Sub ConfirmOrderReturnsTheItemsAndConfirmsTheOrder()
        Dim service As New fabSupplier.ProcessMaterialOrder()
        Dim sessions As Integer = Db.SqlSessions(emptyPools:=True)
        service.ProposeMaterialOrder(customer, "PO2", Detail(5, 1))
        Dim doc As New XmlDocument
        doc.LoadXml(service.ConfirmOrder(customer, "PO2"))
        ' Proposing and then confirming on the same instance must leave the session count
        ' unchanged.
        Assert.Equal(sessions, Db.SqlSessions(emptyPools:=True))
        ' One Table element per proposed line. The confirm call also moves the order state from P
        ' to C.
        Assert.Equal(2, doc.SelectNodes("//Table").Count)
        Assert.Equal("5", doc.SelectSingleNode("//Table[ItemSKU='" & skuInStock & "']/Quantity").InnerText)
        Assert.Equal("C", CStr(Db.Query(conn, "SELECT OrderState FROM MaterialOrders WHERE CustomerID = @p0 AND RelatedCustOrderID = 'PO2'", customer)))
    End Sub

    <Fact>
    Public Sub UpdateMaterialOrderRepricesTheItems()
        Dim service As New fabSupplier.ProcessMaterialOrder()
        service.ProposeMaterialOrder(customer, "PO3", Detail(2, 1))
        ' Raising the cost after the proposal shows whether the update reprices from the current
        ' item cost.
        Db.Query(conn, "UPDATE Items SET UnitCost = 3 WHERE sku = @p0", skuInStock)

        Dim sessions As Integer = Db.SqlSessions(emptyPools:=True)
        Dim rows As DataTable = Db.Table(service.UpdateMaterialOrder(customer, "PO3", Detail(7, 1)), "MaterialOrderItems")
        Assert.Equal(sessions, Db.SqlSessions(emptyPools:=True))
        Assert.Equal(3.0, CDbl(rows.Rows(0)("UnitCost")))
        ' 7 × 3 = 21. The stored unit cost must also be the new 3, not the 2.5 that applied when
        ' the order was proposed.
        Assert.Equal(21.0, CDbl(rows.Rows(0)("LineItemCost")))
        Dim orderId As Integer = CInt(Db.Query(conn, "SELECT OrderID FROM MaterialOrders WHERE CustomerID = @p0 AND RelatedCustOrderID = 'PO3'", customer))
        Assert.Equal(7, CInt(Db.Query(conn, "SELECT Quantity FROM MaterialOrderItems WHERE OrderID = @p0 AND ItemSKU = @p1", orderId, skuInStock)))
        Assert.Equal(3D, CDec(Db.Query(conn, "SELECT UnitCost FROM MaterialOrderItems WHERE OrderID = @p0 AND ItemSKU = @p1", orderId, skuInStock)))
    End Sub

End Class
