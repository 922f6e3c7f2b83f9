Option Explicit On
Option Strict On

Imports System
Imports System.Data
Imports System.Runtime.Serialization
Imports System.Xml

''' <summary>
''' Same single-table typed DataSet shape as dsOrderStatus, rows with an auto-numbered OrderID and
''' a required Name, but with its own DataSetName and XML namespace in serialized output.
''' </summary>
<Serializable(), _
 System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class dsOrderState
  Inherits System.Data.DataSet

  ''' <summary>
  ''' Set once by InitClass and returned unchanged by the vw_Orders_OrderStatus property for the
  ''' dataset's lifetime.
  ''' </summary>
  Private tablevw_Orders_OrderStatus As vw_Orders_OrderStatusDataTable

#Region "Constructors"

  Public Sub New()
    MyBase.New()
    InitClass()
  End Sub

  ''' <summary>
  ''' Deserialization path: InitClass must build the typed table before GetSerializationData
  ''' restores the data into it.
  ''' </summary>
  Private Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
    MyBase.New()
    InitClass()
    GetSerializationData(info, context)
  End Sub

#End Region

#Region "Properties"
  <System.ComponentModel.Browsable(False), _
   System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content)> _
  Public ReadOnly Property vw_Orders_OrderStatus() As vw_Orders_OrderStatusDataTable
    Get
      Return Me.tablevw_Orders_OrderStatus
    End Get
  End Property

#End Region

#Region "Methods"

  ''' <summary>
  ''' Tables and relations are always rebuilt by InitClass, so the designer is told not to
  ''' serialize either.
  ''' </summary>
  Protected Overrides Function ShouldSerializeTables() As Boolean
    Return False
  End Function

  Protected Overrides Function ShouldSerializeRelations() As Boolean
    Return False
  End Function

  ''' <summary>
  ''' Loads XML without applying any inline schema; values fill the existing columns by name and
  ''' anything without a matching column is dropped.
  ''' </summary>
  Protected Overrides Sub ReadXmlSerializable(ByVal reader As XmlReader)
    ReadXml(reader, XmlReadMode.IgnoreSchema)
  End Sub

  ''' <summary>
  ''' Round-trips the schema through a memory stream, rewinding to position 0 before parsing,
  ''' because reading from the end of the stream would yield nothing.
  ''' </summary>
  Protected Overrides Function GetSchemaSerializable() As Xml.Schema.XmlSchema
    Dim stream As New System.IO.MemoryStream()
    WriteXmlSchema(New System.Xml.XmlTextWriter(stream, Nothing))
    stream.Position = 0
    Return System.Xml.Schema.XmlSchema.Read(New XmlTextReader(stream), Nothing)
  End Function

  ''' <summary>
  ''' Names the dataset and its XML namespace for serialized output and registers the only table;
  ''' both constructors depend on this running first.
  ''' </summary>
  Private Sub InitClass()
    DataSetName = "dsOrderState"
    Me.Namespace = "http://www.tempuri.org/dsOrderState.xsd"

    tablevw_Orders_OrderStatus = New vw_Orders_OrderStatusDataTable()
    Tables.Add(tablevw_Orders_OrderStatus)
  End Sub

  Private Function ShouldSerializevw_Orders_OrderStatus() As Boolean
    Return False
  End Function

#End Region

  ''' <summary>
  ''' Handler signature for the table's typed changed, changing, deleting and deleted events.
  ''' </summary>
  Public Delegate Sub vw_Orders_OrderStatusRowChangeEventHandler(ByVal sender As Object, ByVal e As vw_Orders_OrderStatusRowChangeEvent)

  ''' <summary>
  ''' Typed wrapper over the row collection; NewRowFromBuilder and GetRowType make every row it
  ''' creates a vw_Orders_OrderStatusRow.
  ''' </summary>
  Public Class vw_Orders_OrderStatusDataTable
    Inherits DataTable
    Implements System.Collections.IEnumerable

    Private columnOrderID As DataColumn
    Private columnName As DataColumn

    Friend Sub New()
      MyBase.New("vw_Orders_OrderStatus")
      InitClass()
    End Sub

#Region "Properties"
    <System.ComponentModel.Browsable(False)> _
     Public ReadOnly Property Count() As Int32
      Get
        Return Me.Rows.Count
      End Get
    End Property

    Friend ReadOnly Property OrderIDColumn() As DataColumn
      Get
        Return Me.columnOrderID
      End Get
    End Property

    Friend ReadOnly Property NameColumn() As DataColumn
      Get
        Return Me.columnName
      End Get
    End Property

    ''' <summary>
    ''' Typed indexer; indexes below 0 or at Count and above throw from the underlying Rows
    ''' collection.
    ''' </summary>
    Public Default ReadOnly Property Item(ByVal index As Integer) As vw_Orders_OrderStatusRow
      Get
        Return CType(Me.Rows(index), vw_Orders_OrderStatusRow)
      End Get
    End Property
#End Region

#Region "Methods"

    Public Event vw_Orders_OrderStatusRowChanged As vw_Orders_OrderStatusRowChangeEventHandler
    Public Event vw_Orders_OrderStatusRowChanging As vw_Orders_OrderStatusRowChangeEventHandler
    Public Event vw_Orders_OrderStatusRowDeleting As vw_Orders_OrderStatusRowChangeEventHandler
    Public Event vw_Orders_OrderStatusRowDeleted As vw_Orders_OrderStatusRowChangeEventHandler

    Public Overloads Sub Addvw_Orders_OrderStatusRow(ByVal row As vw_Orders_OrderStatusRow)
      Me.Rows.Add(row)
    End Sub

    ''' <summary>
    ''' The Nothing in the first item-array slot leaves OrderID to auto-increment, giving 0, 1, 2
    ''' and so on from the default seed and step, while a Nothing Name fails the non-null check
    ''' when the row is added.
    ''' </summary>
    Public Overloads Function Addvw_Orders_OrderStatusRow(ByVal Name As String) As vw_Orders_OrderStatusRow
      Dim rowvw_Orders_OrderStatusRow As vw_Orders_OrderStatusRow = CType(Me.NewRow, vw_Orders_OrderStatusRow)
      rowvw_Orders_OrderStatusRow.ItemArray = New Object() {Nothing, Name}
      Me.Rows.Add(rowvw_Orders_OrderStatusRow)
      Return rowvw_Orders_OrderStatusRow
    End Function

    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
      Return Me.Rows.GetEnumerator()
    End Function

    Private Sub InitClass()
      ' OrderID is auto-numbered, non-null and read-only, leaving Name as the only value callers
      ' provide.
      Me.columnOrderID = New DataColumn("OrderID", GetType(Integer), "", System.Data.MappingType.Element)
      Me.columnOrderID.AutoIncrement = True
      Me.columnOrderID.AllowDBNull = False
      Me.columnOrderID.ReadOnly = True
      Columns.Add(Me.columnOrderID)

      Me.columnName = New DataColumn("Name", GetType(String), "", System.Data.MappingType.Element)
      Me.columnName.AllowDBNull = False
      Columns.Add(Me.columnName)
    End Sub

    Public Function Newvw_Orders_OrderStatusRow() As vw_Orders_OrderStatusRow
      Return CType(NewRow(), vw_Orders_OrderStatusRow)
    End Function

    ''' <summary>
    ''' Supplies the typed row class whenever the table builds a row, which the casts elsewhere in
    ''' this table rely on.
    ''' </summary>
    Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
      Return New vw_Orders_OrderStatusRow(builder)
    End Function

    Protected Overrides Function GetRowType() As System.Type
      Return GetType(vw_Orders_OrderStatusRow)
    End Function

    ''' <summary>
    ''' Case-insensitive naming makes this an override of OnRowChanged; in all four overrides the
    ''' base raises the untyped event before the typed event is raised with the same row and
    ''' action.
    ''' </summary>
    Protected Overrides Sub onRowChanged(ByVal e As DataRowChangeEventArgs)
      MyBase.OnRowChanged(e)
      RaiseEvent vw_Orders_OrderStatusRowChanged(Me, New vw_Orders_OrderStatusRowChangeEvent(CType(e.Row, vw_Orders_OrderStatusRow), e.Action))
    End Sub

    Protected Overrides Sub OnRowChanging(ByVal e As DataRowChangeEventArgs)
      MyBase.OnRowChanging(e)
      RaiseEvent vw_Orders_OrderStatusRowChanging(Me, New vw_Orders_OrderStatusRowChangeEvent(CType(e.Row, vw_Orders_OrderStatusRow), e.Action))
    End Sub

    Protected Overrides Sub OnRowDeleted(ByVal e As DataRowChangeEventArgs)
      MyBase.OnRowDeleted(e)
      RaiseEvent vw_Orders_OrderStatusRowDeleted(Me, New vw_Orders_OrderStatusRowChangeEvent(CType(e.Row, vw_Orders_OrderStatusRow), e.Action))
    End Sub

    Protected Overrides Sub OnRowDeleting(ByVal e As DataRowChangeEventArgs)
      MyBase.OnRowDeleting(e)
      RaiseEvent vw_Orders_OrderStatusRowDeleting(Me, New vw_Orders_OrderStatusRowChangeEvent(CType(e.Row, vw_Orders_OrderStatusRow), e.Action))
    End Sub

    Public Sub Removevw_Orders_OrderStatusRow(ByVal row As vw_Orders_OrderStatusRow)
      Me.Rows.Remove(row)
    End Sub

#End Region

  End Class

  Public Class vw_Orders_OrderStatusRow
    Inherits DataRow

    Private tablevw_Orders_OrderStatus As vw_Orders_OrderStatusDataTable

    ''' <summary>
    ''' Keeps a typed reference to the owning table so the accessors can use its column objects
    ''' directly.
    ''' </summary>
    Friend Sub New(ByVal rb As System.Data.DataRowBuilder)
      MyBase.New(rb)
      Me.tablevw_Orders_OrderStatus = CType(Me.Table, vw_Orders_OrderStatusDataTable)
    End Sub

    Public Property OrderID() As Int32
      Get
        ' Casting DBNull would throw, but the table's non-null and auto-increment settings give
        ' every row it creates an OrderID.
        Return CType(Me(Me.tablevw_Orders_OrderStatus.OrderIDColumn), Int32)
      End Get
      Set(ByVal Value As Int32)
        Me(Me.tablevw_Orders_OrderStatus.OrderIDColumn) = Value
      End Set
    End Property


    Public Property Name() As String
      Get
        ' Name cannot be null on rows accepted by the table, so this cast sees a real string for
        ' them.
        Return CType(Me(Me.tablevw_Orders_OrderStatus.NameColumn), String)
      End Get
      Set(ByVal Value As String)
        Me(Me.tablevw_Orders_OrderStatus.NameColumn) = Value
      End Set
    End Property

  End Class

  ''' <summary>
  ''' Event arguments pairing the affected typed row with the DataRowAction that triggered the
  ''' event.
  ''' </summary>
  Public Class vw_Orders_OrderStatusRowChangeEvent
    Inherits EventArgs

    Private eventRow As vw_Orders_OrderStatusRow
    Private eventAction As DataRowAction

    Public Sub New(ByVal row As vw_Orders_OrderStatusRow, ByVal action As DataRowAction)
      MyBase.New()
      Me.eventRow = row
      Me.eventAction = action
    End Sub

    Public ReadOnly Property Row() As vw_Orders_OrderStatusRow
      Get
        Return Me.eventRow
      End Get
    End Property

    Public ReadOnly Property Action() As DataRowAction
      Get
        Return Me.eventAction
      End Get
    End Property

  End Class

End Class
