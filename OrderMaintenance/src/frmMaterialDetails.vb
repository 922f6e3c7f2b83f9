Imports System.ComponentModel
Imports System.Data.SqlClient

Public Class frmMaterialDetails
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Used only to supply the connection string at load.
    ''' </summary>
    Private objDataAccess As fabDBAccess = New fabDBAccess()

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private Sub frmMaterialDetails_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' An open SqlConnection refuses a new connection string, so close it first; it then stays
        ' open while the form is in use.
        Me.connFabSupplier.Close()
        Me.connFabSupplier.ConnectionString = Me.objDataAccess.ConnectionString
        Me.connFabSupplier.Open()

        Me.sdaMaterials.SelectCommand.Connection = Me.connFabSupplier
        Me.sdaMaterials.Fill(Me.dsMaterials)

    End Sub

    Private Sub btnExecCostChange_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExecCostChange.Click
        Dim objMaterials As New Materials
        Dim bExecuted As Boolean

        ' Text that isn't a number is shown as a message and changes nothing, and an unchecked
        ' Increase option means a decrease.
        Try
            bExecuted = objMaterials.UpdateMaterialsCostByPercentage(CDbl(Me.txtPcentChange.Text), Me.optIncrease.Checked)
        Catch oe As InvalidCastException
            MsgBox(oe.Message)
        End Try
        If bExecuted Then
            'Clear the display and refill the data grids after an update.
            Me.dsMaterials.Clear()
            Me.sdaMaterials.Fill(Me.dsMaterials)
        End If

    End Sub

    Private Sub btnUpdateServer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdateServer.Click
        ' The update and delete commands match every original column value, so a row changed
        ' elsewhere since loading makes Update throw DBConcurrencyException; it is shown as a
        ' message and the edits not yet saved stay in the grid.
        Try
            Me.sdaMaterials.Update(Me.dsMaterials)
        Catch oe As DBConcurrencyException
            MsgBox(oe.Message)
        End Try
    End Sub
End Class
