Option Explicit On 

Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml
Imports Microsoft.VisualBasic

<WebService(Namespace:="http://fenvilor.com/webservices/wsDorvoTor")> _
Public Class wsDorvoTor
    Inherits System.Web.Services.WebService

#Region " Web Services Designer Generated Code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Web Services Designer.
        InitializeComponent()

        'Add your own initialization code after the InitializeComponent() call

    End Sub

    'Required by the Web Services Designer
    Private components As System.ComponentModel.Container

    'NOTE: The following procedure is required by the Web Services Designer
    'It can be modified using the Web Services Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        'CODEGEN: This procedure is required by the Web Services Designer
        'Do not modify it using the code editor.
    End Sub

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        'CODEGEN: This procedure is required by the Web Services Designer
        'Do not modify it using the code editor.
    End Sub

#End Region

    <WebMethod()> Public Function ConfirmOrder(ByVal iOrderID As Integer, ByVal strUserName As String) As String
        Dim objOrder As New dorvoTor.Order(iOrderID)
        If objOrder.ConfirmOrder() Then
            Return True
        Else
            Return False
        End If

    End Function

    <WebMethod()> Public Function OrderFurniture(ByVal strOrderHeaderXML As String, ByVal strOrderDetailXML As String) As String
        'Parse both orderheader and orderdetail XML into Orders / OrderItems tables
        Dim iOrderID As Integer
        Dim iRowsAffected As Integer
        Dim objOrder As dorvoTor.Order
        Dim objPOs As PurchaseOrders
        Dim strProposedPONumber As String
        Dim strActualPONumber As String

        Dim strOrderNumber As String = Format(Date.Now, "ddmmyyhhmmss")

        'Extract Order header information
        Dim xddOrderInfo As New XmlDataDocument
        xddOrderInfo.XmlResolver = Nothing
        xddOrderInfo.LoadXml(strOrderHeaderXML)

        'Order detail needs to generate an Item entry for each ItemID it parses.
        Dim xddOrderDetail As New XmlDataDocument
        xddOrderDetail.XmlResolver = Nothing
        xddOrderDetail.LoadXml(strOrderDetailXML)

        objOrder = New dorvoTor.Order
        iOrderID = objOrder.SubmitOrderProposalSP(xddOrderInfo, xddOrderDetail)
        objOrder.MaterializeProposedOrder(iOrderID, objOrder.CreateTentativeJob(iOrderID))

        objPOs = New PurchaseOrders(iOrderID)
        iRowsAffected = objPOs.SubmitPurchaseOrders(True, iOrderID)
        Return CStr(iOrderID)

    End Function

    <WebMethod()> Public Function UpdatedOrderItems(ByVal iOrderID As Integer, ByVal bUsePOData As Boolean) As String
        Dim objOrder As New dorvoTor.Order
        If bUsePOData Then
            objOrder.PurchaseOrders(iOrderID).UpdatePurchaseOrders()
        End If
        objOrder.UpdateOrderDetails(iOrderID, bUsePOData)
        objOrder.OrderID = iOrderID
        Return objOrder.OrderDetails.OuterXml
    End Function

    <WebMethod()> Public Function UpdatedOrderItemsXdd(ByVal iOrderID As Integer) As XmlDocument
        Dim objOrder As New dorvoTor.Order(iOrderID)
        Dim xddResult As New XmlDocument
        xddResult.PreserveWhitespace = True
        xddResult.LoadXml(objOrder.OrderDetails.InnerXml)
        Return xddResult
    End Function

    <WebMethod()> Public Function UpdatedOrderItemsDS(ByVal iOrderID As Integer) As DataSet
        Dim objOrder As New dorvoTor.Order(iOrderID)
        Dim dsX As DataSet
        dsX = objOrder.OrderDetailsDS
        objOrder = Nothing
        Return dsX
    End Function

    <WebMethod()> Public Function ProductCatalogXML() As XmlDocument
        'Retrieve xml document for all products in inventory
        'Load into XML Data Document.
        Dim objProducts As New dorvoTor.Products
        Dim xddStock As New XmlDataDocument
        Dim xddResult As New XmlDocument
        xddStock.PreserveWhitespace = True
        xddResult.PreserveWhitespace = True
        xddStock.LoadXml(objProducts.ProductList.GetXml)
        xddResult.LoadXml(xddStock.InnerXml)
        Return xddResult
    End Function

    <WebMethod()> Public Function ProductCatalog() As String
        'Retrieve xml document for all products in inventory
        'Load into XML Data Document.
        Dim objProducts As New dorvoTor.Products
        Dim xddStock As New XmlDataDocument
        xddStock.PreserveWhitespace = True
        xddStock.LoadXml(objProducts.ProductList.GetXml)
        Return xddStock.InnerXml
    End Function

    <WebMethod()> Public Function CustomerAddress(ByVal iCustomerID As Integer, ByVal bPrimaryOnly As Boolean) As String
        Dim objCustomer As New dorvoTor.Customer(iCustomerID)
        Dim strResult As String
        If bPrimaryOnly Then
        Else
            strResult = objCustomer.CustomerAddresses.InnerXml
        End If
        Return strResult
    End Function

    <WebMethod()> Public Function CustomerAddressForOrder(ByVal iOrderID As Integer) As String
        Dim objOrder As New dorvoTor.Order(iOrderID)
        Return objOrder.CustomerAddress.InnerXml
    End Function

    <WebMethod()> Public Function CustomerAddressForOrderXML(ByVal iOrderID As Integer) As XmlDocument
        Dim objOrder As New dorvoTor.Order(iOrderID)
        Return objOrder.CustomerAddress
    End Function

    <WebMethod()> Public Function JobDetails(ByVal iOrderID As Integer) As String
        Dim objJob As New Job(iOrderID)
        Return objJob.JobDetails.OuterXml
    End Function

    <WebMethod()> Public Function JobDetailsXML(ByVal iOrderID As Integer) As DataSet
        Dim objJob As New Job(iOrderID)
        Return objJob.JobDetailsDataset
    End Function

    <WebMethod()> Public Function JobDetailsXdd(ByVal iOrderID As Integer) As XmlDocument
        Dim objJob As New Job(iOrderID)
        Dim xmlResult As New XmlDocument
        xmlResult.LoadXml(objJob.JobDetails.InnerXml)
        Return xmlResult
    End Function

    <WebMethod()> Public Function ExcelHeaderXSLT() As String
        Dim objOrders As New dorvoTor.Order
        Return objOrders.XSLTExcelHeaderTransform
    End Function

    <WebMethod()> Public Function ExcelDetailXSLT() As String
        Dim objOrders As New dorvoTor.Order
        Return objOrders.XSLTExcelDetailTransform
    End Function

    <WebMethod()> Public Function PurchaseOrderMailmergeDetails(ByVal iOrderID As Integer) As XmlDocument
        Dim objPOs As New PurchaseOrders(iOrderID)
        Return objPOs.GetAssociatedPurchaseOrderItemsForMailmerge()
    End Function

    <WebMethod()> Public Function PurchaseOrderMailmergeHeader(ByVal iOrderID As Integer) As XmlDocument
        Dim objPOs As New PurchaseOrders(iOrderID)
        Return objPOs.GetAssociatedPurchaseOrdersForMailmerge()
    End Function

    <WebMethod()> Public Function PurchaseOrderMailmergeDetailsAsString(ByVal iOrderID As Integer) As String
        Dim objPOs As New PurchaseOrders(iOrderID)
        Dim xddTemp As XmlDocument
        xddTemp = objPOs.GetAssociatedPurchaseOrderItemsForMailmerge()
        Return xddTemp.OuterXml
    End Function

    <WebMethod()> Public Function PurchaseOrderMailmergeHeaderAsString(ByVal iOrderID As Integer) As String
        Dim objPOs As New PurchaseOrders(iOrderID)
        Dim xddTemp As XmlDocument
        xddTemp = objPOs.GetAssociatedPurchaseOrdersForMailmerge()
        Return xddTemp.OuterXml
    End Function

End Class
