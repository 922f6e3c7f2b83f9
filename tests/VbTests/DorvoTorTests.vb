' Drives the wsDorvoTor service end to end against both databases. The fields and the constructor
' seed FabOperations and FabSupplier with matching rows. Field initializers run before the
' constructor body, so the connections and keys already exist when it inserts. Most tests begin
' with OrderFurniture, which places an order for three of the seeded product over SOAP and returns
' its ID. The tests then read rows back through PurchaseOrder, PoItem and Db.Query, or inspect the
' service's XML, DataSet and stylesheet outputs.
Imports System.Xml.Xsl

''' <summary>
''' dorvoTor: furniture orders through wsDorvoTor. The jobs that reach the supplier (fabSupplier) run
''' in the web host, called over SOAP, so that dorvoTor's own Web.config points them at it. Each test makes its own customer, product, materials and "ws" supplier.
''' </summary>
Public Class DorvoTorTests

    Private Const ServiceNamespace As String = "http://fenvilor.com/webservices/wsDorvoTor"
    ''' <summary>
    ''' Db opens both connections, and they stay open for the instance; every query below runs on
    ''' one of them.
    ''' </summary>
    Private ReadOnly ops As SqlClient.SqlConnection = Db.Operations()
    Private ReadOnly supplierDb As SqlClient.SqlConnection = Db.Supplier()
    ''' <summary>
    ''' The in-process service object. Tests call it directly, except where they go through
    ''' Soap.Invoke, which reaches the web host.
    ''' </summary>
    Private ReadOnly service As New dorvoTor.wsDorvoTor()
    Private ReadOnly customer As Integer = Fixtures.NewCustomer(ops)
    Private ReadOnly user As String = Fixtures.NewUser(ops)
    ''' <summary>
    ''' Used as the CustomerID at the supplier. The Suppliers row inserted in the constructor
    ''' carries it as SupplierCustomerID, and the supplier-side rows are found again by it.
    ''' </summary>
    Private ReadOnly atSupplier As String = Db.NewKey("W")
    Private ReadOnly board As String = Db.NewKey("B")
    Private ReadOnly hinge As String = Db.NewKey("H")
    Private ReadOnly product As Integer
    Private ReadOnly supplier As Integer
    ''' <summary>
    ''' A fixed date that the hinge, having no stock, is expected to report as its DateAvailable.
    ''' </summary>
    Private ReadOnly nextDelivery As New Date(2030, 6, 1)

    Public Sub New()
        Db.Query(supplierDb, "INSERT INTO Customers (CustomerID, CompanyName) VALUES (@p0, 'Fenvilor')", atSupplier)
        Db.Query(supplierDb, "INSERT INTO Addresses (CustomerID, AddressLine1, IsDefault) VALUES (@p0, '1 Works Road', @p1)", atSupplier, True)
        ' The supplier's prices and stock differ from the FabOperations ones below: Board costs 3
        ' with 100 in stock, and Hinge costs 7 with none. The purchase order is expected to carry
        ' these supplier prices.
        Db.Query(supplierDb, "INSERT INTO Items (sku, Name, UnitCost, StockAmount, NextDeliveryDate) VALUES (@p0, 'Board', 3, 100, @p1)", board, nextDelivery)
        Db.Query(supplierDb, "INSERT INTO Items (sku, Name, UnitCost, StockAmount, NextDeliveryDate) VALUES (@p0, 'Hinge', 7, 0, @p1)", hinge, nextDelivery)

        supplier = CInt(Db.Query(ops, "INSERT INTO Suppliers (Name, SubmissionType, SupplierCustomerID, AddressLine1, City) VALUES ('Allemex', 'ws', @p0, '5 Trade Park', 'Derby') RETURNING SupplierID", atSupplier))
        ' These FabOperations costs, 2.5 and 6, are what the order items are priced from unless
        ' purchase-order data is used.
        Dim boardId As Integer = CInt(Db.Query(ops, "INSERT INTO Materials (sku, Name, UnitCost, SupplierID) VALUES (@p0, 'Board', 2.5, @p1) RETURNING MaterialID", board, supplier))
        Dim hingeId As Integer = CInt(Db.Query(ops, "INSERT INTO Materials (sku, Name, UnitCost, SupplierID) VALUES (@p0, 'Hinge', 6, @p1) RETURNING MaterialID", hinge, supplier))
        ' The product's prices agree with its materials: 2 boards at 2.5 plus one hinge at 6 is
        ' 11, a 50 % profit gives 16.5, and 100 % gives 22.
        product = CInt(Db.Query(ops, "INSERT INTO Products (Name, Description, CostPrice, WholesalePrice, RetailPrice, LabourHours, WholesaleProfitPercentage, RetailProfitPercentage) " &
            "VALUES (@p0, 'Oak cabinet', 11, 16.5, 22, 1.5, 50, 100) RETURNING ProductID", Db.NewKey("Cab")))
        Db.Query(ops, "INSERT INTO ProductMaterials (ProductID, MaterialID, Quantity) VALUES (@p0, @p1, 2)", product, boardId)
        Db.Query(ops, "INSERT INTO ProductMaterials (ProductID, MaterialID, Quantity) VALUES (@p0, @p1, 1)", product, hingeId)
    End Sub

    Private Function OrderFurniture() As Integer
        ' NewCustomer makes one contact and one address, so the first value ExecuteScalar returns
        ' is that row's ID.
        Dim contact As Integer = CInt(Db.Query(ops, "SELECT ContactID FROM Contacts WHERE CustomerID = @p0", customer))
        Dim address As Integer = CInt(Db.Query(ops, "SELECT AddressID FROM Addresses WHERE CustomerID = @p0", customer))
        Dim header As String = "<Order><CustomerID>" & customer & "</CustomerID><ContactID>" & contact & "</ContactID><AddressID>" & address & "</AddressID>" &
            "<UserID>" & user & "</UserID><DateCreated>2026-12-01</DateCreated><CostCalculator>W</CostCalculator></Order>"
        ' One line of three of the seeded product; its DateRequired is the date the Excel detail
        ' test expects to find.
        Dim detail As String = "<OrderDetail><OrderLineItem><ID>" & product & "</ID><Quantity>3</Quantity><DateRequired>2027-01-15</DateRequired></OrderLineItem></OrderDetail>"
        ' The text of the SOAP result element is the new order's ID, parsed here as an Integer.
        Return CInt(Soap.Invoke("wsDorvoTor", ServiceNamespace, "OrderFurniture", "strOrderHeaderXML", header, "strOrderDetailXML", detail))
    End Function

    Private Function PurchaseOrder(ByVal order As Integer) As Integer
        ' The purchase order hangs off a job of the order, so this joins through Jobs;
        ' ExecuteScalar keeps the first ID if several match.
        Return CInt(Db.Query(ops, "SELECT po.PurchaseOrderID FROM PurchaseOrder po JOIN Jobs j ON j.JobID = po.JobID WHERE j.OrderID = @p0", order))
    End Function

    Private Function PoItem(ByVal order As Integer, ByVal sku As String, ByVal column As String) As Object
        ' The column name is spliced into the SQL because parameters can carry only values; the
        ' callers here pass literal column names.
        Return Db.Query(ops, "SELECT pi." & column & " FROM POItems pi JOIN Materials m ON m.MaterialID = pi.MaterialID WHERE pi.PurchaseOrderID = @p0 AND m.sku = @p1", PurchaseOrder(order), sku)
    End Function

    <Fact>
    Public Sub OrderFurnitureMakesTheOrderJobAndPurchaseOrderPricedByTheSupplier()
        Dim order As Integer = OrderFurniture()

        ' Ordering 3 of the product gives one item line of quantity 3, one task of 3 × 1.5 labour
        ' hours = 4.5, and a purchase-order board line of 3 × 2 = 6.
        Assert.Equal(3, CInt(Db.Query(ops, "SELECT Quantity FROM OrderItems WHERE OrderID = @p0 AND ProductID = @p1 AND modStateID = 4", order, product)))
        Assert.Equal(user, Db.Query(ops, "SELECT UserID FROM Orders WHERE OrderID = @p0 AND CustomerID = @p1 AND CostCalculator = 'W' AND modStateID = 9", order, customer))
        Assert.Equal(4.5, CDbl(Db.Query(ops, "SELECT t.Hours FROM Tasks t JOIN Jobs j ON j.JobID = t.JobID WHERE j.OrderID = @p0", order)))
        Assert.Equal(supplier, CInt(Db.Query(ops, "SELECT SupplierID FROM PurchaseOrder WHERE PurchaseOrderID = @p0", PurchaseOrder(order))))
        Assert.Equal(6, CInt(PoItem(order, board, "Qty")))
        ' RegularPrice comes from the supplier (3 for the board, 7 for the hinge), not from
        ' FabOperations' 2.5 and 6.
        Assert.Equal(3D, CDec(PoItem(order, board, "RegularPrice")))
        ' A board stock of 100 covers the 6 ordered, so the board is available today; the hinge
        ' has no stock, so it waits for the supplier's next delivery.
        Assert.Equal(Today, CDate(PoItem(order, board, "DateAvailable")))
        Assert.Equal(7D, CDec(PoItem(order, hinge, "RegularPrice")))
        Assert.Equal(nextDelivery, CDate(PoItem(order, hinge, "DateAvailable")))

        ' At the supplier, the material order is keyed by atSupplier and by "PP" followed by the
        ' purchase order ID. Stock falls by the ordered amounts: 100 - 6 = 94 boards and 0 - 3 =
        ' -3 hinges, so stock may go negative.
        Assert.Equal("P", Db.Query(supplierDb, "SELECT OrderState FROM MaterialOrders WHERE CustomerID = @p0 AND RelatedCustOrderID = @p1", atSupplier, "PP" & PurchaseOrder(order)))
        Assert.Equal(94D, CDec(Db.Query(supplierDb, "SELECT StockAmount FROM Items WHERE sku = @p0", board)))
        Assert.Equal(-3D, CDec(Db.Query(supplierDb, "SELECT StockAmount FROM Items WHERE sku = @p0", hinge)))
    End Sub

    <Fact>
    Public Sub UpdatedOrderItemsPricesTheItemsFromMaterialCosts()
        Dim order As Integer = OrderFurniture()
        ' The items come from the in-process service with bUsePOData False, so FabOperations'
        ' material costs are used. UpdateOrderDetails on a fresh Order must also succeed for the
        ' same order.
        Dim item As DataRow = Db.Table(service.UpdatedOrderItems(order, False), "OrderItems").Rows(0)
        Assert.True(New dorvoTor.Order().UpdateOrderDetails(order, False))
        ' 3 cabinets of 2 boards at 2.50 and a hinge at 6, with 50 % and 100 % profit
        Assert.Equal(33D, CDec(item("CostPrice")))
        ' 49.5 is 33 plus half of it, and 66 is 33 doubled.
        Assert.Equal(49.5D, CDec(item("WholesalePrice")))
        Assert.Equal(66D, CDec(item("RetailPrice")))
    End Sub

    <Fact>
    Public Sub UpdatedOrderItemsWithPurchaseOrderDataResendsThemToTheSupplierFirst()
        Dim order As Integer = OrderFurniture()
        ' The supplier's board price is raised after the order exists, so only a resend of the
        ' purchase order can carry the new price of 4.
        Db.Query(supplierDb, "UPDATE Items SET UnitCost = 4 WHERE sku = @p0", board)

        ' This call goes over SOAP, so it runs in the web host. bUsePOData travels as the text
        ' "true", since Invoke sends every argument as an escaped string.
        Dim item As DataRow = Db.Table(Soap.Invoke("wsDorvoTor", ServiceNamespace, "UpdatedOrderItems", "iOrderID", order.ToString(), "bUsePOData", "true"), "OrderItems").Rows(0)

        Assert.Equal(4D, CDec(PoItem(order, board, "RegularPrice")))
        ' atSupplier belongs to this test instance alone, so the material order found is the one
        ' this test's order sent, and its board line must hold the new cost too.
        Dim orderAtSupplier As Integer = CInt(Db.Query(supplierDb, "SELECT OrderID FROM MaterialOrders WHERE CustomerID = @p0", atSupplier))
        Assert.Equal(4D, CDec(Db.Query(supplierDb, "SELECT UnitCost FROM MaterialOrderItems WHERE OrderID = @p0 AND ItemSKU = @p1", orderAtSupplier, board)))
        ' 3 cabinets of 2 boards at 4 and a hinge at 7
        Assert.Equal(45D, CDec(item("CostPrice")))
        ' Retail is the 45 cost doubled, matching the product's 100 % profit.
        Assert.Equal(90D, CDec(item("RetailPrice")))
    End Sub

    <Fact>
    Public Sub UpdatedOrderItemsXddAndDSGiveTheItems()
        Dim order As Integer = OrderFurniture()
        ' The result is discarded; the Xdd and DS calls below read the same order's items, and 33
        ' is the cost figure from the pricing test.
        service.UpdatedOrderItems(order, False)
        ' The Xdd document's elements are in a namespace, so XPath needs a prefix bound to it.
        Dim ns As New XmlNamespaceManager(New NameTable)
        ns.AddNamespace("od", "http://orders.example/webservices/wsDorvoTor:OrderDetails")
        Dim doc As XmlDocument = service.UpdatedOrderItemsXdd(order)
        Assert.Equal(33D, XmlConvert.ToDecimal(doc.SelectSingleNode("/od:OrderDetails/od:OrderItems/od:CostPrice", ns).InnerText))
        Dim ds As DataSet = service.UpdatedOrderItemsDS(order)
        Assert.Equal(product, CInt(ds.Tables("OrderItems").Rows(0)("ProductID")))
        Assert.Equal(3, CInt(ds.Tables("OrderItems").Rows(0)("Quantity")))
    End Sub

    <Fact>
    Public Sub ConfirmOrderConfirmsAnOrderAndRefusesAMissingOne()
        Dim order As Integer = OrderFurniture()
        ' ConfirmOrder answers with the strings "True" and "False". Confirming moves the order and
        ' its items to modStateID 10 from the 9 the order had after creation, and an ID of -1
        ' gives "False".
        Assert.Equal("True", service.ConfirmOrder(order, user))
        Assert.Equal(10, CInt(Db.Query(ops, "SELECT modStateID FROM Orders WHERE OrderID = @p0", order)))
        Assert.Equal(10, CInt(Db.Query(ops, "SELECT modStateID FROM OrderItems WHERE OrderID = @p0", order)))
        Assert.Equal("False", service.ConfirmOrder(-1, user))
    End Sub

    <Fact>
    Public Sub ProductCatalogListsTheProducts()
        ' The catalog lists every product, so the XPath picks out this test's product by
        ' ProductID.
        Dim path As String = "/ProductList/ProductListItem[ProductID='" & product & "']"
        Assert.Equal("Oak cabinet", service.ProductCatalogXML().SelectSingleNode(path & "/Description").InnerText)
        Dim doc As New XmlDocument
        doc.LoadXml(service.ProductCatalog())
        ' The string form is parsed here and must carry the same product, with the LabourHours of
        ' 1.5 set in the constructor.
        Assert.Equal("1.5", doc.SelectSingleNode(path & "/LabourHours").InnerText)
    End Sub

    <Fact>
    Public Sub CustomerAddressesOfTheCustomerAndOfTheOrder()
        Dim doc As New XmlDocument
        doc.LoadXml(service.CustomerAddress(customer, False))
        ' 9 Quay St and Bristol are the address values that Fixtures.NewCustomer inserts.
        Assert.Equal("9 Quay St", doc.SelectSingleNode("/NewDataSet/Table/AddressLine1").InnerText)
        Assert.Null(service.CustomerAddress(customer, True))

        Dim order As Integer = OrderFurniture()
        doc.LoadXml(service.CustomerAddressForOrder(order))
        ' The order-based address names the order's customer, and the XML variant returns the same
        ' data already parsed.
        Assert.Equal(customer.ToString(), doc.SelectSingleNode("/CustomerOrderAddress/CustomerAddress/CustomerID").InnerText)
        Assert.Equal("Bristol", service.CustomerAddressForOrderXML(order).SelectSingleNode("/CustomerOrderAddress/CustomerAddress/City").InnerText)
    End Sub

    <Fact>
    Public Sub JobDetailsGiveTheOrdersJobAndTasks()
        Dim order As Integer = OrderFurniture()
        Dim ns As New XmlNamespaceManager(New NameTable)
        ns.AddNamespace("j", "http://orders.example/webservices/wsDorvoTor:JobDetails")
        Dim doc As New XmlDocument
        doc.LoadXml(service.JobDetails(order))
        ' The Tasks element's JobID must equal the Jobs element's, and its hours are 3 × 1.5 =
        ' 4.5.
        Dim job As String = doc.SelectSingleNode("/j:JobDetails/j:Jobs/j:JobID", ns).InnerText
        Assert.Equal(job, doc.SelectSingleNode("/j:JobDetails/j:Tasks/j:JobID", ns).InnerText)
        Assert.Equal("4.5", service.JobDetailsXdd(order).SelectSingleNode("/j:JobDetails/j:Tasks/j:TaskHours", ns).InnerText)
        Dim ds As DataSet = service.JobDetailsXML(order)
        ' The DataSet form links jobs to tasks through the JobTasks relation, and the order's one
        ' job has one task.
        Assert.Equal(1, ds.Tables("Jobs").Rows(0).GetChildRows("JobTasks").Length)
    End Sub

    <Fact>
    Public Sub ExcelStylesheetsTurnTheOrderIntoHeaderAndDetailRows()
        Dim order As Integer = OrderFurniture()
        Dim header As String = service.ExcelHeaderXSLT()
        ' ReadAllLines drops the line breaks and String.Concat joins without separators, so the
        ' service's stylesheet must match the file with its lines run together.
        Assert.Equal(String.Concat(File.ReadAllLines(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "xslt", "ExcelOrderHeaderTransform.xslt"))), header)

        Dim rows As String = Transform(header, service.CustomerAddressForOrder(order))
        ' The header stylesheet, applied to the order's address XML, gives a number cell for the
        ' order ID and a string cell for the street.
        Assert.Contains("<ss:Data ss:Type=""Number"">" & order & "</ss:Data>", rows)
        Assert.Contains("<ss:Data ss:Type=""String"">9 Quay St</ss:Data>", rows)

        rows = Transform(service.ExcelDetailXSLT(), service.UpdatedOrderItems(order, False))
        Assert.Contains("<ss:Data ss:Type=""DateTime"">2027-01-15T00:00:00</ss:Data>", rows)
        ' The detail stylesheet, applied to the priced items, gives the required date as a
        ' DateTime cell and the retail price of 66 as a number; the Replace lets either 66 or
        ' 66.0000 match.
        Assert.Contains("<ss:Data ss:Type=""Number"">66</ss:Data>", rows.Replace("66.0000", "66"))
    End Sub

    Private Shared Function Transform(ByVal stylesheet As String, ByVal xml As String) As String
        ' The stylesheet and the input are both read from strings, no argument list is passed, and
        ' the output comes back as text.
        Dim xslt As New XslCompiledTransform
        xslt.Load(XmlReader.Create(New StringReader(stylesheet)))
        Dim output As New StringWriter
        xslt.Transform(XmlReader.Create(New StringReader(xml)), Nothing, output)
        Return output.ToString()
    End Function

    <Fact>
    Public Sub PurchaseOrderMailmergeListsTheSuppliersAndTheItems()
        Dim order As Integer = OrderFurniture()
        Dim po As String = PurchaseOrder(order).ToString()
        ' Allemex and Derby come from the Suppliers row seeded in the constructor. The details
        ' hold two rows for the purchase order, matching the product's two materials, and the
        ' board line's quantity is 3 × 2 = 6.
        Assert.Equal("Allemex", service.PurchaseOrderMailmergeHeader(order).SelectSingleNode("/NewDataSet/Table[PurchaseOrderID='" & po & "']/SupplierName").InnerText)
        Dim doc As New XmlDocument
        doc.LoadXml(service.PurchaseOrderMailmergeHeaderAsString(order))
        Assert.Equal("Derby", doc.SelectSingleNode("/NewDataSet/Table/City").InnerText)
        Assert.Equal(2, service.PurchaseOrderMailmergeDetails(order).SelectNodes("/NewDataSet/Table[PurchaseOrderID='" & po & "']").Count)
        doc.LoadXml(service.PurchaseOrderMailmergeDetailsAsString(order))
        Assert.Equal("6", doc.SelectSingleNode("/NewDataSet/Table[SKU='" & board & "']/Qty").InnerText)
    End Sub

End Class
