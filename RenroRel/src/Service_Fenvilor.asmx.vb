Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel

<WebService(Namespace:="http://docshelf.example/")> _
Public Class RenroRel_Fenvilor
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

    <WebMethod()> _
    Public Function GetTemplateList(ByVal strUserID As String, ByVal strPassword As String, ByVal strTemplateType As String) As System.Xml.XmlDocument
        Dim xmllist As New TemplateListProvider
        Dim XMLPermDOC As System.Xml.XmlDocument
        XMLPermDOC = xmllist.GetTemplateList(strTemplateType)
        Return XMLPermDOC
    End Function


    <WebMethod()> _
    Public Function GetAllTemplatesForUser(ByVal strUserID As String, ByVal strPassword As String) As System.Xml.XmlDocument
        Dim xmllist As New TemplateListProvider
        Dim XMLPermDOC As System.Xml.XmlDocument
        XMLPermDOC = xmllist.GetTemplateList("All")
        Return XMLPermDOC
    End Function


End Class
