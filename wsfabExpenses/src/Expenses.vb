' Stores an expense report as one header record plus one item record per row, all in a single SQL
' transaction on the inherited connFabOps. SubmitExpenseReportDS takes the header from the first
' row of the DataSet's third table and inserts it. It passes the report ID returned by the
' procedure to InsertExpenseItems, which inserts every row of that same table. The shared trans
' field links the two methods. Any failed insert rolls everything back and re-raises the error.
Imports System.Data.SqlClient
Imports System.Data
Imports fabDataAccess

Public Class Expenses
  Inherits DataAccess

  ' The report header and its items are stored together or not at all.
  Private trans As SqlTransaction

  Public Function SubmitExpenseReportDS(ByVal dsExpenseReport As DataSet) As Integer

    Dim index As Integer = 0
    ' The header comes from row 0 of Tables(2), read by column position 0 to 9. An empty table
    ' throws here, before any transaction starts, and a DBNull cell fails the String conversion.
    Dim strUserID As String = dsExpenseReport.Tables(2).Rows(index).ItemArray(0)
    Dim strReportDate As String = dsExpenseReport.Tables(2).Rows(index).ItemArray(1)
    Dim strSubmitDate As String = dsExpenseReport.Tables(2).Rows(index).ItemArray(2)
    Dim strDateIncurred As String = dsExpenseReport.Tables(2).Rows(index).ItemArray(3)
    Dim strDescription As String = dsExpenseReport.Tables(2).Rows(index).ItemArray(4)
    Dim strJobID As String = dsExpenseReport.Tables(2).Rows(index).ItemArray(5)
    Dim strExpType As String = dsExpenseReport.Tables(2).Rows(index).ItemArray(6)
    Dim strProjNum As String = dsExpenseReport.Tables(2).Rows(index).ItemArray(7)
    Dim strCost As String = dsExpenseReport.Tables(2).Rows(index).ItemArray(8)
    Dim strNotes As String = dsExpenseReport.Tables(2).Rows(index).ItemArray(9)

    'create the expense report header record, first
    Dim iOutput As Integer
    ' BeginTransaction throws unless connFabOps is already open at this point.
    trans = connFabOps.BeginTransaction()
    Dim sqlprocInsertExpenseReport As New SqlCommand
    With sqlprocInsertExpenseReport
      .Connection = connFabOps
      .Transaction = trans
      .CommandText = "sp_TERS_Insert_ExpenseReport"
      .CommandType = CommandType.StoredProcedure
      .Parameters.Add("@UserID", SqlDbType.VarChar, 20)
      .Parameters.Add("@Report_Date", SqlDbType.DateTime)
      .Parameters.Add("@Report_SubmittedDate", SqlDbType.DateTime)
      .Parameters.Add("@Report_ReimbursedDate", SqlDbType.DateTime)
      .Parameters.Add("@XMLFileName", SqlDbType.VarChar, 50)
      .Parameters.Add("@Notes", SqlDbType.VarChar, 500)
      ' The procedure's return value is taken as the new report ID for every item.
      Dim prm As SqlParameter = .Parameters.Add("RETURN_VALUE", SqlDbType.Int)
      prm.Direction = ParameterDirection.ReturnValue
      .Parameters("@UserID").Value = strUserID
      .Parameters("@Report_Date").Value = strReportDate
      .Parameters("@Report_SubmittedDate").Value = strSubmitDate
      .Parameters("@Report_ReimbursedDate").Value = System.DBNull.Value
      ' User u1 with report date d gives 'Web Service Submission - u1 - d'.
      .Parameters("@XMLFileName").Value = "Web Service Submission - " & strUserID & " - " & strReportDate
      .Parameters("@Notes").Value = strNotes
      Try
        .ExecuteNonQuery()
      Catch objExp As Exception
        trans.Rollback()
        connFabOps.Close()
        ' The error is re-raised after rollback, so the caller sees it and nothing below runs.
        Err.Raise(Err.Number, Err.Source, Err.Description)
      End Try

      iOutput = .Parameters("RETURN_VALUE").Value()
    End With

    'then, create each item that's attached to the expense report header
    Dim intNewExpenseItemID As Integer
    ' Row 0, used for the header above, is also inserted as the first item.
    intNewExpenseItemID = Me.InsertExpenseItems(dsExpenseReport, iOutput)
    ' The commit is reached only if every item succeeded, because an item failure has already
    ' rolled back and raised.
    trans.Commit()
    connFabOps.Close()

    Return (iOutput)

  End Function

  ''' <summary>
  ''' Inserts each row of Tables(2) under iNewExpenseID and returns the row count, so three rows
  ''' return 3.
  ''' </summary>
  Private Function InsertExpenseItems(ByVal dsExpenseReport As DataSet, ByVal iNewExpenseID As Integer) As Integer

    Dim intItemCount As Integer = dsExpenseReport.Tables(2).Rows.Count()

    Dim index As Integer
    For index = 0 To intItemCount - 1
      Dim strUserID As String = dsExpenseReport.Tables(2).Rows(index).ItemArray(0)
      Dim strReportDate As String = dsExpenseReport.Tables(2).Rows(index).ItemArray(1)
      Dim strSubmitDate As String = dsExpenseReport.Tables(2).Rows(index).ItemArray(2)
      Dim strDateIncurred As String = dsExpenseReport.Tables(2).Rows(index).ItemArray(3)
      Dim strDescription As String = dsExpenseReport.Tables(2).Rows(index).ItemArray(4)
      Dim strJobID As String = dsExpenseReport.Tables(2).Rows(index).ItemArray(5)
      Dim strExpType As String = dsExpenseReport.Tables(2).Rows(index).ItemArray(6)
      Dim strProjNum As String = dsExpenseReport.Tables(2).Rows(index).ItemArray(7)
      Dim strCost As String = dsExpenseReport.Tables(2).Rows(index).ItemArray(8)
      Dim strNotes As String = dsExpenseReport.Tables(2).Rows(index).ItemArray(9)

      Dim intOutput As Integer

      Dim sqlprocInsertExpenseItem As New SqlCommand
      With sqlprocInsertExpenseItem
        .Connection = connFabOps
        .Transaction = trans
        .CommandText = "sp_TERS_Insert_NewExpenseReportItem"
        .CommandType = CommandType.StoredProcedure
        .Parameters.Add("@Report_ID", SqlDbType.Int)
        .Parameters.Add("@DateIncurred", SqlDbType.DateTime)
        .Parameters.Add("@Description", SqlDbType.VarChar, 255)
        .Parameters.Add("@JobID", SqlDbType.Int)
        .Parameters.Add("@TaskID", SqlDbType.Int)
        .Parameters.Add("@Billable", SqlDbType.Bit)
        .Parameters.Add("@Amount", SqlDbType.Money)
        .Parameters.Add("@Notes", SqlDbType.VarChar, 1000)
        Dim prm As SqlParameter = .Parameters.Add("RETURN_VALUE", SqlDbType.Int)
        prm.Direction = ParameterDirection.ReturnValue
        .Parameters("@Report_ID").Value = iNewExpenseID
        ' String values are converted to the declared SQL types when the command runs. A value
        ' that won't convert fails the insert and rolls back the whole report.
        .Parameters("@DateIncurred").Value = strDateIncurred
        .Parameters("@Description").Value = strDescription
        .Parameters("@JobID").Value = strJobID
        ' Column 6 is sent as @TaskID and column 7 as @Billable, so the caller's column order
        ' decides what each field receives.
        .Parameters("@TaskID").Value = strExpType
        .Parameters("@Billable").Value = strProjNum
        .Parameters("@Amount").Value = strCost
        .Parameters("@Notes").Value = strNotes
        Try
          .ExecuteNonQuery()
        Catch objExp As Exception
          trans.Rollback()
          connFabOps.Close()
          Err.Raise(Err.Number, Err.Source, Err.Description)
        End Try

        intOutput = .Parameters("RETURN_VALUE").Value()
      End With
    Next index

    Return (intItemCount)

  End Function

' Initialize private vars when the class gets initialized
  Public Sub New()
    ' Both insert methods rely on the connFabOps that InitDB prepares.
    Me.InitDB()
  End Sub

End Class
