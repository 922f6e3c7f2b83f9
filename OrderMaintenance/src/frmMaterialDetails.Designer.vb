<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frmMaterialDetails
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.grdMaterials = New System.Windows.Forms.DataGrid
        Me.dsMaterials = New OrderMaintenance.dsMaterials
        Me.sdaMaterials = New System.Data.SqlClient.SqlDataAdapter
        Me.sdcMaterials = New System.Data.SqlClient.SqlCommand
        Me.connFabSupplier = New System.Data.SqlClient.SqlConnection
        Me.sicMaterials = New System.Data.SqlClient.SqlCommand
        Me.sscMaterials = New System.Data.SqlClient.SqlCommand
        Me.sucMaterials = New System.Data.SqlClient.SqlCommand
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.btnUpdateServer = New System.Windows.Forms.Button
        Me.btnExecCostChange = New System.Windows.Forms.Button
        Me.grpChangeCost = New System.Windows.Forms.GroupBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtPcentChange = New System.Windows.Forms.TextBox
        Me.optDecrease = New System.Windows.Forms.RadioButton
        Me.optIncrease = New System.Windows.Forms.RadioButton
        CType(Me.grdMaterials, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dsMaterials, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.grpChangeCost.SuspendLayout()
        Me.SuspendLayout()
        '
        'grdMaterials
        '
        Me.grdMaterials.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.grdMaterials.DataMember = "Items"
        Me.grdMaterials.DataSource = Me.dsMaterials
        Me.grdMaterials.Dock = System.Windows.Forms.DockStyle.Top
        Me.grdMaterials.FlatMode = True
        Me.grdMaterials.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.grdMaterials.Name = "grdMaterials"
        Me.grdMaterials.ParentRowsVisible = False
        Me.grdMaterials.RowHeaderWidth = 15
        Me.grdMaterials.Size = New System.Drawing.Size(600, 308)
        Me.grdMaterials.TabIndex = 4
        '
        'dsMaterials
        '
        Me.dsMaterials.DataSetName = "dsMaterials"
        Me.dsMaterials.Locale = New System.Globalization.CultureInfo("en-US")
        Me.dsMaterials.Namespace = "http://www.tempuri.org/dsMaterials.xsd"
        '
        'sdaMaterials
        '
        Me.sdaMaterials.DeleteCommand = Me.sdcMaterials
        Me.sdaMaterials.InsertCommand = Me.sicMaterials
        Me.sdaMaterials.SelectCommand = Me.sscMaterials
        Me.sdaMaterials.TableMappings.AddRange(New System.Data.Common.DataTableMapping() {New System.Data.Common.DataTableMapping("Table", "Items", New System.Data.Common.DataColumnMapping() {New System.Data.Common.DataColumnMapping("sku", "sku"), New System.Data.Common.DataColumnMapping("Name", "Name"), New System.Data.Common.DataColumnMapping("UnitCost", "UnitCost"), New System.Data.Common.DataColumnMapping("StockAmount", "StockAmount"), New System.Data.Common.DataColumnMapping("NextDeliveryDate", "NextDeliveryDate")})})
        Me.sdaMaterials.UpdateCommand = Me.sucMaterials
        '
        'sdcMaterials
        '
        Me.sdcMaterials.CommandText = "DELETE FROM Items WHERE (sku = @Original_sku) AND (Name = @Original_Name OR @Orig" & _
            "inal_Name IS NULL AND Name IS NULL) AND (NextDeliveryDate = @Original_NextDeliv" & _
            "eryDate OR @Original_NextDeliveryDate IS NULL AND NextDeliveryDate IS NULL) AND " & _
            "(StockAmount = @Original_StockAmount OR @Original_StockAmount IS NULL AND StockA" & _
            "mount IS NULL) AND (UnitCost = @Original_UnitCost OR @Original_UnitCost IS NULL " & _
            "AND UnitCost IS NULL)"
        Me.sdcMaterials.Connection = Me.connFabSupplier
        Me.sdcMaterials.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Original_sku", System.Data.SqlDbType.NVarChar, 50, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "sku", System.Data.DataRowVersion.Original, Nothing))
        Me.sdcMaterials.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Original_Name", System.Data.SqlDbType.NVarChar, 255, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "Name", System.Data.DataRowVersion.Original, Nothing))
        Me.sdcMaterials.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Original_NextDeliveryDate", System.Data.SqlDbType.DateTime, 8, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "NextDeliveryDate", System.Data.DataRowVersion.Original, Nothing))
        Me.sdcMaterials.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Original_StockAmount", System.Data.SqlDbType.Decimal, 9, System.Data.ParameterDirection.Input, False, CType(18, Byte), CType(0, Byte), "StockAmount", System.Data.DataRowVersion.Original, Nothing))
        Me.sdcMaterials.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Original_UnitCost", System.Data.SqlDbType.Money, 8, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "UnitCost", System.Data.DataRowVersion.Original, Nothing))
        '
        'connFabSupplier
        '
        Me.connFabSupplier.ConnectionString = "data source=localhost;initial catalog=FabSupplier;integrated security=SSPI;persis" & _
            "t security info=False;workstation id=devstation.example;packet size=4096"
        '
        'sicMaterials
        '
        Me.sicMaterials.CommandText = "INSERT INTO Items(sku, Name, UnitCost, StockAmount, NextDeliveryDate) VALUES (@s" & _
            "ku, @Name, @UnitCost, @StockAmount, @NextDeliveryDate); SELECT sku, Name, UnitCo" & _
            "st, StockAmount, NextDeliveryDate FROM Items WHERE (sku = @sku)"
        Me.sicMaterials.Connection = Me.connFabSupplier
        Me.sicMaterials.Parameters.Add(New System.Data.SqlClient.SqlParameter("@sku", System.Data.SqlDbType.NVarChar, 50, "sku"))
        Me.sicMaterials.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Name", System.Data.SqlDbType.NVarChar, 255, "Name"))
        Me.sicMaterials.Parameters.Add(New System.Data.SqlClient.SqlParameter("@UnitCost", System.Data.SqlDbType.Money, 8, "UnitCost"))
        Me.sicMaterials.Parameters.Add(New System.Data.SqlClient.SqlParameter("@StockAmount", System.Data.SqlDbType.Decimal, 9, System.Data.ParameterDirection.Input, False, CType(18, Byte), CType(0, Byte), "StockAmount", System.Data.DataRowVersion.Current, Nothing))
        Me.sicMaterials.Parameters.Add(New System.Data.SqlClient.SqlParameter("@NextDeliveryDate", System.Data.SqlDbType.DateTime, 8, "NextDeliveryDate"))
        '
        'sscMaterials
        '
        Me.sscMaterials.CommandText = "SELECT sku, Name, UnitCost, StockAmount, NextDeliveryDate FROM Items"
        Me.sscMaterials.Connection = Me.connFabSupplier
        '
        'sucMaterials
        '
        Me.sucMaterials.CommandText = "UPDATE Items SET sku = @sku, Name = @Name, UnitCost = @UnitCost, StockAmount = @S" & _
            "tockAmount, NextDeliveryDate = @NextDeliveryDate WHERE (sku = @Original_sku) AND" & _
            " (Name = @Original_Name OR @Original_Name IS NULL AND Name IS NULL) AND (NextDel" & _
            "iveryDate = @Original_NextDeliveryDate OR @Original_NextDeliveryDate IS NULL AND" & _
            " NextDeliveryDate IS NULL) AND (StockAmount = @Original_StockAmount OR @Original" & _
            "_StockAmount IS NULL AND StockAmount IS NULL) AND (UnitCost = @Original_UnitCost" & _
            " OR @Original_UnitCost IS NULL AND UnitCost IS NULL); SELECT sku, Name, UnitCost" & _
            ", StockAmount, NextDeliveryDate FROM Items WHERE (sku = @sku)"
        Me.sucMaterials.Connection = Me.connFabSupplier
        Me.sucMaterials.Parameters.Add(New System.Data.SqlClient.SqlParameter("@sku", System.Data.SqlDbType.NVarChar, 50, "sku"))
        Me.sucMaterials.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Name", System.Data.SqlDbType.NVarChar, 255, "Name"))
        Me.sucMaterials.Parameters.Add(New System.Data.SqlClient.SqlParameter("@UnitCost", System.Data.SqlDbType.Money, 8, "UnitCost"))
        Me.sucMaterials.Parameters.Add(New System.Data.SqlClient.SqlParameter("@StockAmount", System.Data.SqlDbType.Decimal, 9, System.Data.ParameterDirection.Input, False, CType(18, Byte), CType(0, Byte), "StockAmount", System.Data.DataRowVersion.Current, Nothing))
        Me.sucMaterials.Parameters.Add(New System.Data.SqlClient.SqlParameter("@NextDeliveryDate", System.Data.SqlDbType.DateTime, 8, "NextDeliveryDate"))
        Me.sucMaterials.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Original_sku", System.Data.SqlDbType.NVarChar, 50, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "sku", System.Data.DataRowVersion.Original, Nothing))
        Me.sucMaterials.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Original_Name", System.Data.SqlDbType.NVarChar, 255, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "Name", System.Data.DataRowVersion.Original, Nothing))
        Me.sucMaterials.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Original_NextDeliveryDate", System.Data.SqlDbType.DateTime, 8, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "NextDeliveryDate", System.Data.DataRowVersion.Original, Nothing))
        Me.sucMaterials.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Original_StockAmount", System.Data.SqlDbType.Decimal, 9, System.Data.ParameterDirection.Input, False, CType(18, Byte), CType(0, Byte), "StockAmount", System.Data.DataRowVersion.Original, Nothing))
        Me.sucMaterials.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Original_UnitCost", System.Data.SqlDbType.Money, 8, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "UnitCost", System.Data.DataRowVersion.Original, Nothing))
        '
        'Panel1
        '
        Me.Panel1.Controls.AddRange(New System.Windows.Forms.Control() {Me.btnUpdateServer, Me.btnExecCostChange, Me.grpChangeCost})
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(0, 308)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(600, 108)
        Me.Panel1.TabIndex = 6
        '
        'btnUpdateServer
        '
        Me.btnUpdateServer.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnUpdateServer.Location = New System.Drawing.Point(232, 80)
        Me.btnUpdateServer.Name = "btnUpdateServer"
        Me.btnUpdateServer.Size = New System.Drawing.Size(196, 24)
        Me.btnUpdateServer.TabIndex = 8
        Me.btnUpdateServer.Text = "Update Server"
        '
        'btnExecCostChange
        '
        Me.btnExecCostChange.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnExecCostChange.Location = New System.Drawing.Point(232, 8)
        Me.btnExecCostChange.Name = "btnExecCostChange"
        Me.btnExecCostChange.Size = New System.Drawing.Size(196, 24)
        Me.btnExecCostChange.TabIndex = 7
        Me.btnExecCostChange.Text = "Execute Material Cost Change"
        '
        'grpChangeCost
        '
        Me.grpChangeCost.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label1, Me.txtPcentChange, Me.optDecrease, Me.optIncrease})
        Me.grpChangeCost.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.grpChangeCost.Location = New System.Drawing.Point(4, 4)
        Me.grpChangeCost.Name = "grpChangeCost"
        Me.grpChangeCost.Size = New System.Drawing.Size(224, 100)
        Me.grpChangeCost.TabIndex = 6
        Me.grpChangeCost.TabStop = False
        Me.grpChangeCost.Text = "Increase or Decrease Cost"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(8, 24)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(136, 13)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Percentage Cost Change"
        '
        'txtPcentChange
        '
        Me.txtPcentChange.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtPcentChange.Location = New System.Drawing.Point(144, 24)
        Me.txtPcentChange.Name = "txtPcentChange"
        Me.txtPcentChange.Size = New System.Drawing.Size(72, 13)
        Me.txtPcentChange.TabIndex = 2
        Me.txtPcentChange.Text = "100"
        '
        'optDecrease
        '
        Me.optDecrease.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.optDecrease.Location = New System.Drawing.Point(8, 72)
        Me.optDecrease.Name = "optDecrease"
        Me.optDecrease.Size = New System.Drawing.Size(140, 24)
        Me.optDecrease.TabIndex = 1
        Me.optDecrease.Text = "Decrease Costs"
        '
        'optIncrease
        '
        Me.optIncrease.Checked = True
        Me.optIncrease.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.optIncrease.Location = New System.Drawing.Point(8, 48)
        Me.optIncrease.Name = "optIncrease"
        Me.optIncrease.Size = New System.Drawing.Size(140, 24)
        Me.optIncrease.TabIndex = 0
        Me.optIncrease.TabStop = True
        Me.optIncrease.Text = "Increase Costs"
        '
        'frmMaterialDetails
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(600, 421)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.Panel1, Me.grdMaterials})
        Me.Name = "frmMaterialDetails"
        Me.Text = "Maintain Materials"
        CType(Me.grdMaterials, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dsMaterials, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.grpChangeCost.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents dsMaterials As OrderMaintenance.dsMaterials
    Friend WithEvents grdMaterials As System.Windows.Forms.DataGrid
    Friend WithEvents connFabSupplier As System.Data.SqlClient.SqlConnection
    Friend WithEvents sdaMaterials As System.Data.SqlClient.SqlDataAdapter
    Friend WithEvents sscMaterials As System.Data.SqlClient.SqlCommand
    Friend WithEvents sdcMaterials As System.Data.SqlClient.SqlCommand
    Friend WithEvents sucMaterials As System.Data.SqlClient.SqlCommand
    Friend WithEvents sicMaterials As System.Data.SqlClient.SqlCommand
    Friend WithEvents optIncrease As System.Windows.Forms.RadioButton
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents btnUpdateServer As System.Windows.Forms.Button
    Friend WithEvents optDecrease As System.Windows.Forms.RadioButton
    Friend WithEvents btnExecCostChange As System.Windows.Forms.Button
    Friend WithEvents grpChangeCost As System.Windows.Forms.GroupBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtPcentChange As System.Windows.Forms.TextBox
End Class
