''' <summary>
''' Loads material orders and their items into dsOrders for the grid, using the connection string
''' supplied by fabDBAccess. The load handler points both adapters at connFabSupplier before the
''' first fill, and refresh reuses that binding.
''' </summary>
Public Class frmMain

    Private objDataAccess As New fabDBAccess

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private Sub btnUpdateMaterials_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdateMaterials.Click
        Dim frm As New frmMaterialDetails
        frm.Show()
    End Sub

    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' A SqlConnection's connection string can only be changed while the connection is closed,
        ' so it is closed first.
        Me.connFabSupplier.Close()
        Me.connFabSupplier.ConnectionString = Me.objDataAccess.ConnectionString
        Me.connFabSupplier.Open()
        sdaOrders.SelectCommand.Connection = Me.connFabSupplier
        sdaOrderItems.SelectCommand.Connection = Me.connFabSupplier
        Try
            sdaOrders.Fill(dsOrders)
            sdaOrderItems.Fill(dsOrders)
        Catch oe As Exception
            MsgBox(oe.Message)
        End Try
        sbar.Text = Me.connFabSupplier.ConnectionString
    End Sub

    Private Sub btnRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRefresh.Click
        ' Clear empties both tables so the fills reload them rather than add to rows already
        ' loaded.
        grdOrders.NavigateBack()
        dsOrders.Clear()
        sdaOrders.Fill(dsOrders)
        sdaOrderItems.Fill(dsOrders)
    End Sub
End Class
