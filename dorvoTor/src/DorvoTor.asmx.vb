Option Strict On
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.Services
Imports System.Xml
Imports System.Xml.Serialization
Imports System.IO
Imports System.Web.Mail
Imports RegistryAccess
Imports fabDataAccess


''' <summary>
''' Wraps one order. Setting OrderID loads the order's item rows into dsOrderDetails, which
''' OrderDetails and OrderDetailsDS expose. The other functions call stored procedures through
''' connFabOps from DataAccess to submit, confirm, materialize, create jobs and recalculate costs.
''' </summary>
Public Class Order
     Inherits DataAccess

    Private sdaOrder As SqlDataAdapter
    Private sdaOrderItems As SqlDataAdapter
    ''' <summary>
    ''' Filled only by GetOrderDetails and stays Nothing until OrderID is set, so the details
    ''' properties throw a NullReferenceException on an instance made with the parameterless
    ''' constructor if no OrderID is assigned.
    ''' </summary>
    Private dsOrderDetails As DataSet

    Private miOrderID As Integer
    ''' <summary>
    ''' The job ID that CreateTentativeJob returns, which RelatedJob gives back.
    ''' </summary>
    Private iJobID As Integer

    ''' <summary>
    ''' Each assignment queries the database at once to reload dsOrderDetails, even when the same ID
    ''' is assigned again.
    ''' </summary>
    Public Property OrderID() As Integer
        Set(ByVal Value As Integer)
            miOrderID = Value
            GetOrderDetails()
        End Set
        Get
            Return miOrderID
        End Get
    End Property

    Public ReadOnly Property PurchaseOrders() As PurchaseOrders
        Get
            ' Builds a new PurchaseOrders for the current order on every read; the overload below
            ' does the same for any order ID without changing this instance.
            Return New PurchaseOrders(miOrderID)
        End Get
    End Property

    Public ReadOnly Property PurchaseOrders(ByVal iOrderID As Integer) As PurchaseOrders
        Get
            Return New PurchaseOrders(iOrderID)
        End Get
    End Property

    Public ReadOnly Property OrderDetails() As XmlDataDocument
        Get
            Dim xmlOrderDetails As New XmlDataDocument
            xmlOrderDetails.PreserveWhitespace = True

            ' The document is parsed from a serialized copy of the DataSet, so it is not
            ' synchronized with dsOrderDetails and edits to one do not reach the other; whitespace
            ' is kept as GetXml emits it.
            xmlOrderDetails.LoadXML(dsOrderDetails.GetXML())
            Return xmlOrderDetails
        End Get
    End Property

    Public ReadOnly Property OrderDetailsDS() As DataSet
        Get
            Return dsOrderDetails
        End Get
    End Property

    Public ReadOnly Property RelatedJob() As Integer
        Get
            Return iJobID
        End Get
    End Property

    ''' <summary>
    ''' Reads the stylesheet from the xslt folder under the application base directory; a base of
    ''' C:\Site becomes C:\Site\xslt\ExcelOrderHeaderTransform.xslt once the backslash is added.
    ''' </summary>
    Public ReadOnly Property XSLTExcelHeaderTransform() As String
        Get
            Dim sBaseDir As String = AppDomain.CurrentDomain.BaseDirectory
            If (Right(sBaseDir, 1) <> "\") Then
                sBaseDir = sBaseDir & "\"
            End If
            Dim sr As StreamReader = File.OpenText(sBaseDir & "xslt\ExcelOrderHeaderTransform.xslt")
            Dim xslText As String
            ' ReadLine drops line endings, so the lines are joined with no separator and text
            ' split across lines arrives run together; an empty file returns Nothing because
            ' xslText is never assigned.
            While sr.Peek <> -1
                xslText = xslText & sr.ReadLine()
            End While
            sr.Close()
            Return xslText
        End Get
    End Property

    ''' <summary>
    ''' Loads the detail stylesheet with the same steps as the header transform.
    ''' </summary>
    Public ReadOnly Property XSLTExcelDetailTransform() As String
        Get
            Dim sBaseDir As String = AppDomain.CurrentDomain.BaseDirectory
            If (Right(sBaseDir, 1) <> "\") Then
                sBaseDir = sBaseDir & "\"
            End If
            Dim sr As StreamReader = File.OpenText(sBaseDir & "xslt\ExcelOrderDetailTransform.xslt")
            Dim xslText As String
            While sr.Peek <> -1
                xslText = xslText & sr.ReadLine()
            End While
            sr.Close()
            Return xslText
        End Get
    End Property

    Public ReadOnly Property CustomerAddress() As XmlDataDocument
        Get
            Return GetCustomerDetails()

        End Get
    End Property


    ''' <summary>
    ''' The query is parameterized on miOrderID, the current OrderID. After Fill, the table and
    ''' DataSet are renamed so the XML root is CustomerOrderAddress with one CustomerAddress element
    ''' per row.
    ''' </summary>
    Private Function GetCustomerDetails() As XmlDataDocument
        Dim sdaCustomerAddress As New SqlDataAdapter("Select * from vw_orders_OrderCustomerAddress where OrderID = @OrderID", connFabOps)
        Dim dsCustomer As New DataSet
        Dim theCustomer As New XmlDataDocument
        With sdaCustomerAddress.SelectCommand
            .Parameters.Add("@OrderID", SqlDbType.Int)
            .Parameters("@OrderID").Value = miOrderID
        End With

        sdaCustomerAddress.Fill(dsCustomer)
        With dsCustomer
            .Tables(0).TableName = "CustomerAddress"
            .DataSetName = "CustomerOrderAddress"
        End With
        theCustomer.LoadXml(dsCustomer.GetXml)
        Return theCustomer
    End Function

    ''' <summary>
    ''' Runs the confirm procedure for miOrderID. Any exception, including a connection failure, is
    ''' caught and reported only as False, so callers cannot see the cause.
    ''' </summary>
    Public Function ConfirmOrder() As Boolean

        Dim theCommand As New SqlCommand
        Dim lRet As Boolean = True
        theCommand.Connection = connFabOps
        theCommand.CommandText = "sp_Orders_ConfirmOrder"
        theCommand.CommandType = CommandType.StoredProcedure

        theCommand.Parameters.Add("@OrderID", SqlDbType.Int)
        theCommand.Parameters("@OrderID").Value = miOrderID

        Try
            theCommand.ExecuteNonQuery()
        Catch pEx As System.Exception
            lRet = False
        End Try

        Return lRet

    End Function

    ''' <summary>
    ''' Inserts a proposal header from xmlOrder, then the line items from xmlOrderItems under the
    ''' new ID, and returns that ID. Header fields come from child elements of xmlOrder's last node,
    ''' normally its root element; if an element such as CustomerID or CostCalculator is missing,
    ''' Item returns Nothing and the read throws.
    ''' </summary>
    Public Function SubmitOrderProposalSP(ByVal xmlOrder As XmlDataDocument, ByVal xmlOrderItems As XmlDataDocument) As Integer

        Dim theCommand As New SqlCommand
        Dim theReturnValue As SqlParameter
        Dim theReturnedID As Integer
        Dim iItemsInserted As Integer

        theCommand.Connection = connFabOps
        theCommand.CommandText = "sp_Orders_InsertProposalHeader"
        theCommand.CommandType = CommandType.StoredProcedure

        theCommand.Parameters.Add("@TypeID", SqlDbType.NVarChar, 50)
        theCommand.Parameters.Add("@Description", SqlDbType.NVarChar, 255)
        theCommand.Parameters.Add("@CustomerID", SqlDbType.Int)
        theCommand.Parameters.Add("@ContactID", SqlDbType.Int)
        theCommand.Parameters.Add("@AddressID", SqlDbType.Int)
        theCommand.Parameters.Add("@Tax", SqlDbType.Float)
        theCommand.Parameters.Add("@DateDue", SqlDbType.DateTime)
        theCommand.Parameters.Add("@DateCreated", SqlDbType.DateTime)
        theCommand.Parameters.Add("@modStateID", SqlDbType.Int)
        theCommand.Parameters.Add("@UserID", SqlDbType.NVarChar, 50)
        theCommand.Parameters.Add("@CostCalculator", SqlDbType.NVarChar, 1)
        theReturnValue = theCommand.Parameters.Add("RETURN_VALUE", SqlDbType.Int)
        theReturnValue.Direction = ParameterDirection.ReturnValue

        theCommand.Parameters("@TypeID").Value = "P"
        ' Built from the raw inner XML: customer 12 and user abc give "Web Service Order -
        ' Customer: 12 User: abc Date: " followed by the DateCreated text, limited by the
        ' 255-character parameter.
        theCommand.Parameters("@Description").Value = "Web Service Order - Customer: " & xmlOrder.LastChild.Item("CustomerID").InnerXml & " User: " & xmlOrder.LastChild.Item("UserID").InnerXml & " Date: " & xmlOrder.LastChild.Item("DateCreated").InnerXml
        theCommand.Parameters("@CustomerID").Value = xmlOrder.LastChild.Item("CustomerID").InnerXml
        theCommand.Parameters("@ContactID").Value = xmlOrder.LastChild.Item("ContactID").InnerXml
        theCommand.Parameters("@AddressID").Value = xmlOrder.LastChild.Item("AddressID").InnerXml
        ' Tax and modStateID are fixed for every web order. DateDue is 30 days after the server's
        ' current date and DateCreated is that date alone; the DateCreated element from xmlOrder
        ' goes only into the description.
        theCommand.Parameters("@Tax").Value = "6"
        theCommand.Parameters("@DateDue").Value = Today.AddDays(30)
        theCommand.Parameters("@DateCreated").Value = Today
        theCommand.Parameters("@modStateID").Value = "9"
        theCommand.Parameters("@UserId").Value = xmlOrder.LastChild.Item("UserID").InnerXml
        theCommand.Parameters("@CostCalculator").Value = xmlOrder.LastChild.Item("CostCalculator").InnerXml

        Try
            theCommand.ExecuteNonQuery()
        Catch pEx As System.Exception
            ' Err.Raise re-raises the failure with the number, source and description from Err, so
            ' the header ID is never read and no items are inserted.
            Err.Raise(Err.Number, Err.Source, Err.Description)
        End Try
        ' The procedure's RETURN value is taken as the new order ID that the items are linked to.
        theReturnedID = CInt(theCommand.Parameters("RETURN_VALUE").Value)

        iItemsInserted = InsertOrderItems(xmlOrderItems, theReturnedID)

        Return theReturnedID


    End Function

     ''' <summary>
     ''' ReadXml infers tables from element names, so xmlOrderItems must hold OrderLineItem elements
     ''' with ID, Quantity and DateRequired children; with no OrderLineItem element the table lookup
     ''' returns Nothing and the loop throws. One command is reused with its parameter values
     ''' overwritten per row, and the row count is returned.
     ''' </summary>
     Private Function InsertOrderItems(ByVal xmlOrderItems As XmlDataDocument, ByVal iOrderID As Integer) As Integer
        Dim theCommand As New SqlCommand
        theCommand.Connection = connFabOps
        theCommand.CommandText = "sp_Orders_InsertProposedOrderItems"
        theCommand.CommandType = CommandType.StoredProcedure

        theCommand.Parameters.Add("@OrderID", SqlDbType.Int)
        theCommand.Parameters.Add("@ProductID", SqlDbType.Int)
        theCommand.Parameters.Add("@Quantity", SqlDbType.Int)
        theCommand.Parameters.Add("@DateRequired", SqlDbType.DateTime)
        theCommand.Parameters.Add("@modStateID", SqlDbType.Int)

        ' Initialize the NodeReader that will be essentially self cleaning for us
        Dim theXMLNodeReader As New XmlNodeReader(xmlOrderItems)
     ' And then the DataSet that will really help us operate on this stuff
        Dim dsOrderItems As New DataSet
        dsOrderItems.ReadXml(theXMLNodeReader)

        Dim iItemsInserted As Integer = dsOrderItems.Tables("OrderLineItem").Rows.Count

        Dim currentRow As DataRow
        For Each currentRow In dsOrderItems.Tables("OrderLineItem").Rows
            theCommand.Parameters("@OrderID").Value = iOrderID
            theCommand.Parameters("@ProductID").Value = currentRow.Item("ID")
            theCommand.Parameters("@Quantity").Value = currentRow.Item("Quantity")
            theCommand.Parameters("@DateRequired").Value = currentRow.Item("DateRequired")
            ' Every proposed item is stored with modStateID 4, while the header uses 9.
            theCommand.Parameters("@modStateID").Value = 4

            Try
                theCommand.ExecuteNonQuery()
            Catch ex As Exception
                ' A failing row is re-raised from Err and ends the loop; this method does not undo
                ' rows already inserted.
                Err.Raise(Err.Number, Err.Source, Err.Description)
            End Try
        Next
        Return iItemsInserted

    End Function

    ''' <summary>
    ''' Calls the procedure that builds jobs and tasks for the order, recorded under the user name
    ''' ws, and returns its RETURN value as the job ID; failures are re-raised through Err rather
    ''' than returned as a flag.
    ''' </summary>
    Public Function CreateTentativeJob(ByVal iOrderID As Integer) As Integer
        Dim theCommand As New SqlCommand
        Dim theReturnValue As SqlParameter
        Dim iJobID As Integer
        theCommand.Connection = connFabOps
        theCommand.CommandText = "sp_CreateJobsAndTasksFromOrder"
        theCommand.CommandType = CommandType.StoredProcedure

        theCommand.Parameters.Add("@OrderID", SqlDbType.Int)
        theCommand.Parameters.Add("@CurrentUser", SqlDbType.NVarChar, 20)
        theReturnValue = theCommand.Parameters.Add("RETURN_VALUE", SqlDbType.Int)
        theReturnValue.Direction = ParameterDirection.ReturnValue
        theCommand.Parameters("@OrderID").Value = iOrderID
        theCommand.Parameters("@CurrentUser").Value = "ws"
        Try
            theCommand.ExecuteNonQuery()
        Catch pEX As System.Exception
            Err.Raise(Err.Number, Err.Source, Err.Description)
        End Try
        iJobID = CInt(theCommand.Parameters("RETURN_VALUE").Value)
        Me.iJobID = iJobID
        Return iJobID

    End Function

    ''' <summary>
    ''' Takes the order ID and a job ID such as the one from CreateTentativeJob. Unlike
    ''' CreateTentativeJob, a failure here is reported as False instead of being raised.
    ''' </summary>
    Public Function MaterializeProposedOrder(ByVal iOrderID As Integer, ByVal iJobID As Integer) As Boolean

        Dim theCommand As New SqlCommand
        Dim theReturnValue As SqlParameter
        Dim lRet As Boolean = True
        Dim theReturnID As Integer
        theCommand.Connection = connFabOps
        theCommand.CommandText = "sp_MaterializeOrder "
        theCommand.CommandType = CommandType.StoredProcedure

        theCommand.Parameters.Add("@OrderID", SqlDbType.Int)
        theCommand.Parameters.Add("@CurrentUser", SqlDbType.NVarChar, 20)
        theCommand.Parameters.Add("@JobID", SqlDbType.Int)
        theReturnValue = theCommand.Parameters.Add("RETURN_VALUE", SqlDbType.Int)
        theReturnValue.Direction = ParameterDirection.ReturnValue
        theCommand.Parameters("@OrderID").Value = iOrderID
        theCommand.Parameters("@CurrentUser").Value = "ws"
        theCommand.Parameters("@JobID").Value = iJobID


        Try
            theCommand.ExecuteNonQuery()
        Catch pEx As System.Exception
            lRet = False
        End Try
        theReturnID = CInt(theCommand.Parameters("RETURN_VALUE").Value)
        Return lRet

    End Function


    ''' <summary>
    ''' Rebuilds dsOrderDetails from vw_Orders_OrderItems for miOrderID and replaces the earlier
    ''' DataSet, so a reference taken from OrderDetailsDS before a reload keeps the old rows.
    ''' </summary>
    Private Sub GetOrderDetails()

        sdaOrderItems = New SqlDataAdapter("Select * From vw_Orders_OrderItems where OrderID = @OrderID", connFabOps)

        sdaOrderItems.SelectCommand.Parameters.Add("@OrderID", SqlDbType.Int)
        sdaOrderItems.SelectCommand.Parameters("@OrderID").Value = miOrderID


        dsOrderDetails = New DataSet
        sdaOrderItems.Fill(dsOrderDetails)

        With dsOrderDetails
            .Tables(0).TableName = "OrderItems"

            .DataSetName = "OrderDetails"
            ' The namespace applies to the XML output, so consumers of OrderDetails must select
            ' OrderItems elements by this namespace.
            .Namespace = "http://orders.example/webservices/wsDorvoTor:OrderDetails"
        End With


    End Sub


    ''' <summary>
    ''' Recalculates costs from purchase order item costs when bFromPOData is True, or from material
    ''' costs otherwise, then reloads the item rows so the properties show the new values.
    ''' </summary>
    Public Function UpdateOrderDetails(ByVal bFromPOData As Boolean) As Boolean

        UpdateOrderDetails = UpdateOrderCostData(miOrderID, bFromPOData)
        GetOrderDetails()

    End Function

    Public Function UpdateOrderDetails(ByVal iOrderID As Integer, ByVal bFromPOData As Boolean) As Boolean

        UpdateOrderDetails = UpdateOrderCostData(iOrderID, bFromPOData)
        OrderID = iOrderID

    End Function

    ''' <summary>
    ''' Chooses one of two cost procedures by the flag; any failure is caught and returned as False.
    ''' </summary>
    Private Function UpdateOrderCostData(ByVal iOrderID As Integer, ByVal bFromPOData As Boolean) As Boolean
        Dim theCommand As New SqlCommand
        Dim lRet As Boolean = True

        theCommand.Connection = connFabOps
        If (bFromPOData = True) Then
            theCommand.CommandText = "sp_Orders_UpdateOrderCost_POItemCost"
        Else
            theCommand.CommandText = "sp_Orders_UpdateOrderCost_MaterialCost"
        End If

        theCommand.CommandType = CommandType.StoredProcedure

        theCommand.Parameters.Add("@OrderID", SqlDbType.Int)
        theCommand.Parameters("@OrderID").Value = iOrderID


        Try
            theCommand.ExecuteNonQuery()
        Catch pEx As System.Exception
            lRet = False
        End Try
        Return lRet
    End Function

    Public Sub New()
        InitDB()
    End Sub

    ''' <summary>
    ''' InitDB runs first, because assigning OrderID runs the item query immediately.
    ''' </summary>
    Public Sub New(ByVal iOrderID As Integer)
        InitDB()
        OrderID = iOrderID
    End Sub


End Class
