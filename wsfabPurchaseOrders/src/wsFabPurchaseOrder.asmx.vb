Imports System.Web.Services
Imports System.Xml

<WebService(Namespace:="http://www.fenvilor.com/wsFabPurchaseOrders")> _
Public Class wsFabPurchaseOrder
    Inherits System.Web.Services.WebService

#Region " Web Services Designer Generated Code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Web Services Designer.
        InitializeComponent()

        'Add your own initialization code after the InitializeComponent() call

    End Sub

    'Required by the Web Services Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Web Services Designer
    'It can be modified using the Web Services Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        'CODEGEN: This procedure is required by the Web Services Designer
        'Do not modify it using the code editor.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#End Region

    <WebMethod()> Public Function SubmitPurchaseOrder(ByVal strPO As String) As String
        Dim fab As PurchaseOrder
        Dim strFormatTimeStamp As String
        strFormatTimeStamp = Format(DateTime.Now, "ddmmyyhhmmss")

        Dim xmldoc As New XmlDataDocument
        xmldoc.XmlResolver = Nothing
        xmldoc.LoadXml(strPO)

        Dim xmlHeaderdoc As New XmlDataDocument
        xmlHeaderdoc.LoadXml(xmldoc.DocumentElement.SelectNodes("PurchaseOrderImportHeader").Item(0).OuterXml)

        Dim xmlItemdoc As New XmlDataDocument
        xmlItemdoc.LoadXml(xmldoc.DocumentElement.SelectNodes("PurchaseOrderImportDetail").Item(0).OuterXml)
        'update DB with information
        fab = New PurchaseOrder
        Return fab.SubmitPO(xmlHeaderdoc, xmlItemdoc)
    End Function
End Class
