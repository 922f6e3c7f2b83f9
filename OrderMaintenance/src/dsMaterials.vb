''' <summary>
''' The Items table that frmMaterialDetails lists and saves through its adapter.
''' </summary>
Public Class dsMaterials
    Inherits DataSet

    Public Sub New()
        MyBase.New()
        With Me.Tables.Add("Items").Columns
            .Add("sku", GetType(String))
            .Add("Name", GetType(String))
            .Add("UnitCost", GetType(Decimal))
            .Add("StockAmount", GetType(Decimal))
            .Add("NextDeliveryDate", GetType(Date))
        End With
    End Sub

End Class
