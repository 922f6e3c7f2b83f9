Partial Class frmMain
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
        Me.tabDetails = New System.Windows.Forms.TabControl()
        Me.tabOrderDetails = New System.Windows.Forms.TabPage()
        Me.grdOrders = New System.Windows.Forms.DataGrid()
        Me.dsOrders = New OrderMaintenance.dsOrders()
        Me.sdaOrders = New System.Data.SqlClient.SqlDataAdapter()
        Me.sscOrders = New System.Data.SqlClient.SqlCommand()
        Me.connFabSupplierIntegrated = New System.Data.SqlClient.SqlConnection()
        Me.sdaOrderItems = New System.Data.SqlClient.SqlDataAdapter()
        Me.sscOrderItems = New System.Data.SqlClient.SqlCommand()
        Me.btnUpdateMaterials = New System.Windows.Forms.Button()
        Me.btnRefresh = New System.Windows.Forms.Button()
        Me.sbar = New System.Windows.Forms.StatusBar()
        Me.connFabSupplier = New System.Data.SqlClient.SqlConnection()
        Me.tabDetails.SuspendLayout()
        Me.tabOrderDetails.SuspendLayout()
        CType(Me.grdOrders, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dsOrders, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tabDetails
        '
        Me.tabDetails.Appearance = System.Windows.Forms.TabAppearance.FlatButtons
        Me.tabDetails.Controls.AddRange(New System.Windows.Forms.Control() {Me.tabOrderDetails})
        Me.tabDetails.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabDetails.Name = "tabDetails"
        Me.tabDetails.SelectedIndex = 0
        Me.tabDetails.Size = New System.Drawing.Size(640, 577)
        Me.tabDetails.TabIndex = 0
        '
        'tabOrderDetails
        '
        Me.tabOrderDetails.Controls.AddRange(New System.Windows.Forms.Control() {Me.grdOrders})
        Me.tabOrderDetails.Location = New System.Drawing.Point(4, 25)
        Me.tabOrderDetails.Name = "tabOrderDetails"
        Me.tabOrderDetails.Size = New System.Drawing.Size(632, 548)
        Me.tabOrderDetails.TabIndex = 0
        Me.tabOrderDetails.Text = "Order Details"
        '
        'grdOrders
        '
        Me.grdOrders.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.grdOrders.DataMember = "MaterialOrders"
        Me.grdOrders.DataSource = Me.dsOrders
        Me.grdOrders.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grdOrders.FlatMode = True
        Me.grdOrders.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.grdOrders.Name = "grdOrders"
        Me.grdOrders.Size = New System.Drawing.Size(632, 548)
        Me.grdOrders.TabIndex = 0
        '
        'dsOrders
        '
        Me.dsOrders.DataSetName = "dsOrders"
        Me.dsOrders.Locale = New System.Globalization.CultureInfo("en-US")
        Me.dsOrders.Namespace = "http://www.tempuri.org/dsOrders.xsd"
        '
        'sdaOrders
        '
        Me.sdaOrders.SelectCommand = Me.sscOrders
        Me.sdaOrders.TableMappings.AddRange(New System.Data.Common.DataTableMapping() {New System.Data.Common.DataTableMapping("Table", "MaterialOrders", New System.Data.Common.DataColumnMapping() {New System.Data.Common.DataColumnMapping("OrderID", "OrderID"), New System.Data.Common.DataColumnMapping("RelatedCustOrderID", "RelatedCustOrderID"), New System.Data.Common.DataColumnMapping("CompanyName", "CompanyName"), New System.Data.Common.DataColumnMapping("AddressLine1", "AddressLine1"), New System.Data.Common.DataColumnMapping("AddressLine2", "AddressLine2"), New System.Data.Common.DataColumnMapping("City", "City"), New System.Data.Common.DataColumnMapping("State", "State"), New System.Data.Common.DataColumnMapping("Zip", "Zip"), New System.Data.Common.DataColumnMapping("Country", "Country")})})
        '
        'sscOrders
        '
        Me.sscOrders.CommandText = "SELECT MaterialOrders.OrderID, MaterialOrders.RelatedCustOrderID, MaterialOrders." & _
        "OrderState, Customers.CompanyName, Addresses.AddressLine1, Addresses.AddressLine" & _
        "2, Addresses.City, Addresses.State, Addresses.Zip, Addresses.Country, Addresses." & _
        "AddressID, Customers.CustomerID, OrderStates.Description FROM MaterialOrders INN" & _
        "ER JOIN Customers ON MaterialOrders.CustomerID = Customers.CustomerID INNER JOIN" & _
        " Addresses ON MaterialOrders.AddressID = Addresses.AddressID INNER JOIN OrderSta" & _
        "tes ON MaterialOrders.OrderState = OrderStates.OrderStateID ORDER BY MaterialOrd" & _
        "ers.OrderID DESC"
        Me.sscOrders.Connection = Me.connFabSupplierIntegrated
        '
        'connFabSupplierIntegrated
        '
        Me.connFabSupplierIntegrated.ConnectionString = "data source=localhost;initial catalog=FabSupplier;integrated security=SSPI;persist" & _
        " security info=False;workstation id=WORKSTATION01;packet size=4096"
        '
        'sdaOrderItems
        '
        Me.sdaOrderItems.SelectCommand = Me.sscOrderItems
        Me.sdaOrderItems.TableMappings.AddRange(New System.Data.Common.DataTableMapping() {New System.Data.Common.DataTableMapping("Table", "MaterialOrderItems", New System.Data.Common.DataColumnMapping() {New System.Data.Common.DataColumnMapping("OrderID", "OrderID"), New System.Data.Common.DataColumnMapping("ItemSKU", "ItemSKU"), New System.Data.Common.DataColumnMapping("Name", "Name"), New System.Data.Common.DataColumnMapping("Description", "Description"), New System.Data.Common.DataColumnMapping("Quantity", "Quantity"), New System.Data.Common.DataColumnMapping("UnitCost", "UnitCost"), New System.Data.Common.DataColumnMapping("StockAmount", "StockAmount"), New System.Data.Common.DataColumnMapping("NextDeliveryDate", "NextDeliveryDate")})})
        '
        'sscOrderItems
        '
        Me.sscOrderItems.CommandText = "SELECT MaterialOrderItems.OrderID, MaterialOrderItems.ItemSKU, Items.Name, Items." & _
        "Description, MaterialOrderItems.Quantity, Items.UnitCost, Items.StockAmount, Ite" & _
        "ms.NextDeliveryDate FROM MaterialOrderItems INNER JOIN Items ON MaterialOrderIte" & _
        "ms.ItemSKU = Items.sku"
        Me.sscOrderItems.Connection = Me.connFabSupplierIntegrated
        '
        'btnUpdateMaterials
        '
        Me.btnUpdateMaterials.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnUpdateMaterials.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnUpdateMaterials.Location = New System.Drawing.Point(516, 0)
        Me.btnUpdateMaterials.Name = "btnUpdateMaterials"
        Me.btnUpdateMaterials.Size = New System.Drawing.Size(120, 23)
        Me.btnUpdateMaterials.TabIndex = 1
        Me.btnUpdateMaterials.Text = "Update Materials"
        '
        'btnRefresh
        '
        Me.btnRefresh.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnRefresh.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnRefresh.Location = New System.Drawing.Point(392, 0)
        Me.btnRefresh.Name = "btnRefresh"
        Me.btnRefresh.Size = New System.Drawing.Size(120, 23)
        Me.btnRefresh.TabIndex = 3
        Me.btnRefresh.Text = "Refresh Orders"
        '
        'sbar
        '
        Me.sbar.Location = New System.Drawing.Point(0, 555)
        Me.sbar.Name = "sbar"
        Me.sbar.Size = New System.Drawing.Size(640, 22)
        Me.sbar.TabIndex = 4
        '
        'connFabSupplier
        '
        Me.connFabSupplier.ConnectionString = "data source=(local);initial catalog=FabSupplier;persist security info=False;user " & _
        "id=fabAdmin;workstation id=WORKSTATION01;packet size=4096"
        '
        'frmMain
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(640, 577)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.sbar, Me.btnRefresh, Me.btnUpdateMaterials, Me.tabDetails})
        Me.Name = "frmMain"
        Me.Text = "frmMain"
        Me.tabDetails.ResumeLayout(False)
        Me.tabOrderDetails.ResumeLayout(False)
        CType(Me.grdOrders, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dsOrders, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents sdaOrders As System.Data.SqlClient.SqlDataAdapter
    Friend WithEvents sscOrders As System.Data.SqlClient.SqlCommand
    Friend WithEvents connFabSupplier As System.Data.SqlClient.SqlConnection
    Friend WithEvents sdaOrderItems As System.Data.SqlClient.SqlDataAdapter
    Friend WithEvents sscOrderItems As System.Data.SqlClient.SqlCommand
    Friend WithEvents grdOrders As System.Windows.Forms.DataGrid
    Friend WithEvents dsOrders As OrderMaintenance.dsOrders
    Friend WithEvents btnUpdateMaterials As System.Windows.Forms.Button
    Friend WithEvents tabDetails As System.Windows.Forms.TabControl
    Friend WithEvents tabOrderDetails As System.Windows.Forms.TabPage
    Friend WithEvents btnRefresh As System.Windows.Forms.Button
    Friend WithEvents sbar As System.Windows.Forms.StatusBar
    Friend WithEvents connFabSupplierIntegrated As System.Data.SqlClient.SqlConnection

End Class
