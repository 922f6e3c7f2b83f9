Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.Services
Imports System.Xml
Imports System.Xml.Serialization
Imports fabDataAccess
Imports System.web.Mail

''' <summary>
''' Loads the jobs for one order and their tasks into a single DataSet linked by JobID. The only
''' constructor sets the order, so the details are loaded before any property is read.
''' </summary>
Public Class Job
     Inherits DataAccess

    Private iOrderID As Integer
    Private sdaJobs As SqlDataAdapter
    Private sdaTasks As SqlDataAdapter
    Private dsJobDetails As DataSet


    ''' <summary>
    ''' Each assignment reruns both queries and replaces dsJobDetails.
    ''' </summary>
    Public Property OrderID() As Integer
        Set(ByVal Value As Integer)
            iOrderID = Value
            GetJobDetails()
        End Set
        Get
            Return iOrderID
        End Get
    End Property

    Public ReadOnly Property JobDetails() As XmlDataDocument
        Get
            Dim xmlJobDetails As New XmlDataDocument
            ' Returns a new document parsed from the DataSet's XML, so it does not follow later
            ' changes to dsJobDetails.
            xmlJobDetails.LoadXml(dsJobDetails.GetXML())
            Return xmlJobDetails
        End Get
    End Property

    Public ReadOnly Property JobDetailsDataset() As DataSet
        Get
            Return dsJobDetails
        End Get
    End Property

    Private Sub GetJobDetails()

        sdaJobs = New SqlDataAdapter("Select * from Jobs where OrderID = @OrderID", connFabOps)

        ' Task columns get a Task prefix, and the subquery limits tasks to jobs of the same order,
        ' so every task's JobID matches a row in Jobs.
        sdaTasks = New SqlDataAdapter("Select TaskID, TypeID AS TaskType, Name AS TaskName," & _
                                    " Description AS TaskDescription, PercentComplete AS TaskPercentComplete, " & _
                                    "DueDate AS TaskDueDate, Hours AS TaskHours, JobID From Tasks where JobID in (select JobID from Jobs where OrderID = @OrderID)", connFabOps)


        sdaJobs.SelectCommand.Parameters.Add("@OrderID", SqlDbType.Int)
        sdaTasks.SelectCommand.Parameters.Add("@OrderID", SqlDbType.Int)
        sdaJobs.SelectCommand.Parameters("@OrderID").Value = iOrderID
        sdaTasks.SelectCommand.Parameters("@OrderID").Value = iOrderID

        dsJobDetails = New DataSet

        sdaJobs.Fill(dsJobDetails)
        ' Each Fill adds a table named Table. Renaming it before the next Fill is required,
        ' because otherwise the task rows would be loaded into that same table.
        dsJobDetails.Tables(0).TableName = "Jobs"
        sdaTasks.Fill(dsJobDetails)
        dsJobDetails.Tables(1).TableName = "Tasks"


        Dim primaryKeyColumn As DataColumn
        Dim foreignKeyColumn As DataColumn
        primaryKeyColumn = dsJobDetails.Tables("Jobs").Columns("JobID")
        foreignKeyColumn = dsJobDetails.Tables("Tasks").Columns("JobID")
        ' By default the relation also adds a unique constraint on Jobs.JobID and a foreign key on
        ' Tasks.JobID. It is not nested, so in the JobDetails XML the Tasks elements follow the
        ' Jobs elements instead of sitting inside them.
        Dim jobTradesRelation As New DataRelation("JobTasks", primaryKeyColumn, foreignKeyColumn)
        dsJobDetails.Relations.Add(jobTradesRelation)

        With dsJobDetails
            .DataSetName = "JobDetails"
            .Namespace = "http://orders.example/webservices/wsDorvoTor:JobDetails"
        End With

    End Sub

    Public Sub New(ByVal iOrderID As Integer)
        InitDB()
        Me.OrderID = iOrderID
    End Sub


End Class
