Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace melviTo
''' <summary>
''' A SOAP client for the supplier's ordering service. It uses document-literal wrapped messages.
''' Each operation comes as a blocking call plus a Begin/End pair that runs the same request
''' asynchronously.
''' </summary>
<System.Web.Services.WebServiceBindingAttribute(Name:="ProcessMaterialOrderSoap",  _
  [Namespace]:="http://www.Fenvilor.com/Supplier/Allemex"),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Diagnostics.DebuggerStepThroughAttribute()>  _
Public Class ProcessMaterialOrder
    Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
    
    ''' <summary>
    ''' Takes the service address from the application setting with this key. When the key is
    ''' missing, it falls back to a fixed address on the local host.
    ''' </summary>
    Public Sub New()
        MyBase.New
        ' ConfigurationSettings.AppSettings returns Nothing for an absent key, and that is the
        ' case the If below tests.
        Dim urlSetting As String = System.Configuration.ConfigurationSettings.AppSettings("dorvoTor.melviTo.ProcessMaterialOrder")
        If (Not (urlSetting) Is Nothing) Then
            Me.Url = (urlSetting & "")
        Else
            Me.Url = "http://localhost/Fenvilor/melviTo/wsAllemexInc/wsMaterialOrdering/wsMater"& _ 
                "ialOrdering.asmx"
        End If
    End Sub
    
    ''' <summary>
    ''' Invoke serializes the three strings as child elements of one wrapped request element. The
    ''' first item of the response array is the service's return value. A SOAP fault from the
    ''' service surfaces here as a SoapException.
    ''' </summary>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.Fenvilor.com/Supplier/Allemex/ProposeMaterialOrder", RequestNamespace:="http://www.Fenvilor.com/Supplier/Allemex", ResponseNamespace:="http://www.Fenvilor.com/Supplier/Allemex", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function ProposeMaterialOrder(ByVal strCustomerID As String, ByVal strCustPONumber As String, ByVal strDetailXML As String) As String
        Dim results() As Object = Me.Invoke("ProposeMaterialOrder", New Object() {strCustomerID, strCustPONumber, strDetailXML})
        Return CType(results(0),String)
    End Function
    
    ''' <summary>
    ''' Starts the request and returns at once. The callback fires when the response arrives, and
    ''' EndProposeMaterialOrder must then be called with the same IAsyncResult to get the result or
    ''' any exception.
    ''' </summary>
    Public Function BeginProposeMaterialOrder(ByVal strCustomerID As String, ByVal strCustPONumber As String, ByVal strDetailXML As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("ProposeMaterialOrder", New Object() {strCustomerID, strCustPONumber, strDetailXML}, callback, asyncState)
    End Function
    
    ''' <summary>
    ''' Blocks until the matching Begin call's request completes. Any fault or transport error
    ''' raised by that request is thrown here.
    ''' </summary>
    Public Function EndProposeMaterialOrder(ByVal asyncResult As System.IAsyncResult) As String
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),String)
    End Function
    
    ''' <summary>
    ''' Returns the response body as an XmlNode, not a string. The empty array created with New
    ''' Object(-1) {} sends a request that carries no parameters.
    ''' </summary>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.Fenvilor.com/Supplier/Allemex/MaterialsListXML", RequestNamespace:="http://www.Fenvilor.com/Supplier/Allemex", ResponseNamespace:="http://www.Fenvilor.com/Supplier/Allemex", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function MaterialsListXML() As System.Xml.XmlNode
        Dim results() As Object = Me.Invoke("MaterialsListXML", New Object(-1) {})
        Return CType(results(0),System.Xml.XmlNode)
    End Function
    
    Public Function BeginMaterialsListXML(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("MaterialsListXML", New Object(-1) {}, callback, asyncState)
    End Function
    
    ''' <summary>
    ''' The cast to XmlNode expects the first result item to be a deserialized XML node.
    ''' </summary>
    Public Function EndMaterialsListXML(ByVal asyncResult As System.IAsyncResult) As System.Xml.XmlNode
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),System.Xml.XmlNode)
    End Function
    
    ''' <summary>
    ''' Same empty request as MaterialsListXML, but the result is deserialized as a string.
    ''' </summary>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.Fenvilor.com/Supplier/Allemex/MaterialsList", RequestNamespace:="http://www.Fenvilor.com/Supplier/Allemex", ResponseNamespace:="http://www.Fenvilor.com/Supplier/Allemex", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function MaterialsList() As String
        Dim results() As Object = Me.Invoke("MaterialsList", New Object(-1) {})
        Return CType(results(0),String)
    End Function
    
    Public Function BeginMaterialsList(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("MaterialsList", New Object(-1) {}, callback, asyncState)
    End Function
    
    Public Function EndMaterialsList(ByVal asyncResult As System.IAsyncResult) As String
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),String)
    End Function
    
    ''' <summary>
    ''' Sends only the customer ID and purchase order number. No detail XML accompanies the
    ''' confirmation.
    ''' </summary>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.Fenvilor.com/Supplier/Allemex/ConfirmOrder", RequestNamespace:="http://www.Fenvilor.com/Supplier/Allemex", ResponseNamespace:="http://www.Fenvilor.com/Supplier/Allemex", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function ConfirmOrder(ByVal strCustomerID As String, ByVal strCustPONumber As String) As String
        Dim results() As Object = Me.Invoke("ConfirmOrder", New Object() {strCustomerID, strCustPONumber})
        Return CType(results(0),String)
    End Function
    
    ''' <summary>
    ''' Same asynchronous pattern as the other Begin methods. The result is available only from
    ''' EndConfirmOrder.
    ''' </summary>
    Public Function BeginConfirmOrder(ByVal strCustomerID As String, ByVal strCustPONumber As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("ConfirmOrder", New Object() {strCustomerID, strCustPONumber}, callback, asyncState)
    End Function
    
    Public Function EndConfirmOrder(ByVal asyncResult As System.IAsyncResult) As String
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),String)
    End Function
    
    ''' <summary>
    ''' Takes the same three arguments as ProposeMaterialOrder and sends them in the same wrapped
    ''' shape, under the UpdateMaterialOrder operation.
    ''' </summary>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.Fenvilor.com/Supplier/Allemex/UpdateMaterialOrder", RequestNamespace:="http://www.Fenvilor.com/Supplier/Allemex", ResponseNamespace:="http://www.Fenvilor.com/Supplier/Allemex", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function UpdateMaterialOrder(ByVal strCustomerID As String, ByVal strCustPONumber As String, ByVal strDetailXML As String) As String
        Dim results() As Object = Me.Invoke("UpdateMaterialOrder", New Object() {strCustomerID, strCustPONumber, strDetailXML})
        Return CType(results(0),String)
    End Function
    
    Public Function BeginUpdateMaterialOrder(ByVal strCustomerID As String, ByVal strCustPONumber As String, ByVal strDetailXML As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("UpdateMaterialOrder", New Object() {strCustomerID, strCustPONumber, strDetailXML}, callback, asyncState)
    End Function
    
    ''' <summary>
    ''' Returns the service's string reply for the update started by BeginUpdateMaterialOrder.
    ''' </summary>
    Public Function EndUpdateMaterialOrder(ByVal asyncResult As System.IAsyncResult) As String
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),String)
    End Function
End Class
End Namespace
