''' <summary>
''' The material orders shown in frmMain's grid, each order's items reached through the
''' MaterialOrdersMaterialOrderItems relation.
''' </summary>
Public Class dsOrders
    Inherits DataSet

    Public Sub New()
        MyBase.New()
        Dim tblOrders As DataTable = Me.Tables.Add("MaterialOrders")
        With tblOrders.Columns
            ' OrderID keeps the same Integer type in both tables; the relation at the end pairs
            ' these columns, and DataRelation rejects columns of differing types.
            .Add("OrderID", GetType(Integer))
            .Add("RelatedCustOrderID", GetType(String))
            .Add("CompanyName", GetType(String))
            .Add("AddressLine1", GetType(String))
            .Add("AddressLine2", GetType(String))
            .Add("City", GetType(String))
            .Add("State", GetType(String))
            .Add("Zip", GetType(String))
            .Add("Country", GetType(String))
        End With
        Dim tblItems As DataTable = Me.Tables.Add("MaterialOrderItems")
        With tblItems.Columns
            .Add("OrderID", GetType(Integer))
            .Add("ItemSKU", GetType(String))
            .Add("Name", GetType(String))
            .Add("Description", GetType(String))
            .Add("Quantity", GetType(Integer))
            .Add("UnitCost", GetType(Decimal))
            .Add("StockAmount", GetType(Decimal))
            .Add("NextDeliveryDate", GetType(Date))
        End With
        ' The last argument, False, creates no constraints, so OrderID need not be unique in
        ' MaterialOrders, and an item may name an order that the set does not hold.
        Me.Relations.Add(New DataRelation("MaterialOrdersMaterialOrderItems", tblOrders.Columns("OrderID"), tblItems.Columns("OrderID"), False))
    End Sub

End Class
