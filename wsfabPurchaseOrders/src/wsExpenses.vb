' Exposes expense-report submission as web methods: each takes a report as XML text, loads it into
' an XmlDataDocument and converts it into a DataSet whose tables are inferred from the element
' layout. SubmitExpenseReport hands that DataSet to Expenses, which writes one report header and
' then one row per item through stored procedures on the inherited connFabOps connection. The
' header insert and all item inserts share the single transaction held in the trans field, so
' items must be inserted after the header begins it and before it is committed. A failing insert
' rolls back, closes the connection and re-raises the error to the caller.
Imports System.Web.Services
Imports System.Xml
Imports fabDataAccess

''' <summary>
''' The constructor and Dispose follow the designer pattern; the components container is released
''' only when disposing is True.
''' </summary>
<WebService(Namespace:="http://tempuri.org/")> _
Public Class wsFabExpenses
    Inherits System.Web.Services.WebService

#Region " Web Services Designer Generated Code "

    Public Sub New()
        MyBase.New()

        'This call is required by the WebServices Designer.
        InitializeComponent()

        'Add your own initialization code after the InitializeComponent() call

    End Sub

    'Required by the WebServices Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the WebServices Designer
    'It can be modified using the WebServices Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        'CODEGEN: This procedure is required by the Web Services Designer
        'Do not modify it using the code editor.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        ' Base disposal runs whether or not disposing is True.
        MyBase.Dispose(disposing)
    End Sub

#End Region

    ''' <summary>
    ''' Parses the XML the same way as SubmitExpenseReport but writes nothing to the database,
    ''' returning either the inferred DataSet as XML or a node count.
    ''' </summary>
    <WebMethod()> Public Function _
    SubmitExpenseReportOLD(ByVal strExpenseReportXML As String) _
    As String
        Dim oldsSubmitExpenseReport As DataSet
        Dim iReportID As Integer
        Dim iNumExpenses As Integer

        'Hidden variables for debugging
        Dim strCurrentDateTime As String
        Dim strUserID As String
        Dim dteReportDate As String
        Dim numAmount As String
        Dim strDescription As String
        Dim dteDateIncurred As String
        Dim lngJobID As String
        Dim lngTaskID As String
        Dim strBillable As String
        Dim strNotes As String

        strCurrentDateTime = Format(Date.Now, "ddmmyyhhmmss")

        Dim objExpenseReport As New XmlDataDocument
        ' With no resolver, the document does not fetch external DTDs or entities referenced by
        ' the submitted XML.
        objExpenseReport.XmlResolver = Nothing
        'If strExpenseReportXML passed in is blank use test
        'XML file, otherwise use the XML sent
        If strExpenseReportXML = "" Then
            objExpenseReport.Load("D:\Projects\Cranium - C2\Build\Shared Files\XML Data Files\Submitted\ExpenseEntry.sampleuser.2001 03 26.xml")
        Else
            objExpenseReport.LoadXml(strExpenseReportXML)
        End If
        Dim objReader As New XmlNodeReader(objExpenseReport)

        oldsSubmitExpenseReport = New DataSet()
        ' InferSchema builds tables and columns from the element structure, so table order and
        ' column order follow the order in which elements first appear in the XML.
        oldsSubmitExpenseReport.ReadXml(objReader, XmlReadMode.InferSchema)
        objReader.Close()

        'Check to see if an expense report XML was passed in or we
        'are using our default
        If strExpenseReportXML = "" Then
            ' With the sample file, the caller gets the inferred DataSet serialized back as XML,
            ' showing which tables and columns were inferred.
            Return oldsSubmitExpenseReport.GetXml()
        Else
            ' Otherwise the count of top-level nodes of the document is returned as a String; for
            ' example, an XML declaration followed by one root element gives "2".
            Return objExpenseReport.ChildNodes.Count()
        End If
    End Function

    ''' <summary>
    ''' Parses the XML into a DataSet just as SubmitExpenseReportOLD does and returns the report ID
    ''' produced by Expenses.SubmitExpenseReportDS; errors raised by the inserts propagate to the
    ''' web caller.
    ''' </summary>
    <WebMethod()> Public Function SubmitExpenseReport( _
    ByVal strExpenseReportXML As String) As Integer
        Dim dsSubmitExpenseReport As DataSet
        Dim iReportID As Integer
        Dim iNumExpenses As Integer
        Dim objExpenses As Expenses

        'Hidden variables for debugging
        Dim strCurrentDateTime As String
        Dim strUserID As String
        Dim dteReportDate As String
        Dim numAmount As String
        Dim strDescription As String
        Dim dteDateIncurred As String
        Dim lngJobID As String
        Dim lngTaskID As String
        Dim strBillable As String
        Dim strNotes As String

        strCurrentDateTime = Format(Date.Now, "ddmmyyhhmmss")

        Dim objExpenseReport As New XmlDataDocument
        objExpenseReport.XmlResolver = Nothing
        'If strExpenseReportXML passed in is blank use test
        'XML file, otherwise use the XML sent
        If strExpenseReportXML = "" Then
            objExpenseReport.Load("D:\Projects\Cranium - C2\Build\Shared Files\XML Data Files\Submitted\ExpenseEntry.sampleuser.2001 03 26.xml")
        Else
            objExpenseReport.LoadXml(strExpenseReportXML)
        End If
        Dim objReader As New XmlNodeReader(objExpenseReport)

        dsSubmitExpenseReport = New DataSet()
        dsSubmitExpenseReport.ReadXml(objReader, XmlReadMode.InferSchema)
        objReader.Close()

        objExpenses = New Expenses()
        ' Each submission gets a fresh Expenses instance and therefore its own trans field.
        Return objExpenses.SubmitExpenseReportDS(dsSubmitExpenseReport)
    End Function

End Class

''' <summary>
''' Stores an expense report through the connFabOps connection inherited from DataAccess, with the
''' header and items tied together by one transaction.
''' </summary>
Public Class Expenses
    Inherits DataAccess

    'The report header and its items are stored together or not at all
    Private trans As SqlClient.SqlTransaction

    ''' <summary>
    ''' Inserts the header from the first row of the third inferred table, then every row of that
    ''' table as an item, and returns the new report ID. Tables(2) must exist with at least one row
    ''' and ten columns; otherwise indexing throws before any transaction starts.
    ''' </summary>
    Public Function SubmitExpenseReportDS(ByVal dsExpenseReport As DataSet) As Integer
        Dim iReportCounter As Integer = 0
        Dim iNewExpenseID As Integer
        Dim iNumExpenseItems As Integer
        Dim cmdSubmitExpenseReportDS As SqlClient.SqlCommand

        'Variables for expense report fields
        Dim strReportUserID As String
        Dim dteReportDate As String
        Dim dteReportSubmitDate As String

        'Variables for expense Itemfields
        Dim strNotes As String
        Dim dteDateIncurred As String
        Dim numAmount As String
        Dim strDescription As String
        Dim lngJobID As String
        Dim lngTaskID As String
        Dim strBillable As String

        ' Fields are read by position, so the XML must give user ID, report date and submitted
        ' date first. Assigning a missing (DBNull) value to a String throws InvalidCastException.
        strReportUserID = dsExpenseReport.Tables(2).Rows(iReportCounter). _
            ItemArray(0)
        dteReportDate = dsExpenseReport.Tables(2).Rows(iReportCounter). _
            ItemArray(1)
        dteReportSubmitDate = dsExpenseReport.Tables(2).Rows(iReportCounter). _
            ItemArray(2)

        ' Of columns 3 to 9 in the first row, only the notes in column 9 reach the header; items
        ' are re-read in InsertExpenseItems.
        numAmount = dsExpenseReport.Tables(2). _
            Rows(iReportCounter).ItemArray(3)
        strDescription = dsExpenseReport.Tables(2). _
            Rows(iReportCounter).ItemArray(4)
        dteDateIncurred = dsExpenseReport.Tables(2). _
            Rows(iReportCounter).ItemArray(5)
        lngJobID = dsExpenseReport.Tables(2). _
            Rows(iReportCounter).ItemArray(6)
        lngTaskID = dsExpenseReport.Tables(2). _
            Rows(iReportCounter).ItemArray(7)
        strBillable = dsExpenseReport.Tables(2). _
            Rows(iReportCounter).ItemArray(8)
        strNotes = dsExpenseReport.Tables(2). _
            Rows(iReportCounter).ItemArray(9)

        cmdSubmitExpenseReportDS = New SqlClient.SqlCommand
        ' BeginTransaction needs connFabOps to be open already; the transaction is kept in the
        ' field so InsertExpenseItems can enlist its commands in it.
        trans = connFabOps.BeginTransaction()

        With cmdSubmitExpenseReportDS
            .Connection = connFabOps
            .Transaction = trans
            .CommandText = "sp_TERS_Insert_ExpenseReport"
            .CommandType = CommandType.StoredProcedure

            'Define the parameters of the stored procedure
            .Parameters.Add("@UserID", SqlDbType.VarChar, 20)
            ' Date strings are passed as they came from the XML and are converted to DateTime when
            ' the command executes, so an unparsable date fails inside the Try and triggers the
            ' rollback.
            .Parameters.Add("@Report_Date", SqlDbType.DateTime)
            .Parameters.Add("@Report_SubmittedDate", SqlDbType.DateTime)
            .Parameters.Add("@Report_ReimbursedDate", SqlDbType.DateTime)
            .Parameters.Add("@XMLFileName", SqlDbType.VarChar, 50)
            .Parameters.Add("@Notes", SqlDbType.VarChar, 500)
            Dim prmReturnValue As SqlClient.SqlParameter
            prmReturnValue = _
                .Parameters.Add("RETURN_VALUE", _
                    SqlDbType.Int)
            prmReturnValue.Direction = ParameterDirection.ReturnValue

            'Assign any stored procedure parameter values
            .Parameters("@UserID").Value = strReportUserID
            .Parameters("@Report_Date").Value = _
                dteReportDate
            .Parameters("@Report_SubmittedDate").Value = _
                dteReportSubmitDate
            ' The reimbursed date is sent as database NULL.
            .Parameters("@Report_ReimbursedDate").Value = _
                DBNull.Value
            ' Joins the fixed prefix, the user ID and the report date with " - "; the fixed text
            ' uses 28 of the 50 characters, leaving 22 for user ID and date.
            .Parameters("@XMLFileName").Value = _
                "Web Service Submission" & " - " & strReportUserID & " - " & dteReportDate
            .Parameters("@Notes").Value = strNotes

            'Execute the stored procedure
            Try
                ' On failure the transaction is rolled back and the connection closed before the
                ' error is re-raised, so Commit below is never reached.
                .ExecuteNonQuery()
            Catch exInsertNewExpenseReports As Exception
                'if an error occurs send it back to the Calling income process
                trans.Rollback()
                connFabOps.Close()
                Err.Raise(Err.Number, Err.Source, Err.Description)
            End Try

            ' The stored procedure's RETURN value is the new report ID; it is available only after
            ' execution and keys every item row.
            iNewExpenseID = .Parameters("RETURN_VALUE").Value

        End With

        ' Items are inserted inside the same transaction before Commit, so a failing item also
        ' rolls back the header.
        iNumExpenseItems = _
            InsertExpenseItems(dsExpenseReport, _
            iNewExpenseID)
        ' Commit and Close run only when the header and every item succeeded.
        trans.Commit()
        connFabOps.Close()

        Return iNewExpenseID

    End Function

    ''' <summary>
    ''' Inserts one item per row of the third table, all under trans, and returns the row count;
    ''' because any failure raises, a returned count equals the number of rows inserted. Zero rows
    ''' inserts nothing and returns 0.
    ''' </summary>
    Private Function InsertExpenseItems(ByVal dsExpenseReport As DataSet, _
        ByVal iNewExpenseID As Integer) As Integer

        Dim intIndex As Integer
        Dim intExpenseCount As Integer
        Dim iNewExpenseItemID As Integer
        Dim strExpenseItems As String

        intExpenseCount = dsExpenseReport.Tables(2).Rows.Count()

        Dim cmdInsertExpenseItems As SqlClient.SqlCommand

        'Variables for expense report fields
        Dim strTaskTitle As String
        Dim strJobTitle As String
        Dim strLoginName As String
        Dim strLastName As String
        Dim strFirstName As String

        'Variables for expense Itemfields
        Dim strNotes As String
        Dim dteDateIncurred As String
        Dim numAmount As String
        Dim strDescription As String
        Dim lngJobID As String
        Dim lngTaskID As String
        Dim strBillable As String

        intExpenseCount = _
            dsExpenseReport.Tables(2).Rows.Count()

        For intIndex = 0 To intExpenseCount - 1

            strLastName = dsExpenseReport.Tables(2).Rows(intIndex). _
                ItemArray(0)
            strFirstName = dsExpenseReport.Tables(2).Rows(intIndex). _
                ItemArray(1)
            strLoginName = dsExpenseReport.Tables(2).Rows(intIndex). _
                ItemArray(2)
            ' Columns 3 to 9 supply date incurred, description, job, task, billable flag, amount
            ' and notes, in that order.
            dteDateIncurred = dsExpenseReport.Tables(2).Rows(intIndex). _
                ItemArray(3)
            strDescription = dsExpenseReport.Tables(2).Rows(intIndex). _
                ItemArray(4)
            lngJobID = dsExpenseReport.Tables(2).Rows(intIndex). _
                ItemArray(5)
            lngTaskID = dsExpenseReport.Tables(2).Rows(intIndex). _
                ItemArray(6)
            strBillable = dsExpenseReport.Tables(2).Rows(intIndex). _
                ItemArray(7)
            numAmount = dsExpenseReport.Tables(2).Rows(intIndex). _
                ItemArray(8)
            strNotes = dsExpenseReport.Tables(2).Rows(intIndex). _
                ItemArray(9)

            ' A fresh command with its own parameter set is built for each row, so values from one
            ' item never carry into the next.
            cmdInsertExpenseItems = _
                New SqlClient.SqlCommand

            With cmdInsertExpenseItems
                .Connection = connFabOps
                .Transaction = trans
                .CommandText = "sp_TERS_Insert_NewExpenseReportItem"
                .CommandType = CommandType.StoredProcedure

                'Define the parameters of the stored procedure
                .Parameters.Add("@Report_ID", SqlDbType.Int)
                .Parameters.Add("@DateIncurred", SqlDbType.DateTime)
                .Parameters.Add("@Description", SqlDbType.VarChar, 255)
                .Parameters.Add("@JobID", SqlDbType.Int)
                .Parameters.Add("@TaskID", SqlDbType.Int)
                .Parameters.Add("@Billable", SqlDbType.Bit)
                .Parameters.Add("@Amount", SqlDbType.Money)
                .Parameters.Add("@Notes", SqlDbType.VarChar, 1000)
                Dim prmReturnValue As SqlClient.SqlParameter
                prmReturnValue = _
                    .Parameters.Add("RETURN_VALUE", _
                        SqlDbType.Int)
                prmReturnValue.Direction = ParameterDirection.ReturnValue

                'Assign any stored procedure parameter values
                .Parameters("@Report_ID").Value = _
                    iNewExpenseID
                .Parameters("@DateIncurred").Value = _
                    dteDateIncurred
                .Parameters("@Description").Value = _
                    strDescription
                .Parameters("@JobID").Value = lngJobID
                .Parameters("@TaskID").Value = lngTaskID
                ' Billable and amount are strings converted to bit and money at execution; a value
                ' that does not convert fails the insert and rolls back the whole report.
                .Parameters("@Billable").Value = strBillable
                .Parameters("@Amount").Value = numAmount
                .Parameters("@Notes").Value = strNotes

                'Execute the stored procedure
                Try
                    .ExecuteNonQuery()
                Catch exInsertNewExpenseReportItems As Exception
                    'if an error occurs send it back to the Calling income process
                    trans.Rollback()
                    connFabOps.Close()
                    ' The raised error also propagates out of SubmitExpenseReportDS, skipping its
                    ' Commit; the transaction has already been rolled back here.
                    Err.Raise(Err.Number, Err.Source, Err.Description)
                End Try

                ' The item procedure's RETURN value is the new item ID.
                iNewExpenseItemID = .Parameters("RETURN_VALUE").Value

            End With

            ' Collects item IDs as text; for example, IDs 41 and 42 give "41, 42, ".
            strExpenseItems = strExpenseItems & _
                iNewExpenseItemID & ", "

        Next intIndex

        Return intExpenseCount
    End Function

    Sub New()
        ' InitDB from DataAccess runs on construction, before any submission uses connFabOps.
        InitDB()
    End Sub

End Class
