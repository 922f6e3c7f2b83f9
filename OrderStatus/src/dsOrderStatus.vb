Option Explicit On
Option Strict On

Imports System
Imports System.Data
Imports System.Runtime.Serialization
Imports System.Xml

''' <summary>
''' Typed DataSet holding one table, vw_Orders_OrderStatus, with an auto-numbered OrderID and a
''' required Name; the nested table, row and event-argument types wrap the plain DataTable and
''' DataRow APIs with typed members.
''' </summary>
<Serializable(), _
 System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class dsOrderStatus
  Inherits System.Data.DataSet

  ''' <summary>
  ''' Created once in InitClass and never replaced, so the vw_Orders_OrderStatus property always
  ''' returns this same table instance.
  ''' </summary>
  Private tablevw_Orders_OrderStatus As vw_Orders_OrderStatusDataTable

#Region "Constructors"

  Public Sub New()
    MyBase.New()
    InitClass()
  End Sub

  ''' <summary>
  ''' Serialization constructor: builds the typed table first so that GetSerializationData
  ''' restores the data into the typed structure.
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
  ''' Returning False for tables and relations keeps the designer from emitting them, since
  ''' InitClass always rebuilds them.
  ''' </summary>
  Protected Overrides Function ShouldSerializeTables() As Boolean
    Return False
  End Function

  Protected Overrides Function ShouldSerializeRelations() As Boolean
    Return False
  End Function

  ''' <summary>
  ''' Reads incoming XML while ignoring any inline schema, so data is mapped by name onto the
  ''' columns InitClass already built and elements matching no column are discarded.
  ''' </summary>
  Protected Overrides Sub ReadXmlSerializable(ByVal reader As XmlReader)
    ReadXml(reader, XmlReadMode.IgnoreSchema)
  End Sub

  ''' <summary>
  ''' Writes the schema to a memory stream, rewinds it to position 0 and parses it back as an
  ''' XmlSchema; without the rewind the reader would start at the end of the stream and find
  ''' nothing.
  ''' </summary>
  Protected Overrides Function GetSchemaSerializable() As Xml.Schema.XmlSchema
    Dim stream As New System.IO.MemoryStream()
    WriteXmlSchema(New System.Xml.XmlTextWriter(stream, Nothing))
    stream.Position = 0
    Return System.Xml.Schema.XmlSchema.Read(New XmlTextReader(stream), Nothing)
  End Function

  ''' <summary>
  ''' Sets the dataset name and XML namespace used in serialized output, then adds the single
  ''' table; both constructors run this before any data is loaded.
  ''' </summary>
  Private Sub InitClass()
    DataSetName = "dsOrderStatus"
    Me.Namespace = "http://www.tempuri.org/dsOrderStatus.xsd"

    tablevw_Orders_OrderStatus = New vw_Orders_OrderStatusDataTable()
    Tables.Add(tablevw_Orders_OrderStatus)
  End Sub

  Private Function ShouldSerializevw_Orders_OrderStatus() As Boolean
    Return False
  End Function

#End Region

  ''' <summary>
  ''' Signature shared by the four typed row events that the table below raises.
  ''' </summary>
  Public Delegate Sub vw_Orders_OrderStatusRowChangeEventHandler(ByVal sender As Object, ByVal e As vw_Orders_OrderStatusRowChangeEvent)

  ''' <summary>
  ''' Row collection with typed indexing and enumeration; rows come out as
  ''' vw_Orders_OrderStatusRow through the NewRowFromBuilder and GetRowType overrides.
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
    ''' Casts the untyped row at the index; an index outside 0 to Count - 1 throws from the Rows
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
    ''' Nothing in the OrderID slot lets the auto-increment column supply the value, so with the
    ''' default seed 0 and step 1 the first two rows added get 0 and 1; a Nothing Name breaks the
    ''' non-null rule and Rows.Add throws.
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
      ' OrderID is generated, required and read-only, so callers supply only Name.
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
    ''' Makes NewRow and data loading produce the typed row class, which the casts in Item and
    ''' Newvw_Orders_OrderStatusRow depend on.
    ''' </summary>
    Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
      Return New vw_Orders_OrderStatusRow(builder)
    End Function

    Protected Overrides Function GetRowType() As System.Type
      Return GetType(vw_Orders_OrderStatusRow)
    End Function

    ''' <summary>
    ''' VB names are case-insensitive, so onRowChanged still overrides OnRowChanged; each of these
    ''' overrides lets the base raise the untyped event first and then raises the typed event with
    ''' the same row and action.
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
    ''' Caches the owning typed table so the properties below reach its column objects directly
    ''' instead of looking columns up by name.
    ''' </summary>
    Friend Sub New(ByVal rb As System.Data.DataRowBuilder)
      MyBase.New(rb)
      Me.tablevw_Orders_OrderStatus = CType(Me.Table, vw_Orders_OrderStatusDataTable)
    End Sub

    Public Property OrderID() As Int32
      Get
        ' CType would throw on DBNull; the column's non-null rule and auto-increment keep a
        ' value in place for rows the table creates.
        Return CType(Me(Me.tablevw_Orders_OrderStatus.OrderIDColumn), Int32)
      End Get
      Set(ByVal Value As Int32)
        Me(Me.tablevw_Orders_OrderStatus.OrderIDColumn) = Value
      End Set
    End Property


    Public Property Name() As String
      Get
        ' The column disallows nulls, so rows already added to the table hold a string here and
        ' the cast does not meet DBNull.
        Return CType(Me(Me.tablevw_Orders_OrderStatus.NameColumn), String)
      End Get
      Set(ByVal Value As String)
        Me(Me.tablevw_Orders_OrderStatus.NameColumn) = Value
      End Set
    End Property

  End Class

  ''' <summary>
  ''' Carries the typed row and its DataRowAction, such as Add, Change or Delete, to handlers of
  ''' the table's typed events.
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
