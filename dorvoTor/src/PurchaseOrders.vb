' Loads, submits and refreshes the purchase orders tied to one order, reaching them through the
' job linked to that order. Setting AssociatedOrder stores the order ID and then reloads
' dsPurchaseOrders. The mail-merge readers and that reload all filter by AssociatedJob, which
' falls back to a stored-procedure lookup on the stored order ID. SubmitPurchaseOrders and
' UpdatePurchaseOrders walk the order's web-service POs. Each one is sent to the supplier as XML
' built by GetPOItems, and the supplier's reply is written back to the item rows by
' UpdatePOItemsWithSupplierData.
Option Explicit On 
Imports System.Data.SqlClient
Imports System.Xml
Public Class PurchaseOrders
    Inherits fabDataAccess.DataAccess

    Private miOrderID As Integer
    ''' <summary>
    ''' Replaced with a new DataSet on every reload, so a caller holding the earlier reference keeps
    ''' the earlier rows.
    ''' </summary>
    Public dsPurchaseOrders As DataSet


    Public WriteOnly Property AssociatedOrder() As Integer
        Set(ByVal Value As Integer)
            ' The order ID must be stored before the reload, because the reload reads
            ' AssociatedJob, whose fallback looks up the job from this field.
            miOrderID = Value
            GetAssociatedPurchaseOrders()
        End Set
    End Property

    Private iJobID As Integer
    Public Property AssociatedJob() As Integer
        Get
            ' A value of zero or less counts as unset, and the job is then looked up from
            ' miOrderID on every read; the lookup result is not stored in iJobID.
            If iJobID > 0 Then
                Return iJobID
            Else
                Return GetAssociatedJob(miOrderID)
            End If
        End Get
        Set(ByVal Value As Integer)
            iJobID = Value
        End Set
    End Property


    Private Function GetAssociatedJob(ByVal iOrderID As Integer) As Integer
        Dim cmdGetJobID As New SqlCommand
        Dim paramJob As SqlParameter

        With cmdGetJobID
            .Connection = connFabOps
            .CommandText = "sp_Orders_GetRelatedJobID"
            .CommandType = CommandType.StoredProcedure
            .Parameters.Add("@OrderID", SqlDbType.Int)
            paramJob = .Parameters.Add("@JobID", SqlDbType.Int)
            paramJob.Direction = ParameterDirection.Output

            .Parameters("@OrderID").Value = iOrderID
            Try
                .ExecuteNonQuery()
            Catch ex As Exception
                Return False
            End Try
            Return .Parameters("@JobID").Value
        End With

    End Function

    ''' <summary>
    ''' Returns supplier address rows for every PO of the associated job as XML, using the DataSet's
    ''' default element names, for use as mail-merge header data.
    ''' </summary>
    Public Function GetAssociatedPurchaseOrdersForMailmerge() As XmlDocument
        Dim dsPurchaseOrdersByOrderID
        Dim xddResult As XmlDocument
        Dim dapGetPOsWithSuppliers As New SqlDataAdapter
        Dim cmdGetPOsWithSuppliers As New SqlCommand("Select * from vw_mailmerge_SupplierAddressByPurchaseOrder where JobID = @JobID", connFabOps)
        cmdGetPOsWithSuppliers.Parameters.Add("@JobID", SqlDbType.Int)
        dapGetPOsWithSuppliers.SelectCommand = cmdGetPOsWithSuppliers
        ' If neither a job nor an order was set, the lookup runs with order ID 0.
        dapGetPOsWithSuppliers.SelectCommand.Parameters("@JobID").Value = Me.AssociatedJob  '' Changed to use JOB REFERENCE.

        dsPurchaseOrdersByOrderID = New DataSet
        dapGetPOsWithSuppliers.Fill(dsPurchaseOrdersByOrderID)
        xddResult = New XmlDocument
        xddResult.LoadXml(dsPurchaseOrdersByOrderID.GetXML)

        Return xddResult
    End Function
    ''' <summary>
    ''' Same pattern as the header method but reads item rows, so header and detail documents share
    ''' the same job filter.
    ''' </summary>
    Public Function GetAssociatedPurchaseOrderItemsForMailmerge() As XmlDocument
        Dim dsPurchaseOrderItemsByOrderID As Object
        Dim xddResult As XmlDocument
        Dim dapGetPOItems As New SqlDataAdapter
        Dim cmdGetPOItems As New SqlCommand("Select * from vw_mailmerge_PurchaseOrderItems where JobID = @JobID", connFabOps)
        cmdGetPOItems.Parameters.Add("@JobID", SqlDbType.Int)
        dapGetPOItems.SelectCommand = cmdGetPOItems
        dapGetPOItems.SelectCommand.Parameters("@JobID").Value = Me.AssociatedJob  '' Changed to use JOB REFERENCE.
        dsPurchaseOrderItemsByOrderID = New DataSet
        dapGetPOItems.Fill(dsPurchaseOrderItemsByOrderID)

        xddResult = New XmlDocument
        xddResult.LoadXml(dsPurchaseOrderItemsByOrderID.GetXML)


        Return xddResult

    End Function
    ''' <summary>
    ''' Rebuilds dsPurchaseOrders from the PurchaseOrder table for the associated job, with the rows
    ''' in a table named "PurchaseOrder".
    ''' </summary>
    Private Sub GetAssociatedPurchaseOrders()
        Dim dapGetPOsByOrderID As New SqlDataAdapter
        Dim cmdGetPOsByOrderID As New SqlCommand("Select * from PurchaseOrder where JobID = @JobID", connFabOps)
        dapGetPOsByOrderID.SelectCommand = cmdGetPOsByOrderID
        cmdGetPOsByOrderID.Parameters.Add("@JobID", SqlDbType.Int)
        cmdGetPOsByOrderID.Parameters("@JobID").Value = AssociatedJob

        If dsPurchaseOrders Is Nothing Then
            dsPurchaseOrders = New DataSet
        Else
            dsPurchaseOrders = Nothing
            dsPurchaseOrders = New DataSet
        End If
        dapGetPOsByOrderID.Fill(dsPurchaseOrders, "PurchaseOrder")

    End Sub

    '' --------------------------------------------------------------------
    ''<mthPurchaseOrders.SubmitPurchaseOrders()  Revision="1.1" Date="4/20/2002">
    ''  Purpose:
    ''         Acquires all purchase orders for a given Order ID, submits each one to its supplier's
    ''         web service and updates the PO items with the data the supplier returns.
    ''  Modifications:
    ''         1.1 -   Renamed Function from SubmitPurchaseOrdersXLS() to SubmitPurchaseOrders()
    Public Function SubmitPurchaseOrders(ByVal bProposed As Boolean, ByVal iOrderID As Integer) As Integer
        'Fetch Purchase Orders and loop thru each of them
        Dim dsOrderPOs As New DataSet
        ' The view returns one row per PO of the order, with its submission type, supplier and PO
        ' type.
        Dim dapMaterialOrders As New SqlDataAdapter("Select * from vw_Orders_POSupplierByOrder where OrderID = @OrderID", connFabOps)
        Dim rowPurchaseOrder As DataRow
        Dim strReturn As String 'POMessage
        Dim strPONumber As String
        Dim strSupplierID As String

        dapMaterialOrders.SelectCommand.Parameters.Add("@OrderID", SqlDbType.Int)
        dapMaterialOrders.SelectCommand.Parameters("@OrderID").Value = iOrderID
        dapMaterialOrders.Fill(dsOrderPOs)

        ' Rows are handled in view order. An exception raised for one row stops the loop, so later
        ' POs are neither submitted nor updated.
        For Each rowPurchaseOrder In dsOrderPOs.Tables(0).Rows
            Select Case rowPurchaseOrder("SubmissionType")
                ' Only rows with SubmissionType "ws" go to a supplier; all other rows are skipped
                ' but still counted in the return value.
                Case "ws"
                    'Instantiate class factory
                    'Invoke ProposeMaterialOrder
                    Dim objMaterials As New dorvoTor.melviTo.ProcessMaterialOrder
                    strSupplierID = rowPurchaseOrder("SupplierCustomerID")
                    If bProposed Then
                        ' Proposed POs get a "PP" prefix, so PurchaseOrderID 42 becomes "PP42".
                        ' Otherwise the Type column is the prefix, so Type "PO" gives "PO42".
                        strPONumber = "PP" & rowPurchaseOrder("PurchaseOrderID")
                    Else
                        strPONumber = rowPurchaseOrder("Type") & rowPurchaseOrder("PurchaseOrderID")
                    End If
                    'Fetch PO Items and Build XML
                    Try
                        strReturn = objMaterials.ProposeMaterialOrder(strSupplierID, strPONumber, GetPOItems(rowPurchaseOrder("PurchaseOrderID")))
                    Catch exp As Exception
                        ' Rethrowing here means UpdatePOItemsWithSupplierData is not reached for a
                        ' failed submission.
                        Err.Raise(Err.Number, Err.Source, Err.Description)
                    End Try

                    'if successful, update PO table with supplier-provided dateavailable and unit cost.
                    UpdatePOItemsWithSupplierData(rowPurchaseOrder("PurchaseOrderID"), strReturn)
                Case Else
            End Select
        Next
        ' Counts every PO row returned by the view, whatever its submission type, not only those
        ' sent to a supplier.
        Return dsOrderPOs.Tables(0).Rows.Count
    End Function

    ''' <summary>
    ''' Uses the order ID stored through AssociatedOrder, or 0 if the parameterless constructor was
    ''' used and none was set.
    ''' </summary>
    Public Function UpdatePurchaseOrders() As Integer
        Return UpdateAssociatedPurchaseOrders(True, miOrderID)
    End Function

    ''' <summary>
    ''' Both overloads pass True, so updated POs are always numbered with the "PP" prefix.
    ''' </summary>
    Public Function UpdatePurchaseOrders(ByVal iOrderID As Integer) As Integer
        Return UpdateAssociatedPurchaseOrders(True, iOrderID)
    End Function

    '' --------------------------------------------------------------------
    ''<mthOrders.UpdatePurchaseOrders()  Revision="1.0" Date="4/20/2002">
    Private Function UpdateAssociatedPurchaseOrders(ByVal bProposed As Boolean, ByVal iOrderID As Integer) As Integer
        'Fetch Purchase Orders and loop thru each of them
        Dim dsOrderPOs As New DataSet
        ' Mirrors SubmitPurchaseOrders step for step, but calls UpdateMaterialOrder instead of
        ' ProposeMaterialOrder.
        Dim dapMaterialOrders As New SqlDataAdapter("Select * from vw_Orders_POSupplierByOrder where OrderID = @OrderID", connFabOps)
        Dim rowPurchaseOrder As DataRow
        Dim strReturn As String 'POMessage
        Dim strPONumber As String
        Dim strSupplierID As String
        dapMaterialOrders.SelectCommand.Parameters.Add("@OrderID", SqlDbType.Int)
        dapMaterialOrders.SelectCommand.Parameters("@OrderID").Value = iOrderID
        dapMaterialOrders.Fill(dsOrderPOs)
        For Each rowPurchaseOrder In dsOrderPOs.Tables(0).Rows
            Select Case rowPurchaseOrder("SubmissionType")
                Case "ws"
                    'Instantiate class factory
                    'Invoke UpdateMaterialOrder
                    Dim objMaterials As New dorvoTor.melviTo.ProcessMaterialOrder
                    strSupplierID = rowPurchaseOrder("SupplierCustomerID")
                    If bProposed Then
                        strPONumber = "PP" & rowPurchaseOrder("PurchaseOrderID")
                    Else
                        strPONumber = rowPurchaseOrder("Type") & rowPurchaseOrder("PurchaseOrderID")
                    End If

                    'Fetch PO Items and Build XML
                    Try
                        ' The same PO number scheme is used as at submission, so the supplier can
                        ' match this update to the proposed PO.
                        strReturn = objMaterials.UpdateMaterialOrder(strSupplierID, strPONumber, GetPOItems(rowPurchaseOrder("PurchaseOrderID")))
                    Catch exp As Exception
                        Err.Raise(Err.Number, Err.Source, Err.Description)
                    End Try

                    'if successful, update PO table with supplier-provided dateavailable and unit cost.

                    UpdatePOItemsWithSupplierData(rowPurchaseOrder("PurchaseOrderID"), strReturn)

                Case Else
            End Select

        Next
        ' As in SubmitPurchaseOrders, counts all PO rows, not just the "ws" ones.
        Return dsOrderPOs.Tables(0).Rows.Count
    End Function

    ''' <summary>
    ''' Builds the supplier request body from the PO's SKU and QTY rows. Renaming the table and the
    ''' DataSet makes GetXml emit a MaterialOrder root with one MaterialOrderItems element per item,
    ''' holding SKU and QTY children. A PO with no items yields just the root element.
    ''' </summary>
    Private Function GetPOItems(ByVal iPOID As Integer) As String
        Dim dsOrderPOItems As New DataSet
        Dim dapPOItemsByPOID As New SqlDataAdapter("Select SKU, QTY from vw_Orders_ItemsByPurchaseOrder where PurchaseOrderID = @POID", connFabOps)
        dapPOItemsByPOID.SelectCommand.Parameters.Add("@POID", SqlDbType.Int)
        dapPOItemsByPOID.SelectCommand.Parameters("@POID").Value = iPOID
        dapPOItemsByPOID.Fill(dsOrderPOItems)
        Dim xddResult As New XmlDataDocument
        Dim tablePOItems As DataTable
        dsOrderPOItems.Tables(0).TableName = "MaterialOrderItems"
        tablePOItems = dsOrderPOItems.Tables("MaterialOrderItems")
        tablePOItems.DataSet.DataSetName = "MaterialOrder"
        xddResult.LoadXml(tablePOItems.DataSet.GetXML)
        Return xddResult.InnerXml
    End Function

    '' --------------------------------------------------------------------
    ''<mth UpdatePOItemsWithSupplierData  Revision="1.0" Date="4/16/2002">
    ''  Updates the POItem table with information returned from the supplier web service for each item.
    Private Function UpdatePOItemsWithSupplierData(ByVal iPOID As Integer, ByVal strPOItems As String) As Boolean
        Dim dsMaterialOrderItems As DataSet
        Dim xdoMaterialOrderItems As XmlDataDocument
        Dim rowPOItem As DataRow
        Dim cmdUpdateItem As New SqlCommand
        Dim tranUpdateItem As SqlTransaction
        Dim blnResult As Boolean = True

        'Build parameters

        'Get item number
        Dim xndReader As XmlNodeReader
        xdoMaterialOrderItems = New XmlDataDocument
        ' With no resolver, loading the supplier's XML does not fetch external resources.
        xdoMaterialOrderItems.XmlResolver = Nothing
        xdoMaterialOrderItems.LoadXml(strPOItems)
        xndReader = New XmlNodeReader(xdoMaterialOrderItems)
        dsMaterialOrderItems = New DataSet
        ' Reading through a DataSet turns the reply's repeated elements into table rows. The loop
        ' below expects a MaterialOrderItems table with SKU, UnitCost and DateAvailable columns.
        dsMaterialOrderItems.ReadXml(xndReader)

        'loop thru the items
        With cmdUpdateItem
            .Connection = connFabOps
            .CommandText = "sp_Orders_UpdatePOItemCost"
            .CommandType = CommandType.StoredProcedure
            .Parameters.Add("@PurchaseOrderID", SqlDbType.Int)
            .Parameters.Add("@sku", SqlDbType.NVarChar, 50)
            .Parameters.Add("@RegularPrice", SqlDbType.Money)
            .Parameters.Add("@DateAvailable", SqlDbType.DateTime)
        End With


        ' An empty reply table makes no updates, and the method then returns True.
        For Each rowPOItem In dsMaterialOrderItems.Tables("MaterialOrderItems").Rows

            With cmdUpdateItem
                .Parameters("@PurchaseOrderID").Value = iPOID
                .Parameters("@sku").Value = rowPOItem("SKU")
                .Parameters("@RegularPrice").Value = rowPOItem("UnitCost")
                .Parameters("@DateAvailable").Value = rowPOItem("DateAvailable")
            End With


            ' Each item gets its own transaction, so a failing item is rolled back alone. Items
            ' already committed stay, and the loop goes on with the next item.
            Try
                tranUpdateItem = connFabOps.BeginTransaction(IsolationLevel.RepeatableRead, "InsertItem")
                cmdUpdateItem.Transaction = tranUpdateItem
                cmdUpdateItem.ExecuteNonQuery()
                tranUpdateItem.Commit()
            Catch exp As Exception
                tranUpdateItem.Rollback("InsertItem")
                ' Records that at least one item failed without stopping the rest; the caller
                ' receives False if any item failed.
                blnResult = False
            End Try
        Next
        Return blnResult
    End Function

    Public Sub ConfirmPurchaseOrders()


    End Sub

    ''' <summary>
    ''' InitDB runs before AssociatedOrder is set, because the setter immediately queries through
    ''' connFabOps.
    ''' </summary>
    Public Sub New(ByVal iOrderID As Integer)
        InitDB()
        Me.AssociatedOrder = iOrderID

    End Sub

    ''' <summary>
    ''' No order is associated, so dsPurchaseOrders stays Nothing until AssociatedOrder is set.
    ''' </summary>
    Public Sub New()
        InitDB()
    End Sub

End Class
