''' <summary>
''' FabOperations: wsfabExpenses and wsfabPurchaseOrders expenses, wsfabTimeEntry time entry, wsfabPurchaseOrders purchase orders, OrderStatus order status.
''' </summary>
Public Class OperationsTests

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test gets a fresh user, a job and a task
    ''' under that job.
    ''' </summary>
    Private ReadOnly conn As SqlClient.SqlConnection = Db.Operations()
    Private ReadOnly user As String = Fixtures.NewUser(conn)
    Private ReadOnly job As Integer = Fixtures.NewJob(conn)
    Private ReadOnly task As Integer = Fixtures.NewTask(conn, job)

    ''' <summary>
    ''' One template yields both expenses. {0} is the description, {1} the amount and {2} the job.
    ''' Only the taxi line takes taxiJob, so passing a missing job makes just the second item fail.
    ''' </summary>
    Private Function ExpenseReport(Optional ByVal taxiJob As Object = Nothing) As String
        Dim item As String = "<Expense><UserID>" & user & "</UserID><ReportDate>2026-03-01</ReportDate><SubmitDate>2026-03-02</SubmitDate>" &
            "<DateIncurred>2026-02-27</DateIncurred><Description>{0}</Description><JobID>{2}</JobID><TaskID>" & task & "</TaskID>" &
            "<Billable>true</Billable><Amount>{1}</Amount><Notes>Client visit</Notes></Expense>"
        Return "<ExpenseEntry><ExpenseReport><ReportName>March</ReportName><Expenses>" &
            String.Format(item, "Train fare", "12.50", job) & String.Format(item, "Taxi", "8", If(taxiJob, job)) & "</Expenses></ExpenseReport></ExpenseEntry>"
    End Function

    Private Sub AssertExpenseReportStored(ByVal reportId As Integer)
        ' Each header field comes from the items: the user, the submit date and the item notes all
        ' appear on the report row.
        Assert.Equal(user, Db.Query(conn, "SELECT UserID FROM ExpenseReports WHERE Report_ID = @p0", reportId))
        Assert.Equal(New Date(2026, 3, 2), Db.Query(conn, "SELECT Report_SubmittedDate FROM ExpenseReports WHERE Report_ID = @p0", reportId))
        Assert.Equal("Client visit", Db.Query(conn, "SELECT Notes FROM ExpenseReports WHERE Report_ID = @p0", reportId))
        ' Both items must carry the job, the task and the billable flag: 12.50 + 8 = 20.5.
        Assert.Equal(20.5D, CDec(Db.Query(conn, "SELECT SUM(Amount) FROM ExpenseReportItems WHERE Report_ID = @p0 AND JobID = @p1 AND TaskID = @p2 AND Billable", reportId, job, task)))
        Assert.Equal(New Date(2026, 2, 27), Db.Query(conn, "SELECT MIN(DateIncurred) FROM ExpenseReportItems WHERE Report_ID = @p0", reportId))
    End Sub

    <Fact>
    Public Sub SubmitExpenseReportStoresTheReportAndItsItems()
        ' Two service classes from different namespaces are held to the same stored result.
        AssertExpenseReportStored(New wsfabExpenses.wsFabExpenses().SubmitExpenseReport(ExpenseReport()))
    End Sub

    <Fact>
    Public Sub PurchaseOrdersSubmitExpenseReportStoresTheReportAndItsItems()
        AssertExpenseReportStored(New wsfabPurchaseOrders.wsFabExpenses().SubmitExpenseReport(ExpenseReport()))
    End Sub

    <Fact>
    Public Sub AnExpenseReportWithAFailingItemStoresNothing()
        ' The key is assumed to be far above any existing job, so the taxi item cannot be stored.
        Dim missingJob As Integer = job + 100000
        Assert.ThrowsAny(Of Exception)(Function() New wsfabExpenses.wsFabExpenses().SubmitExpenseReport(ExpenseReport(missingJob)))
        Assert.ThrowsAny(Of Exception)(Function() New wsfabPurchaseOrders.wsFabExpenses().SubmitExpenseReport(ExpenseReport(missingJob)))
        ' Zero reports for this fresh user shows that neither failing call kept the header or the
        ' valid first item.
        Assert.Equal(0, CInt(Db.Query(conn, "SELECT COUNT(*) FROM ExpenseReports WHERE UserID = @p0", user)))
    End Sub

    <Fact>
    Public Sub ExpenseListsHoldTypesJobsAndTasks()
        Dim service As New wsfabExpenses.wsFabExpenses()
        Dim sessions As Integer = Db.SqlSessions(emptyPools:=True)
        Dim types As XmlDocument = service.ExpenseTypes()
        Assert.Equal("ExpenseTypes", types.DocumentElement.Name)
        Assert.NotNull(types.SelectSingleNode("/ExpenseTypes/ExpenseTypeDetails[ETD='Travel']"))
        Dim jobName As String = CStr(Db.Query(conn, "SELECT Name FROM Jobs WHERE JobID = @p0", job))
        ' A job entry reads as the job ID, " - ", then its name. A task entry below reads as the
        ' task name followed by " (Job - ID)".
        Assert.NotNull(service.ExpenseReportingJobs().SelectSingleNode("/ExpenseReportingJobs/ExpenseReportingJobDetails[J='" & job & " - " & jobName & "']"))
        Dim taskName As String = CStr(Db.Query(conn, "SELECT Name FROM Tasks WHERE TaskID = @p0", task))
        Assert.NotNull(service.ExpenseReportingTasks().SelectSingleNode("/ExpenseReportingTasks/ExpenseReportingTaskDetails[T='" & taskName & " (Job - " & job & ")']"))
        ' each list gives its connection back to the pool for the next one
        Assert.InRange(Db.SqlSessions(), 0, sessions + 1)
    End Sub

    <Fact>
    Public Sub SubmitTimeReportStoresEachEntry()
        ' In the entry template, {0} is the end hour and {1} the notes. This gives a Cutting entry
        ' ending at 12:00 and an Assembly entry ending at 16:00.
        Dim entry As String = "<TimeEntry><EmployeeID>" & user & "</EmployeeID><TaskID>" & task & "</TaskID><ReportingUnitID>7</ReportingUnitID>" &
            "<Notes>{1}</Notes><StartTime>2026-03-03 08:00</StartTime><EndTime>2026-03-03 {0}:00</EndTime><FileName>week10.xml</FileName></TimeEntry>"
        Dim xml As String = "<TimeReport><Week><Number>10</Number><Entries>" & String.Format(entry, "12", "Cutting") &
            String.Format(entry, "16", "Assembly") & "</Entries></Week></TimeReport>"

        Dim sessions As Integer = Db.SqlSessions(emptyPools:=True)
        Dim result As String = New wsfabTimeEntry.wsFabTimeEntry().SubmitTimeReport(xml)
        ' Equal counts, with pools emptied before and after, show the call left no session open.
        Assert.Equal(sessions, Db.SqlSessions(emptyPools:=True))

        Dim first As Integer = CInt(Db.Query(conn, "SELECT MIN(TimeID) FROM UserTaskTime WHERE UserID = @p0", user))
        ' The IDs are consecutive from the user's lowest TimeID. Each one is followed by ", ",
        ' including the last, hence "(n, n+1, )".
        Assert.Equal("2 Items Added with the following IDs (" & first & ", " & (first + 1) & ", )", result)
        ' The second entry gets first + 1, so entries are stored in document order.
        Assert.Equal("Assembly", Db.Query(conn, "SELECT Notes FROM UserTaskTime WHERE TimeID = @p0 AND TaskID = @p1", first + 1, task))
        Assert.Equal(New Date(2026, 3, 3, 16, 0, 0), Db.Query(conn, "SELECT EndTime FROM UserTaskTime WHERE TimeID = @p0", first + 1))
    End Sub

    Private Function PurchaseOrderXml(ByVal number As Integer, ByVal partNumber As String) As String
        ' Every call inserts a new supplier and uses its key, so each order refers to a fresh
        ' supplier.
        Dim supplier As Integer = CInt(Db.Query(conn, "INSERT INTO Suppliers (Name) VALUES ('Steel Stockholders') RETURNING SupplierID"))
        Return "<PurchaseOrderImport><PurchaseOrderImportHeader><Number>" & number & "</Number><Date>2026-04-01</Date>" &
            "<SupplierID>" & supplier & "</SupplierID><JobID>" & job & "</JobID><ShippingCarrier>Road</ShippingCarrier><Tax>6</Tax>" &
            "<ShippingHandling>15</ShippingHandling><Total>115</Total><Requisitioner>" & user & "</Requisitioner>" &
            "<PaymentMethod>Account</PaymentMethod></PurchaseOrderImportHeader><PurchaseOrderImportDetail>" &
            "<PurchaseOrderImportLineItem><PartNumber>" & partNumber & "</PartNumber><Quantity>4</Quantity><UnitPrice>20</UnitPrice></PurchaseOrderImportLineItem>" &
            "<PurchaseOrderImportLineItem><PartNumber>" & partNumber & "</PartNumber><Quantity>1</Quantity><UnitPrice>20</UnitPrice></PurchaseOrderImportLineItem>" &
            "</PurchaseOrderImportDetail></PurchaseOrderImport>"
    End Function

    <Fact>
    Public Sub SubmitPurchaseOrderStoresTheHeaderAndEachLine()
        Dim sku As String = Db.NewKey("M")
        Dim material As Integer = CInt(Db.Query(conn, "INSERT INTO Materials (sku, Name, UnitCost) VALUES (@p0, 'Steel bar', 18) RETURNING MaterialID", sku))
        ' Next(400000) gives 0 to 399999, so order numbers fall between 500000 and 899999. This
        ' makes collisions between runs unlikely.
        Dim number As Integer = 500000 + New Random().Next(400000)

        ' The expected "2" equals the number of line items in the XML.
        Assert.Equal("2", New wsfabPurchaseOrders.wsFabPurchaseOrder().SubmitPurchaseOrder(PurchaseOrderXml(number, sku)))

        Assert.Equal(user, Db.Query(conn, "SELECT RequestedBy FROM PurchaseOrder WHERE PurchaseOrderID = @p0 AND JobID = @p1 AND Total = 115", number, job))
        ' Both lines use the same SKU at price 20, so 4 + 1 = 5. Matching on MaterialID shows each
        ' SKU was resolved to its material.
        Assert.Equal(5, CInt(Db.Query(conn, "SELECT SUM(Qty) FROM POItems WHERE PurchaseOrderID = @p0 AND MaterialID = @p1 AND RegularPrice = 20", number, material)))
    End Sub

    <Fact>
    Public Sub SubmitPurchaseOrderWithAnUnknownSkuFails()
        Dim number As Integer = 500000 + New Random().Next(400000)
        Assert.ThrowsAny(Of Exception)(Function() New wsfabPurchaseOrders.wsFabPurchaseOrder().SubmitPurchaseOrder(PurchaseOrderXml(number, "NOSUCHSKU")))
        ' A failing SKU must leave no line items under that order number.
        Assert.Equal(0, CInt(Db.Query(conn, "SELECT COUNT(*) FROM POItems WHERE PurchaseOrderID = @p0", number)))
    End Sub

    <Fact>
    Public Sub OrderStatusGivesStatusCreatorAndPricingType()
        Dim order As Integer = Fixtures.NewOrder(conn, Fixtures.NewCustomer(conn), user)
        Dim service As New OrderStatus.wsOrderStatus()
        Dim sessions As Integer = Db.SqlSessions(emptyPools:=True)
        Assert.Equal("Web Proposal", service.CurrentStatus(order))
        ' The expected text is the user key, a semicolon, then a fixed name immediately followed
        ' by the user key again.
        Assert.Equal(user & ";Ada Lovelace" & user, service.CreatorDetails(order))
        ' The pricing type comes back as a code and a description separated by a semicolon.
        Assert.Equal("W;Wholesale", service.PricingType(order))
        Assert.Equal(sessions, Db.SqlSessions(emptyPools:=True))
    End Sub

    <Fact>
    Public Sub CurrentStatusOfAnOrderWithoutStateIsErr()
        Dim order As Integer = Fixtures.NewOrder(conn, Fixtures.NewCustomer(conn), user, modState:=DBNull.Value)
        ' An order whose state is DBNull must report "err" rather than throw.
        Assert.Equal("err", New OrderStatus.wsOrderStatus().CurrentStatus(order))
    End Sub

    <Fact>
    Public Sub CreatorDetailsOfAMissingOrderFails()
        ' No order has ID -1, so the call is expected to throw.
        Assert.ThrowsAny(Of Exception)(Function() New OrderStatus.wsOrderStatus().CreatorDetails(-1))
    End Sub

End Class
