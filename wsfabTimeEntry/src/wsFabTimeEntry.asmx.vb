' A web method takes a time report as an XML string, loads it into a DataSet and passes it to
' Time, which calls a stored procedure once for each row of the DataSet's third table. It then
' returns a summary of the IDs the procedure reported. Time's constructor runs InitDB, so a new
' Time is ready before InsertTimeItems uses the inherited connFabOps, which is closed once after
' the last row.
Imports System.Web.Services
Imports System.Xml

<WebService(Namespace:="http://www.fenvilor.com/TimeEntry/")> _
Public Class wsFabTimeEntry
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

    <WebMethod()> _
    Public Function SubmitTimeReport(ByVal strTimeReportXML As String) As String
        Dim strFileName As String = Format(Date.Now, "ddmmyyhhmmss")

        '''Create the Dataset from incoming xml'''
        Dim xdd As XmlDataDocument = New XmlDataDocument()
        ' With no resolver, external DTDs or entities referenced by the incoming XML are not
        ' fetched while loading.
        xdd.XmlResolver = Nothing
        xdd.LoadXml(strTimeReportXML)
        Dim xnr As XmlNodeReader = New XmlNodeReader(xdd)
        Dim dsTimeReport As New DataSet()
        ' ReadXml infers tables from the element structure, so the XML's shape decides which table
        ' ends up at index 2.
        dsTimeReport.ReadXml(xnr)
        xnr.Close()

        Dim clsTime As New Time

        Return clsTime.InsertTimeItems(dsTimeReport)


    End Function
    
End Class

Public Class Time
    Inherits fabDataAccess.DataAccess

    Public Function InsertTimeItems(ByVal dsExpenseReport As DataSet) As String
        ' The time entries must be the third inferred table; fewer tables throw here, and an empty
        ' one skips the loop and returns "0 Items Added with the following IDs ()".
        Dim intTimeCount As Integer = dsExpenseReport.Tables(2).Rows.Count

        Dim x As Integer

        Dim strTimeItemIDs As String

        For x = 0 To intTimeCount - 1

            ' Columns are read by position, so the XML must supply the fields in this order.
            Dim strEmployeeID As String = dsExpenseReport.Tables(2).Rows(x).ItemArray(0)
            Dim strTaskID As String = dsExpenseReport.Tables(2).Rows(x).ItemArray(1)
            Dim strReportingUnitID As String = dsExpenseReport.Tables(2).Rows(x).ItemArray(2)
            Dim strNotes As String = dsExpenseReport.Tables(2).Rows(x).ItemArray(3)
            Dim strStartTime As String = dsExpenseReport.Tables(2).Rows(x).ItemArray(4)
            Dim strEndTime As String = dsExpenseReport.Tables(2).Rows(x).ItemArray(5)
            Dim strFileName As String = dsExpenseReport.Tables(2).Rows(x).ItemArray(6)

            ' For example, employee E1, unit R2 and start 08:00 give
            ' "WebServiceTimeEntry.E1.<today's short date> (R2.08:00)".
            Dim strNewFileName As String = "WebServiceTimeEntry." & strEmployeeID & "." & Today.ToShortDateString & " (" & strReportingUnitID & "." & strStartTime & ")"

            '''''''''''''''''Insert Time Entry'''''''''''''''''''''
            Dim cmdExpenseInsert As New SqlClient.SqlCommand
            Dim intTimeID As Integer

            With cmdExpenseInsert
                .Connection = connFabOps
                .CommandText = "sp_TERS_Insert_UserTaskTime"
                .CommandType = CommandType.StoredProcedure

                ' Add Parameters
                .Parameters.Add("@TaskID", SqlDbType.Int)
                .Parameters.Add("@UserID", SqlDbType.NVarChar, 20)
                .Parameters.Add("@StartTime", SqlDbType.DateTime)
                .Parameters.Add("@EndTime", SqlDbType.DateTime)
                .Parameters.Add("@Notes", SqlDbType.NVarChar, 1000)
                .Parameters.Add("@FileName", SqlDbType.NVarChar, 50)
                .Parameters.Add("@ApprovedBy", SqlDbType.NVarChar, 20)
                .Parameters.Add("@DateApproved", SqlDbType.DateTime)

                Dim parm As SqlClient.SqlParameter
                ' The procedure's return value is read after execution as the new entry's ID.
                parm = .Parameters.Add("RETURN_VALUE", SqlDbType.Int)
                parm.Direction = ParameterDirection.ReturnValue

                ' The string values are converted to the declared Int and DateTime types when the
                ' command runs, so text that cannot convert makes ExecuteNonQuery fail.
                .Parameters("@TaskID").Value = strTaskID
                .Parameters("@UserID").Value = strEmployeeID
                .Parameters("@StartTime").Value = strStartTime
                .Parameters("@EndTime").Value = strEndTime
                .Parameters("@Notes").Value = strNotes
                .Parameters("@FileName").Value = strNewFileName
                .Parameters("@ApprovedBy").Value = ""
                .Parameters("@DateApproved").Value = System.DBNull.Value

                Try
                    .ExecuteNonQuery()
                Catch ex As Exception
                    ' The error is raised again, so one failing row ends the call and no summary
                    ' is returned.
                    Err.Raise(Err.Number, Err.Source, Err.Description)
                End Try

                intTimeID = .Parameters("RETURN_VALUE").Value

            End With
            ''''''''''''''''''End Time Entry'''''''''''''
            strTimeItemIDs = strTimeItemIDs & intTimeID & ", "

        Next
        ' This line is reached only if every row succeeded.
        connFabOps.Close()

        ' For example, two rows returning 7 and 9 give "2 Items Added with the following IDs (7,
        ' 9, )".
        Return intTimeCount & " Items Added with the following IDs (" & strTimeItemIDs & ")"

    End Function

    Sub New()
        MyBase.New()
        InitDB()
    End Sub

End Class
