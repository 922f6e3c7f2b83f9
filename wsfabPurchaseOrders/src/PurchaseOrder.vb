' Saves a purchase order to the database from two XML documents, one holding the order header and
' one holding its line items. SubmitPO writes the header through one stored procedure, then hands
' the same order number and header to InsertPOItems. InsertPOItems writes each line item through a
' second procedure and resolves each part number with GetMaterialID. All three methods use the
' inherited connection connFabOps, which the constructor prepares through InitDB, so an instance
' must be constructed before any call. The caller gets back the number of line items read from the
' XML.
Imports System.Data
Imports System.Data.SqlClient
Imports System.XML
Imports fabDataAccess

Public Class PurchaseOrder
    Inherits fabDataAccess.DataAccess


    ''' <summary>
    ''' Header fields are read as child elements of the document's last child, which is the root
    ''' element when nothing follows it. Each named element must be present, because a missing one
    ''' makes Item return Nothing before the procedure runs.
    ''' </summary>
    Public Function SubmitPO(ByVal xmlPO As System.XML.XmlDataDocument, ByVal xmlPOItems As System.XML.XmlDataDocument) As Integer
        Dim cmdInsertPOT As New SqlCommand
        Dim iPurchaseOrderID As Integer

        With cmdInsertPOT
            .Connection = connFabOps
            .CommandText = "sp_PO_Update_FullPurchaseOrder"
            .CommandType = CommandType.StoredProcedure

            'set up parameters
            .Parameters.Add("@PurchaseOrderID", SqlDbType.Int)
            .Parameters.Add("@DateCreated", SqlDbType.DateTime)
            .Parameters.Add("@SupplierID", SqlDbType.Int)
            .Parameters.Add("@JobID", SqlDbType.Int)
            .Parameters.Add("@modStateID", SqlDbType.Int)
            .Parameters.Add("@ApprovedBy", SqlDbType.NVarChar, 20)
            .Parameters.Add("@DateApproved", SqlDbType.DateTime)
            .Parameters.Add("@DeliveryDate", SqlDbType.DateTime)
            .Parameters.Add("@ShippingCarrier", SqlDbType.NVarChar, 50)
            .Parameters.Add("@PaymentMethod", SqlDbType.NVarChar, 50)
            .Parameters.Add("@Tax", SqlDbType.Float)
            .Parameters.Add("@ShippingCost", SqlDbType.Money)
            .Parameters.Add("@Total", SqlDbType.Money)
            .Parameters.Add("@RequestedBy", SqlDbType.NVarChar, 20)

            'set params
            iPurchaseOrderID = CInt(xmlPO.LastChild.Item("Number").InnerXml)
            .Parameters("@PurchaseOrderID").Value = iPurchaseOrderID
            .Parameters("@DateCreated").Value = xmlPO.LastChild.Item("Date").InnerXml
            .Parameters("@SupplierID").Value = xmlPO.LastChild.Item("SupplierID").InnerXml

            ' An empty JobID element is stored as null rather than as an empty string.
            .Parameters("@JobID").Value = IIf(xmlPO.LastChild.Item("JobID").InnerXml = "", DBNull.Value, xmlPO.LastChild.Item("JobID").InnerXml)
            ' A new order always starts in state 1, with no approver and no approval date. Its
            ' delivery date is 30 days after today's date.
            .Parameters("@modStateID").Value = 1
            .Parameters("@ApprovedBy").Value = ""
            .Parameters("@DateApproved").Value = DBNull.Value
            .Parameters("@DeliveryDate").Value = Today.AddDays(30)
            .Parameters("@ShippingCarrier").Value = xmlPO.LastChild.Item("ShippingCarrier").InnerXml
            ' Tax, shipping and total are passed as text. They are converted to Float or Money
            ' only when the command executes, so a non-numeric value fails at ExecuteNonQuery.
            .Parameters("@Tax").Value = xmlPO.LastChild.Item("Tax").InnerXml
            .Parameters("@ShippingCost").Value = xmlPO.LastChild.Item("ShippingHandling").InnerXml
            .Parameters("@Total").Value = xmlPO.LastChild.Item("Total").InnerXml
            .Parameters("@RequestedBy").Value = xmlPO.LastChild.Item("Requisitioner").InnerXml
            .Parameters("@PaymentMethod").Value = xmlPO.LastChild.Item("PaymentMethod").InnerXml

            Try
                .ExecuteNonQuery()
            Catch ex As Exception
                Err.Raise(Err.Number, Err.Source, Err.Description)
            End Try
        End With
        'now insert the items
        Dim iCount As Integer
        ' Runs only after the header insert returns, so a header failure raises before any item is
        ' written.
        iCount = InsertPOItems(xmlPOItems, iPurchaseOrderID, xmlPO)
        Return iCount
    End Function

    ''' <summary>
    ''' A single command is built once, and its parameter values are overwritten for each row, so
    ''' every insert uses the same parameter set.
    ''' </summary>
    Private Function InsertPOItems(ByVal xmlPOItems As System.XML.XmlDataDocument, ByVal iPOID As Integer, ByVal xmlPOHeader As System.XML.XmlDataDocument) As Integer
        Dim cmdInsertPOT As New SqlCommand
        Dim iCount As Integer

        With cmdInsertPOT
            .Connection = connFabOps
            .CommandText = "sp_PO_Insert_POItem"
            .CommandType = CommandType.StoredProcedure

            'set up parameters
            .Parameters.Add("@PurchaseOrderID", SqlDbType.Int)
            .Parameters.Add("@MaterialID", SqlDbType.Int)
            .Parameters.Add("@Qty", SqlDbType.Int)
            .Parameters.Add("@RegularPrice", SqlDbType.Money)
            .Parameters.Add("@Tax", SqlDbType.Float)
            .Parameters.Add("@JobID", SqlDbType.Int)
            .Parameters.Add("@DateRequired", SqlDbType.DateTime)
            .Parameters.Add("@LastChased", SqlDbType.DateTime)
            .Parameters.Add("@DateReceived", SqlDbType.DateTime)
            .Parameters.Add("@modStateID", SqlDbType.Int)


            Dim xmlPOHeaderItems As New System.Xml.XmlDataDocument
            xmlPOHeaderItems.LoadXml(xmlPOItems.LastChild.OuterXml)
            Dim reader As XmlNodeReader
            ' ReadXml infers tables from element names. Line items must therefore be elements
            ' named PurchaseOrderImportLineItem with PartNumber, Quantity and UnitPrice children,
            ' and at least one must exist for the table to be created.
            reader = New XmlNodeReader(xmlPOItems)
            Dim ds As DataSet
            ds = New DataSet
            ds.ReadXml(reader)
            Dim dr As DataRow
            ' The count is the number of rows parsed, so three line-item elements return 3.
            iCount = ds.Tables("PurchaseOrderImportLineItem").Rows.Count()
            For Each dr In ds.Tables("PurchaseOrderImportLineItem").Rows
                .Parameters("@PurchaseOrderID").Value = iPOID
                .Parameters("@MaterialID").Value = GetMaterialID(dr.Item("PartNumber"))
                .Parameters("@Qty").Value = dr.Item("Quantity")
                .Parameters("@RegularPrice").Value = dr.Item("UnitPrice")
                ' Tax and JobID come from the header, so every item carries the order's values.
                .Parameters("@Tax").Value = xmlPOHeader.LastChild.Item("Tax").InnerXml
                .Parameters("@JobID").Value = IIf(xmlPOHeader.LastChild.Item("JobID").InnerXml = "", DBNull.Value, xmlPOHeader.LastChild.Item("JobID").InnerXml)
                .Parameters("@DateRequired").Value = Today.AddDays(30)
                .Parameters("@LastChased").Value = DBNull.Value
                .Parameters("@DateReceived").Value = DBNull.Value
                .Parameters("@modStateID").Value = 1

                Try
                    .ExecuteNonQuery()
                Catch ex As Exception
                    Err.Raise(Err.Number, Err.Source, Err.Description)
                End Try

            Next
        End With
        Return iCount
    End Function
    Public Function GetMaterialID(ByVal strPart As String) As Integer
        Dim matCMD As New SqlCommand
        Dim varObjID As SqlParameter

        With matCMD
            .Connection = connFabOps

            .CommandText = "fnc_MaterialBySku"
            .CommandType = CommandType.StoredProcedure
            .Parameters.Add("@sku", SqlDbType.VarChar, 20)
            .Parameters("@sku").Value = strPart

            varObjID = .Parameters.Add("RETURN_VALUE", SqlDbType.Int)
            varObjID.Direction = ParameterDirection.ReturnValue

            Try
                .ExecuteNonQuery()
            Catch ex As Exception
                Err.Raise(Err.Number, Err.Source, Err.Description)
            End Try

            ' The return value is only filled after execution, so it is read here, after
            ' ExecuteNonQuery.
            GetMaterialID = .Parameters("RETURN_VALUE").Value
        End With
    End Function
    Public Sub New()
        InitDB()
    End Sub
End Class
