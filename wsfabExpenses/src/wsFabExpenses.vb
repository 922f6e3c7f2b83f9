Imports System.Xml
Imports System.Web.Services

' Namespace should be http://www.yourCompany.com/ExpenseEntry/ for Production
<WebService(Namespace:="http://www.fenvilor.com/ExpenseEntry/")> _
Public Class wsFabExpenses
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
    components = New System.ComponentModel.Container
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
  Public Function SubmitExpenseReport(ByVal strExpenseReportXML As String) As Integer
    'XML Filename not yet created by create our own unique id
    Dim strFilename As String = Format(Date.Now(), "ddmmyyhhmmss")

    Dim xmlExpenseReportXMLDocument As New XmlDataDocument()

    xmlExpenseReportXMLDocument.XmlResolver = Nothing
    xmlExpenseReportXMLDocument.LoadXml(strExpenseReportXML)

    Dim nodeReader As New XmlNodeReader(xmlExpenseReportXMLDocument)

    Dim dsExpenseReport As New DataSet
    dsExpenseReport.ReadXml(nodeReader, XmlReadMode.InferSchema)
    nodeReader.Close()

    Dim objExpenses As New Expenses()

    Return objExpenses.SubmitExpenseReportDS(dsExpenseReport)

  End Function

  <WebMethod()> _
  Public Function ExpenseTypes() As XmlDocument
    Dim objDataList As New DataLists()
    Return objDataList.ExpenseTypes
  End Function

  <WebMethod()> _
  Public Function ExpenseReportingJobs() As XmlDocument
    Dim objDataList As New DataLists()
    Return objDataList.ExpenseReportingJobs
  End Function

  <WebMethod()> _
  Public Function ExpenseReportingTasks() As XmlDocument
    Dim objDataList As New DataLists()
    Return objDataList.ExpenseReportingTasks
  End Function

End Class

Public Class [Global]
  Inherits System.Web.HttpApplication

#Region " Component Designer Generated Code "

  Public Sub New()
    MyBase.New()

    'This call is required by the Component Designer.
    InitializeComponent()

    'Add any initialization after the InitializeComponent() call

  End Sub

  'Required by the Component Designer
  Private components As System.ComponentModel.IContainer

  'NOTE: The following procedure is required by the Component Designer
  'It can be modified using the Component Designer.  
  'Do not modify it using the code editor.
  <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    components = New System.ComponentModel.Container
  End Sub

#End Region

  Sub Application_Start(ByVal sender As Object, ByVal e As EventArgs)
    ' Fires when the application is started
  End Sub

  Sub Session_Start(ByVal sender As Object, ByVal e As EventArgs)
    ' Fires when the session is started
  End Sub

  Sub Application_BeginRequest(ByVal sender As Object, ByVal e As EventArgs)
    ' Fires at the beginning of each request
  End Sub

  Sub Application_AuthenticateRequest(ByVal sender As Object, ByVal e As EventArgs)
    ' Fires upon attempting to authenticate the use
  End Sub

  Sub Application_Error(ByVal sender As Object, ByVal e As EventArgs)
    ' Fires when an error occurs
  End Sub

  Sub Session_End(ByVal sender As Object, ByVal e As EventArgs)
    ' Fires when the session ends
  End Sub

  Sub Application_End(ByVal sender As Object, ByVal e As EventArgs)
    ' Fires when the application ends
  End Sub

End Class
