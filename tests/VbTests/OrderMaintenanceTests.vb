' Drives the order-maintenance main form and its materials form against the supplier database by
' pressing their own buttons, then checks both the grids' data sets and the stored rows. Each test
' instance seeds its own customer, address, one priced and stocked item and one pending order for
' that item. Dispose closes every open form. The helpers locate controls by name through all
' nested containers and read the DataSet bound to each grid, so renaming a control or its bound
' table breaks them. ClickForMessage lets a test press a button that opens a modal form without
' blocking.
Imports System.Windows.Forms

''' <summary>
''' OrderMaintenance: frmMain and Maintain Materials on FabSupplier, driven through their own
''' buttons under Xvfb.
''' </summary>
Public Class OrderMaintenanceTests
    Implements IDisposable

    Private ReadOnly conn As SqlClient.SqlConnection = Db.Supplier()
    Private ReadOnly customer As String = Db.NewKey("C")
    Private ReadOnly sku As String = Db.NewKey("S")
    ''' <summary>
    ''' Shared by the seeded item and the row added in the update test.
    ''' </summary>
    Private ReadOnly delivery As New Date(2030, 2, 1, 9, 30, 0)
    ''' <summary>
    ''' A new main form is built for each test instance but stays hidden until the test calls Show.
    ''' </summary>
    Private ReadOnly main As New OrderMaintenance.frmMain

    Public Sub New()
        Db.Query(conn, "INSERT INTO Customers (CustomerID, CompanyName) VALUES (@p0, 'Joinery Ltd')", customer)
        Db.Query(conn, "INSERT INTO Addresses (CustomerID, AddressLine1, City) VALUES (@p0, '2 Dock Road', 'Hull')", customer)
        Db.Query(conn, "INSERT INTO Items (sku, Name, UnitCost, StockAmount, NextDeliveryDate) VALUES (@p0, 'Pine strip', 8, 40, @p1)", sku, delivery)
        ' The test that loads the orders expects exactly this one order, with reference "R1" and
        ' quantity 6.
        AddOrder("R1", 6)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' ToList takes a copy first because closing a form removes it from OpenForms, which would
        ' break a live enumeration.
        For Each frm As Form In Application.OpenForms.Cast(Of Form).ToList()
            frm.Close()
        Next
    End Sub

    Private Sub AddOrder(ByVal related As String, ByVal quantity As Integer)
        Dim address As Integer = CInt(Db.Query(conn, "SELECT AddressID FROM Addresses WHERE CustomerID = @p0", customer))
        ' RETURNING gives the new order key for the item row. The unit cost of 8 matches the
        ' seeded item's cost.
        Dim orderId As Integer = CInt(Db.Query(conn, "INSERT INTO MaterialOrders (CustomerID, AddressID, OrderState, RelatedCustOrderID) VALUES (@p0, @p1, 'P', @p2) RETURNING OrderID", customer, address, related))
        Db.Query(conn, "INSERT INTO MaterialOrderItems (OrderID, ItemSKU, Quantity, UnitCost) VALUES (@p0, @p1, @p2, 8)", orderId, sku, quantity)
    End Sub

    Private Function Orders() As DataSet
        ' Find with True searches nested containers. Indexing the first match throws if no control
        ' has that name.
        Return CType(CType(main.Controls.Find("grdOrders", True)(0), DataGrid).DataSource, DataSet)
    End Function

    Private Function OurOrders() As DataRow()
        ' The grid holds every customer's orders, so the filter keeps only this test's seeded
        ' customer.
        Return Orders().Tables("MaterialOrders").Select("CustomerID = '" & customer & "'")
    End Function

    Private Function OpenMaterials() As Form
        CType(main.Controls.Find("btnUpdateMaterials", True)(0), Button).PerformClick()
        ' Gives Nothing when no open form has that Name, so a failed click surfaces at the
        ' caller's first use.
        Return Application.OpenForms("frmMaterialDetails")
    End Function

    Private Shared Function Items(ByVal frm As Form) As DataTable
        Return CType(CType(frm.Controls.Find("grdMaterials", True)(0), DataGrid).DataSource, DataSet).Tables("Items")
    End Function

    Private Shared Sub Click(ByVal frm As Form, ByVal button As String)
        CType(frm.Controls.Find(button, True)(0), Button).PerformClick()
    End Sub

    ''' <summary>Clicks the button and closes the message box it shows; False when it shows none.</summary>
    Private Shared Function ClickForMessage(ByVal frm As Form, ByVal button As String) As Boolean
        Dim shown As Boolean = False
        ' This Windows Forms timer ticks on the UI thread every 200 ms. PerformClick only returns
        ' once a modal form opened by the click closes, so the ticks run inside that form's
        ' message loop and can close it.
        Dim timer As New Timer With {.Interval = 200}
        AddHandler timer.Tick, Sub()
                                   For Each box As Form In Application.OpenForms.Cast(Of Form).Where(Function(f) f.Modal).ToList()
                                       shown = True
                                       box.Close()
                                   Next
                               End Sub
        timer.Start()
        Click(frm, button)
        ' Stops any later ticks once the click has returned.
        timer.Dispose()
        Return shown
    End Function

    Private Function Cost() As Decimal
        Return CDec(Db.Query(conn, "SELECT UnitCost FROM Items WHERE sku = @p0", sku))
    End Function

    <Fact>
    Public Sub StartLoadsOrdersWithTheirItemsAndShowsTheConnection()
        main.Show()
        ' Single also asserts that exactly one order exists for this customer.
        Dim order As DataRow = OurOrders().Single()
        Assert.Equal("R1", order("RelatedCustOrderID"))
        ' The item row is reached through the orders-to-items relation and carries the item's Name
        ' alongside its SKU and quantity.
        Dim item As DataRow = order.GetChildRows("MaterialOrdersMaterialOrderItems").Single()
        Assert.Equal(sku, item("ItemSKU"))
        Assert.Equal(6, item("Quantity"))
        Assert.Equal("Pine strip", item("Name"))
        ' The status bar text must begin with a connection string built from the server name held
        ' in the registry.
        Dim server As String = CStr(Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\Fenvilor International, Inc.\General.NET").GetValue("Server Name"))
        Assert.StartsWith("data source=" & server & ";initial catalog=FabSupplier;", main.Controls.Find("sbar", True)(0).Text)
    End Sub

    <Fact>
    Public Sub RefreshOrdersFromAnOrdersItemsReloadsWithoutDoubling()
        main.Show()
        ' This order is inserted after the form has loaded, so only a reload can show it.
        AddOrder("R2", 1)
        Dim grid As DataGrid = CType(main.Controls.Find("grdOrders", True)(0), DataGrid)
        ' Moving the grid into the first order's item view tests a refresh started from a child
        ' view rather than from the order list.
        grid.NavigateTo(Orders().Tables("MaterialOrders").Rows.IndexOf(OurOrders()(0)), "MaterialOrdersMaterialOrderItems")
        Click(main, "btnRefresh")
        grid.Refresh()
        Application.DoEvents()
        Assert.Equal(2, OurOrders().Length)
        Dim all As DataTable = Orders().Tables("MaterialOrders")
        ' Equal counts of rows and distinct OrderIDs show that the reload added no order twice.
        Assert.Equal(all.Rows.Count, all.DefaultView.ToTable(True, "OrderID").Rows.Count)
    End Sub

    <Fact>
    Public Sub UpdateServerSavesAnEditANewRowAndADeletion()
        main.Show()
        Dim frm As Form = OpenMaterials()
        Assert.Equal("Maintain Materials", frm.Text)
        Dim spare As String = Db.NewKey("S")
        ' The spare item is inserted after the form has opened, so the form is closed and opened
        ' again to load it.
        Db.Query(conn, "INSERT INTO Items (sku, Name, UnitCost, StockAmount) VALUES (@p0, 'Offcut', 1, 1)", spare)
        frm.Close()
        frm = OpenMaterials()
        Dim table As DataTable = Items(frm)
        ' One edit, one deletion and one new row (values in the table's column order) must all
        ' reach the database in a single update.
        table.Select("sku = '" & sku & "'").Single()("UnitCost") = 9.25D
        table.Select("sku = '" & spare & "'").Single().Delete()
        Dim added As String = Db.NewKey("N")
        table.Rows.Add(added, "Walnut veneer", 12.5D, 3D, delivery)

        Click(frm, "btnUpdateServer")

        Assert.Equal(9.25D, Cost())
        Assert.Equal(0, CInt(Db.Query(conn, "SELECT COUNT(*) FROM Items WHERE sku = @p0", spare)))
        Assert.Equal("Walnut veneer", Db.Query(conn, "SELECT Name FROM Items WHERE sku = @p0", added))
    End Sub

    <Fact>
    Public Sub UpdateServerOnARowChangedSinceLoadingShowsAMessageAndKeepsTheEdit()
        main.Show()
        Dim frm As Form = OpenMaterials()
        ' Changing the stored stock after the form has loaded makes its row stale. The update is
        ' expected to show a message, keep the stored cost at 8 and leave the grid row Modified.
        Db.Query(conn, "UPDATE Items SET StockAmount = 39 WHERE sku = @p0", sku)
        Items(frm).Select("sku = '" & sku & "'").Single()("UnitCost") = 1D
        Assert.True(ClickForMessage(frm, "btnUpdateServer"))
        Assert.Equal(8D, Cost())
        Assert.Equal(DataRowState.Modified, Items(frm).Select("sku = '" & sku & "'").Single().RowState)
    End Sub

    <Fact>
    Public Sub ExecuteMaterialCostChangeRaisesOrLowersEveryCostAndReloads()
        main.Show()
        Dim frm As Form = OpenMaterials()
        Dim sessions As Integer = Db.SqlSessions(emptyPools:=True)
        frm.Controls.Find("txtPcentChange", True)(0).Text = "25"
        ' A 25 percent rise on 8 gives 10, and the grid must show the reloaded value too.
        Click(frm, "btnExecCostChange")
        Assert.Equal(10D, Cost())
        Assert.Equal(10D, CDec(Items(frm).Select("sku = '" & sku & "'").Single()("UnitCost")))

        CType(frm.Controls.Find("optDecrease", True)(0), RadioButton).Checked = True
        frm.Controls.Find("txtPcentChange", True)(0).Text = "10"
        ' A 10 percent fall on 10 gives 9.
        Click(frm, "btnExecCostChange")
        Assert.Equal(9D, Cost())
        ' each change gives its connection back to the pool for the next one
        Assert.InRange(Db.SqlSessions(), 0, sessions + 1)
    End Sub

    <Fact>
    Public Sub ExecuteMaterialCostChangeOnTextThatIsNoNumberShowsAMessageAndChangesNothing()
        main.Show()
        Dim frm As Form = OpenMaterials()
        ' Text that is not a number must show a message and leave the cost at 8.
        frm.Controls.Find("txtPcentChange", True)(0).Text = "ten"
        Assert.True(ClickForMessage(frm, "btnExecCostChange"))
        Assert.Equal(8D, Cost())
    End Sub

    <Fact>
    Public Sub AHundredPercentDecreaseIsCutToFifty()
        main.Show()
        Dim frm As Form = OpenMaterials()
        CType(frm.Controls.Find("optDecrease", True)(0), RadioButton).Checked = True
        frm.Controls.Find("txtPcentChange", True)(0).Text = "100"
        ' A 100 percent decrease is expected to act as 50 percent: 8 becomes 4.
        Click(frm, "btnExecCostChange")
        Assert.Equal(4D, Cost())
    End Sub

End Class
