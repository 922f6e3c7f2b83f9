Imports System.Data.SqlClient
Imports System.Xml
Imports System.Xml.XPath
Imports System.Xml.Serialization

Imports System.Data.SqlTypes
Imports Microsoft.VisualBasic

Public Class MaterialOrder
    Inherits fabDBAccess

#Region "Proposal code"

    '******************************************************************************
    'Proposal Logic - 
    'This public function receives and processes the XML DOM passed from the async caller
    'Writes the line items to the detail table and the order to the header
    '******************************************************************************
    Public Function ProposeMaterialOrder(ByVal strCustomerID As String, ByVal strRelatedOrderID As String, ByVal xmlItems As XmlDataDocument) As String
        'define command object for inserting the internal order
        Dim cmdSupplier As New SqlCommand
        Const strDefaultOrderState As String = "P"

        cmdSupplier.Connection = connFabSupplier
        cmdSupplier.CommandText = "sp_Insert_MaterialOrder"

        cmdSupplier.CommandType = CommandType.StoredProcedure
        cmdSupplier.Parameters.Add("@CustomerID", SqlDbType.NVarChar, 10)
        cmdSupplier.Parameters.Add("@OrderState", SqlDbType.NChar, 1)
        cmdSupplier.Parameters.Add("@AddressID", SqlDbType.Int)
        cmdSupplier.Parameters.Add("@RelatedOrderID", SqlDbType.NVarChar, 10)
        Dim parmReturnVal As SqlParameter = cmdSupplier.Parameters.Add("RETURN_VALUE", SqlDbType.Int)
        parmReturnVal.Direction = ParameterDirection.ReturnValue


        'set parms 
        cmdSupplier.Parameters("@CustomerID").Value = strCustomerID
        cmdSupplier.Parameters("@OrderState").Value = strDefaultOrderState
        cmdSupplier.Parameters("@AddressID").Value = GetCustomerAddressID(strCustomerID)
        cmdSupplier.Parameters("@RelatedOrderID").Value = strRelatedOrderID

        
        'try to do the insert 
        Try
            cmdSupplier.ExecuteNonQuery()
        Catch err As Exception
            connFabSupplier.Close()
            Return ("err")
        End Try

        '**********************************************************************************
        'Get the InternalOrderNumber (Return Value) from parameter
        Dim myOrderNumber As Integer = CInt(cmdSupplier.Parameters("RETURN_VALUE").Value)

        'Write the items to the details table
        Return InsertMaterialOrderItems(xmlItems, myOrderNumber).OuterXml

    End Function


    Private Function GetInternalOrderNumber(ByVal strCustomerID As String, ByVal strRelatedOrderID As String) As Integer

        Dim cmdSupplier As New SqlCommand

        cmdSupplier.Connection = connFabSupplier
        cmdSupplier.CommandText = "sp_GetInternalOrderNumber"
        cmdSupplier.CommandType = CommandType.StoredProcedure
        cmdSupplier.Parameters.Add("@CustomerID", SqlDbType.NVarChar, 10)
        cmdSupplier.Parameters.Add("@CustomerOrderNumber", SqlDbType.NVarChar, 10)
        Dim parmReturnVal As SqlParameter = cmdSupplier.Parameters.Add("RETURN_VALUE", SqlDbType.Int)
        parmReturnVal.Direction = ParameterDirection.ReturnValue

        'set parms 

        cmdSupplier.Parameters("@CustomerID").Value = strCustomerID
        cmdSupplier.Parameters("@CustomerOrderNumber").Value = strRelatedOrderID

        'try to run the lookup 
        Try
            cmdSupplier.ExecuteNonQuery()
        Catch err As Exception
            Throw
        End Try

        '**********************************************************************************
        'Get the InternalOrderNumber (Return Value) from parameter
        Dim myOrderNumber As Integer = CInt(cmdSupplier.Parameters("RETURN_VALUE").Value)

        Return myOrderNumber

    End Function

    Public Function UpdateMaterialOrder(ByVal strCustomerID As String, ByVal strRelatedOrderID As String, ByVal xmlItems As XmlDataDocument) As String

        Dim myOrderNumber As Integer = GetInternalOrderNumber(strCustomerID, strRelatedOrderID)

        Return UpdateMaterialOrderItems(xmlItems, myOrderNumber).OuterXml

    End Function

    '**************************************************************************************
    'Private function to determine quantity in stock
    'receives sku and datatable of items
    'returns an array with the quantity on hand and the cost.
    'Quantity is at array position 0, Cost at array position 1
    '**************************************************************************************
    Private Function ItemInStock(ByVal dtItems As DataTable, ByVal sku As String) As Array

        'gets the datasetview of the items
        Dim DataView As New DataView(dtItems)
        Dim index As Integer
        Dim objItem(0) As Object
        Dim arrReturnValue As Array

        objItem(0) = sku
        Dim SearchSucceeded As Boolean = True
        DataView.Sort = "sku"

        Try
            index = DataView.Find(objItem(0))
            SearchSucceeded = index <> -1
        Catch
            SearchSucceeded = False
        End Try

        If SearchSucceeded Then
            'returns an array
            arrReturnValue = Array.CreateInstance(GetType(Decimal), 2)
            'quantity
            arrReturnValue(0) = DataView(index).Item(2)
            'cost
            arrReturnValue(1) = DataView(index).Item(1)
            Return arrReturnValue
        End If

    End Function


    '**************************************************************************************
    'Private function to get the next delivery date
    'receives sku and datatable of items
    'returns the next delivery date
    '**************************************************************************************
    Private Function GetNextDeliveryDate(ByVal dtItems As DataTable, ByVal sku As String) As Date

        'gets the datasetview of the items
        Dim DataView As New DataView(dtItems)
        Dim index As Integer
        Dim objItem(0) As Object
        Dim dteReturnValue As Date

        objItem(0) = sku
        DataView.Sort = "sku"
        Dim SearchSucceeded As Boolean = True

        Try
            index = DataView.Find(objItem(0))
        Catch
            SearchSucceeded = False
        End Try

        If SearchSucceeded Then
            'returns the date
            dteReturnValue = DataView(index).Item(3)
            Return dteReturnValue
        End If

    End Function


    '************************************************************************************
    'This private function executes an insert of items into the material order items table
    'receives the parms from the digested XML object and writes this
    'to the db
    '************************************************************************************
    Private Function InsertOrderItem(ByVal iOrderID As Integer, ByVal sku As String, ByVal qty As Double, ByVal cost As Double, ByVal dteAvailable As Date) As Boolean
        'define command object 
        Dim cmdSupplier As New SqlCommand

        'Decrement the stock in stock 
        Dim cmdDecrement As New SqlCommand
        cmdDecrement.Connection = connFabSupplier
        cmdDecrement.CommandText = "sp_DecrementStockCount"
        cmdDecrement.CommandType = CommandType.StoredProcedure
        cmdDecrement.Parameters.Add("@sku", SqlDbType.NVarChar, 50)
        cmdDecrement.Parameters.Add("@qty", SqlDbType.Int)

        'set parms
        cmdDecrement.Parameters("@sku").Value = sku
        cmdDecrement.Parameters("@qty").Value = qty

        'set command string and type 
        cmdSupplier.Connection = connFabSupplier
        cmdSupplier.CommandText = "sp_Insert_MaterialOrderItem"

        'set type to stored proc
        cmdSupplier.CommandType = CommandType.StoredProcedure

        'add parms to sproc
        cmdSupplier.Parameters.Add("@OrderID", SqlDbType.Int)
        cmdSupplier.Parameters.Add("@ItemSKU", SqlDbType.NVarChar, 50)
        cmdSupplier.Parameters.Add("@Quantity", SqlDbType.Int)
        cmdSupplier.Parameters.Add("@UnitCost", SqlDbType.Money)
        cmdSupplier.Parameters.Add("@DateAvailable", SqlDbType.DateTime)

        'set parms
        cmdSupplier.Parameters("@OrderID").Value = iOrderID
        cmdSupplier.Parameters("@ItemSKU").Value = sku
        cmdSupplier.Parameters("@Quantity").Value = qty
        cmdSupplier.Parameters("@UnitCost").Value = cost
        cmdSupplier.Parameters("@DateAvailable").Value = dteAvailable

        Dim trans As SqlTransaction
        Try
            trans = connFabSupplier.BeginTransaction(IsolationLevel.RepeatableRead, "InsertItem")
            cmdDecrement.Transaction = trans
            cmdSupplier.Transaction = trans

            cmdDecrement.ExecuteNonQuery()
            cmdSupplier.ExecuteNonQuery()
            trans.Commit()
            Return True
        Catch ex As Exception
            If Not trans Is Nothing Then trans.Rollback("InsertItem")
            Return False
        End Try
    End Function

    '********************************************************************************************
    'This private function selects items from a dataset passed to it with xml parsing.
    'The item is then checked for availability if the order is in the right status
    '********************************************************************************************
    Private Function InsertMaterialOrderItems(ByVal xddOrderItems As XmlDataDocument, ByVal iOrderID As Integer) As XmlDataDocument
        Dim arrItemInStock As Array
        Dim sku As String
        Dim qty As Double
        Dim stockamt As Double
        Dim cost As Double
        Dim IsOK As Boolean
        Dim dteAvailable As Date

        'Data adapter 
        Dim datitemsBySku As New SqlDataAdapter("Select sku, UnitCost, StockAmount, NextDeliveryDate from items", connFabSupplier)
        'declare data set 
        Dim datItems As New DataSet

        'fill datasets 
        datitemsBySku.Fill(datItems, "Items")

        'instantiate an XMLNodeReader to read the XMLDataSet created by Items.GetXML() method.
        Dim xnrXMLNodeReader As New System.Xml.XmlNodeReader(xddOrderItems)

        'Fills a new Dataset with the XML document and finds the correct table
        Dim dsDetails As New DataSet
        dsDetails.ReadXml(xnrXMLNodeReader)

        Dim drItemLineItems As DataRow

        'Add UnitCost, LineItemCost and DateAvailable Columns to the Table
        dsDetails.Tables("MaterialOrderItems").Columns.Add("UnitCost", Type.GetType("System.Double"))
        dsDetails.Tables("MaterialOrderItems").Columns.Add("LineItemCost", Type.GetType("System.Double"))
        dsDetails.Tables("MaterialOrderItems").Columns.Add("DateAvailable", Type.GetType("System.DateTime"))

        For Each drItemLineItems In dsDetails.Tables("MaterialOrderItems").Rows
            sku = drItemLineItems("sku")
            qty = drItemLineItems("Qty")
            arrItemInStock = ItemInStock(datItems.Tables("Items"), sku)
            'a sku the supplier doesn't hold comes back without cost or date
            If arrItemInStock Is Nothing Then Continue For

            'Retrieve the values for quantity and cost from
            'the array returned by the ItemInStock Function
            stockamt = arrItemInStock(0)
            cost = arrItemInStock(1)
            If stockamt > qty Then
                dteAvailable = Today
                IsOK = InsertOrderItem(iOrderID, sku, qty, cost, dteAvailable)
            Else
                dteAvailable = GetNextDeliveryDate(datItems.Tables("Items"), sku).Date
                IsOK = InsertOrderItem(iOrderID, sku, qty, cost, dteAvailable)
            End If

            If IsOK Then
                drItemLineItems("UnitCost") = cost
                drItemLineItems("LineItemCost") = cost * qty
                drItemLineItems("DateAvailable") = dteAvailable
                drItemLineItems.AcceptChanges()
            End If
        Next    'datarow object
        connFabSupplier.Close()

        InsertMaterialOrderItems = New Xml.XmlDataDocument
        InsertMaterialOrderItems.LoadXml(dsDetails.GetXml())
    End Function


    '************************************************************************************
    'This private function executes an update of items into the material order items table
    'receives the parms from the digested XML object and writes this
    'to the db
    '************************************************************************************
    Private Function UpdateOrderItem(ByVal iOrderID As Integer, ByVal sku As String, ByVal qty As Double, ByVal cost As Double, ByVal dteAvailable As Date) As Boolean
        'define command object 
        Dim cmdSupplier As New SqlCommand

        'set command string and type 
        With cmdSupplier
            .Connection = connFabSupplier
            .CommandText = "sp_Update_MaterialOrderItem"

            'set type to stored proc
            .CommandType = CommandType.StoredProcedure

            'add parms to sproc
            .Parameters.Add("@OrderID", SqlDbType.Int)
            .Parameters.Add("@ItemSKU", SqlDbType.NVarChar, 50)
            .Parameters.Add("@Quantity", SqlDbType.Int)
            .Parameters.Add("@UnitCost", SqlDbType.Money)
            .Parameters.Add("@DateAvailable", SqlDbType.DateTime)

            'set parms
            .Parameters("@OrderID").Value = iOrderID
            .Parameters("@ItemSKU").Value = sku
            .Parameters("@Quantity").Value = qty
            .Parameters("@UnitCost").Value = cost
            .Parameters("@DateAvailable").Value = dteAvailable
        End With
        Dim trans As SqlTransaction
        Try
            trans = connFabSupplier.BeginTransaction(IsolationLevel.RepeatableRead, "UpdateItem")
            cmdSupplier.Transaction = trans

            cmdSupplier.ExecuteNonQuery()
            trans.Commit()
            Return True
        Catch ex As Exception
            If Not trans Is Nothing Then trans.Rollback("UpdateItem")
            Return False
        End Try
    End Function

    '********************************************************************************************
    'This private function selects items from a dataset passed to it with xml parsing.
    'The item is then checked for availability if the order is in the right status
    '********************************************************************************************
    Private Function UpdateMaterialOrderItems(ByVal xddOrderItems As XmlDataDocument, ByVal iOrderID As Integer) As XmlDataDocument
        Dim arrItemInStock As Array
        Dim sku As String
        Dim qty As Double
        Dim stockamt As Double
        Dim cost As Double
        Dim IsOK As Boolean
        Dim dteAvailable As Date

        'Data adapter 
        Dim datitemsBySku As New SqlDataAdapter("Select sku, UnitCost, StockAmount, NextDeliveryDate from items", connFabSupplier)
        'declare data set 
        Dim datItems As New DataSet

        'fill datasets 
        datitemsBySku.Fill(datItems, "Items")

        'instantiate an XMLNodeReader to read the XMLDataSet created by Items.GetXML() method.
        Dim xnrXMLNodeReader As New System.Xml.XmlNodeReader(xddOrderItems)

        'Fills a new Dataset with the XML document and finds the correct table
        Dim dsDetails As New DataSet
        dsDetails.ReadXml(xnrXMLNodeReader)

        Dim drItemLineItems As DataRow

        'Add UnitCost, LineItemCost and DateAvailable Columns to the Table
        dsDetails.Tables("MaterialOrderItems").Columns.Add("UnitCost", Type.GetType("System.Double"))
        dsDetails.Tables("MaterialOrderItems").Columns.Add("LineItemCost", Type.GetType("System.Double"))
        dsDetails.Tables("MaterialOrderItems").Columns.Add("DateAvailable", Type.GetType("System.DateTime"))

        For Each drItemLineItems In dsDetails.Tables("MaterialOrderItems").Rows
            sku = drItemLineItems("sku")
            qty = drItemLineItems("Qty")
            arrItemInStock = ItemInStock(datItems.Tables("Items"), sku)
            'a sku the supplier doesn't hold comes back without cost or date
            If arrItemInStock Is Nothing Then Continue For

            'Retrieve the values for quantity and cost from
            'the array returned by the ItemInStock Function
            stockamt = arrItemInStock(0)
            cost = arrItemInStock(1)
            If stockamt > qty Then
                dteAvailable = Today
                IsOK = UpdateOrderItem(iOrderID, sku, qty, cost, dteAvailable)
            Else
                dteAvailable = GetNextDeliveryDate(datItems.Tables("Items"), sku).Date
                IsOK = UpdateOrderItem(iOrderID, sku, qty, cost, dteAvailable)
            End If

            If IsOK Then
                drItemLineItems("UnitCost") = cost
                drItemLineItems("LineItemCost") = cost * qty
                drItemLineItems("DateAvailable") = dteAvailable
                drItemLineItems.AcceptChanges()
            End If
        Next    'datarow object
        connFabSupplier.Close()

        UpdateMaterialOrderItems = New Xml.XmlDataDocument
        UpdateMaterialOrderItems.LoadXml(dsDetails.GetXml())
    End Function


    '******************************************************************************
    'Support Logic - 
    'This private function is called from the ProposeMaterialOrder function above
    'Returns the Customer's Default Material Address
    '******************************************************************************
    Private Function GetCustomerAddressID(ByVal CustID As String) As Integer

        Dim cmdSupplier As New SqlCommand


        'set command string and type 
        cmdSupplier.Connection = connFabSupplier
        cmdSupplier.CommandText = "sp_GetDefaultCustomerAddress"
        'set type to stored proc
        cmdSupplier.CommandType = CommandType.StoredProcedure
        'add parms to sproc
        cmdSupplier.Parameters.Add("@CustomerID", SqlDbType.NVarChar, 10)
        'add the return value 	
        Dim parmRecordsAffected As SqlParameter = cmdSupplier.Parameters.Add( _
          "RETURN_VALUE", SqlDbType.Int)
        parmRecordsAffected.Direction = ParameterDirection.ReturnValue


        'set parms
        cmdSupplier.Parameters("@CustomerID").Value = CustID


        'try to run the lookup 
        Try
            cmdSupplier.ExecuteNonQuery()
        Catch err As Exception
            Return (0)
        End Try

        '**********************************************************************************
        'Get the return value from paramenter
        Return CInt(cmdSupplier.Parameters("RETURN_VALUE").Value)

    End Function

    '*********************************************************************************************
    'GetOrderItems - provides access to the Material Order Items
    'Returns an XmlDataDocument object
    '*********************************************************************************************
    Public Function GetOrderItems(ByVal iOrderID As Integer) As XmlDataDocument

        Dim myDataAdapter As New SqlDataAdapter("Select * from MaterialOrderItems where OrderID = @OrderID", connFabSupplier)

        Dim dsOrderDetails As New DataSet
        'instantiate XML object
        Dim myXDD As New XmlDataDocument

        'adds a new blank parm to the data adapter and transfers the order id to the parm.
        myDataAdapter.SelectCommand.Parameters.Add("@OrderID", SqlDbType.Int)
        myDataAdapter.SelectCommand.Parameters("@OrderID").Value = iOrderID

        myDataAdapter.Fill(dsOrderDetails)

        myXDD.LoadXml(dsOrderDetails.GetXml)
        Return myXDD

    End Function

    '*********************************************************************************************
    'ConfirmOrder - Used by the Seller to confirm an Order
    'Receives the customer's ID and, Order Number and returns an XMLDataDocument
    '*********************************************************************************************

    Public Function ConfirmOrder(ByVal strCustomerID As String, ByVal strRelatedOrderID As String) As XmlDataDocument

        Dim myXDD As XmlDataDocument
        Dim myOrderNumber As Integer = GetInternalOrderNumber(strCustomerID, strRelatedOrderID)

        myXDD = GetOrderItems(myOrderNumber)

        'the sproc updates the order status from Placed to Confirmed
        'this does not check whether it was placed before
        ConfirmOrderState(strCustomerID, strRelatedOrderID)
        connFabSupplier.Close()

        Return myXDD

    End Function

    '*********************************************************************************************
    'Confirm the order by customer order number
    '*********************************************************************************************
    Private Function ConfirmOrderState(ByVal strCustomerID As String, ByVal strRelatedOrderID As String) As Boolean



        Dim cmdSupplier As New SqlCommand


        Dim blnOK As Boolean = True


        'set command string and type 
        cmdSupplier.Connection = connFabSupplier
        cmdSupplier.CommandText = "sp_ConfirmOrder"
        'set type to stored proc
        cmdSupplier.CommandType = CommandType.StoredProcedure
        'add parms to sproc
        cmdSupplier.Parameters.Add("@CustomerID", SqlDbType.NVarChar, 10)
        cmdSupplier.Parameters.Add("@CustOrderNum", SqlDbType.NVarChar, 10)


        'set parms
        cmdSupplier.Parameters("@CustomerID").Value = strCustomerID
        cmdSupplier.Parameters("@CustOrderNum").Value = strRelatedOrderID

        'try to do the update
        Try
            cmdSupplier.ExecuteNonQuery()
        Catch err As Exception
            blnOK = False
        End Try

        Return blnOK

    End Function
    '******************************************************************************
    'Constructors
    '******************************************************************************
    Public Sub New()

        InitDB()

    End Sub

    Public Sub New(ByVal strConnectionString As String)

        ConnectionString = strConnectionString
        InitDB()

    End Sub
#End Region

End Class
