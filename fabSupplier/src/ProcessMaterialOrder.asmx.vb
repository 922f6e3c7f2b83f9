Imports System.Web.Services
Imports System.Data.SqlClient
Imports System.Xml
Imports System.Xml.XPath
Imports System.Xml.Serialization


<WebService(Namespace:="http://www.Fenvilor.com/Supplier/Allemex")> _
Public Class ProcessMaterialOrder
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
        components = New System.ComponentModel.Container
    End Sub

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        'CODEGEN: This procedure is required by the Web Services Designer
        'Do not modify it using the code editor.
    End Sub

#End Region

    <WebMethod()> Public Function ProposeMaterialOrder(ByVal strCustomerID As String, ByVal strCustPONumber As String, ByVal strDetailXML As String) As String
        Dim strDate As String = Format(Date.Now, "ddmmyyhhmmss")
        Dim strMaterialOrderResponse As String

        'creates an XML Document to load the data from the XML string that is passed in and to be used with the data object to pass to the proposal logic.
        Dim dsMaterialOrder As XmlDataDocument = New XmlDataDocument
        dsMaterialOrder.XmlResolver = Nothing
        dsMaterialOrder.LoadXml(strDetailXML)

        Dim sysMaterialOrder As MaterialOrder = New MaterialOrder
        strMaterialOrderResponse = sysMaterialOrder.ProposeMaterialOrder(strCustomerID, strCustPONumber, dsMaterialOrder)

        Return strMaterialOrderResponse

    End Function

    <WebMethod()> Public Function MaterialsListXML() As XmlDocument

        Dim objMaterials As Materials = New Materials
        Dim xmlMaterialOrder As XmlDataDocument = New XmlDataDocument
        Dim doc As XmlDocument = New XmlDocument
        xmlMaterialOrder.LoadXml(objMaterials.MaterialsList.GetXml)

        doc.LoadXml(xmlMaterialOrder.InnerXml)

        Return doc

    End Function

    <WebMethod()> Public Function MaterialsList() As String

        Dim objMaterials As Materials = New Materials

        Return objMaterials.MaterialsList.GetXml

    End Function

    <WebMethod()> Public Function ConfirmOrder(ByVal strCustomerID As String, ByVal strCustPONumber As String) As String

        Dim sysMaterialOrder As MaterialOrder = New MaterialOrder
        Dim xmlMaterialOrder As XmlDataDocument

        xmlMaterialOrder = sysMaterialOrder.ConfirmOrder(strCustomerID, strCustPONumber)

        Return xmlMaterialOrder.InnerXml

    End Function

    <WebMethod()> Public Function UpdateMaterialOrder(ByVal strCustomerID As String, ByVal strCustPONumber As String, ByVal strDetailXML As String) As String
        Dim sysMaterialOrder As MaterialOrder
        Dim xmlMaterialOrderResponse As XmlDataDocument

        Dim dsMaterialOrder As XmlDataDocument = New XmlDataDocument
        dsMaterialOrder.XmlResolver = Nothing
        dsMaterialOrder.LoadXml(strDetailXML)

        sysMaterialOrder = New MaterialOrder
        Dim strMaterialOrderResponseString As String = sysMaterialOrder.UpdateMaterialOrder(strCustomerID, strCustPONumber, dsMaterialOrder)


        Return strMaterialOrderResponseString

    End Function

End Class
