' Serves three sorted, de-duplicated lookup lists as XML, each through a read-only property that
' hands off to a private query function. Each function fills a DataSet from a view over the
' inherited connFabOps connection, closes that connection, names the DataSet and loads its XML
' into a new XmlDocument. Every property read therefore runs a fresh query.
Imports System.Data.SqlClient
Imports System.Data
Imports System.Xml
Imports fabDataAccess

Public Class DataLists
  Inherits DataAccess

  ' ** Get the Expense Types
  Public ReadOnly Property ExpenseTypes() As XmlDocument
    Get

      Return Me.GetExpenseTypes

    End Get
  End Property

  ' ** Get the Expense Reporting Jobs
  Public ReadOnly Property ExpenseReportingJobs() As XmlDocument
    Get

      Return Me.GetExpenseReportingJobs

    End Get
  End Property

    ' ** Get the Expense Reporting Tasks
  Public ReadOnly Property ExpenseReportingTasks() As XmlDocument
    Get

      Return Me.GetExpenseReportingTasks

    End Get
  End Property

  Private Function GetExpenseTypes() As XmlDocument
    Dim da As New SqlDataAdapter("Select distinct(ExpenseTypeDescription)" & _
     " as ETD from vw_ExpenseTypesForExpenses" & _
     " order by ETD", connFabOps)
    Dim ds As New DataSet()
    Dim xmlDocument As New XmlDocument()

    ' The table name becomes each row element and DataSetName becomes the root, giving for example
    ' <ExpenseTypes><ExpenseTypeDetails><ETD>value</ETD></ExpenseTypeDetails>...</ExpenseTypes>.
    da.Fill(ds, "ExpenseTypeDetails")
    connFabOps.Close()
    ds.DataSetName = "ExpenseTypes"
    xmlDocument.LoadXml(ds.GetXml())

    Return xmlDocument
  End Function

  Private Function GetExpenseReportingJobs() As XmlDocument
    Dim da As New SqlDataAdapter("Select distinct(Job)" & _
     " as J from vw_ExpenseReporting_Jobs" & _
     " order by J", connFabOps)
    Dim ds As New DataSet()
    Dim xmlDocument As New XmlDocument()

    da.Fill(ds, "ExpenseReportingJobDetails")
    connFabOps.Close()
    ds.DataSetName = "ExpenseReportingJobs"
    xmlDocument.LoadXml(ds.GetXml())

    Return xmlDocument
  End Function

  Private Function GetExpenseReportingTasks() As XmlDocument
    ' Each value is the task text with its job number appended, so TaskDetails 'Setup' with JobID
    ' 12 becomes 'Setup (Job - 12)'. Distinct then drops only rows that are identical after this
    ' joining.
    Dim da As New SqlDataAdapter("Select distinct(TaskDetails + ' (Job - ' + CAST(JobID AS varchar) + ')')" & _
     " as T from vw_ExpenseReporting_Tasks" & _
     " order by T", connFabOps)
    Dim ds As New DataSet()
    Dim xmlDocument As New XmlDocument()

    da.Fill(ds, "ExpenseReportingTaskDetails")
    connFabOps.Close()
    ds.DataSetName = "ExpenseReportingTasks"
    xmlDocument.LoadXml(ds.GetXml())

    Return xmlDocument
  End Function

  ' Initialize private vars when the class gets initialized
  Public Sub New()
    ' Every query function uses the inherited connFabOps, which InitDB sets up here.
    Me.InitDB()
  End Sub

End Class
