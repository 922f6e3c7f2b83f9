Option Strict Off
Option Explicit On

''' <summary>
''' A typed DataSet that holds one table, Order. Every construction path runs InitClass, so the
''' Order table and its columns always exist before any data is loaded into them.
''' </summary>
<System.Serializable(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class dsProposedOrders
    Inherits System.Data.DataSet
    
    ''' <summary>
    ''' Set once in InitClass and never replaced. The Order property and the Tables collection both
    ''' refer to this same table instance.
    ''' </summary>
    Private tableOrder As OrderDataTable
    
    Public Sub New()
        MyBase.New
        Me.InitClass
    End Sub
    
    ''' <summary>
    ''' Used when the DataSet is deserialized. InitClass must run before GetSerializationData so
    ''' that the Order table already exists to receive the restored rows.
    ''' </summary>
    Private Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New
        Me.InitClass
        Me.GetSerializationData(info, context)
    End Sub
    
    <System.ComponentModel.BrowsableAttribute(false),  _
     System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property Order() As OrderDataTable
        Get
            Return Me.tableOrder
        End Get
    End Property
    
    ''' <summary>
    ''' Returning false stops the tables from being written out separately when the DataSet is
    ''' serialized. Their shape always comes from InitClass.
    ''' </summary>
    Protected Overrides Function ShouldSerializeTables() As Boolean
        Return false
    End Function
    
    Protected Overrides Function ShouldSerializeRelations() As Boolean
        Return false
    End Function
    
    ''' <summary>
    ''' IgnoreSchema discards any schema in the incoming XML and loads data only into the existing
    ''' Order table. Elements that match no column or table are dropped rather than added.
    ''' </summary>
    Protected Overrides Sub ReadXmlSerializable(ByVal reader As System.Xml.XmlReader)
        Me.ReadXml(reader, System.Data.XmlReadMode.IgnoreSchema)
    End Sub
    
    ''' <summary>
    ''' Writes this DataSet's schema into a memory stream and parses it back as an XmlSchema.
    ''' Without the rewind to position 0, the reader would start at the end of the stream and find
    ''' nothing.
    ''' </summary>
    Protected Overrides Function GetSchemaSerializable() As System.Xml.Schema.XmlSchema
        Dim stream As System.IO.MemoryStream = New System.IO.MemoryStream
        Me.WriteXmlSchema(New System.Xml.XmlTextWriter(stream, Nothing))
        stream.Position = 0
        Return System.Xml.Schema.XmlSchema.Read(New System.Xml.XmlTextReader(stream), Nothing)
    End Function
    
    ''' <summary>
    ''' The DataSet name and namespace set here become the root element name and XML namespace of
    ''' everything that GetXml and WriteXml produce.
    ''' </summary>
    Private Sub InitClass()
        Me.DataSetName = "dsProposedOrders"
        Me.Namespace = "http://www.tempuri.org/dsProposedOrders.xsd"
        Me.tableOrder = New OrderDataTable
        Me.Tables.Add(Me.tableOrder)
    End Sub
    
    ''' <summary>
    ''' Always false, so the Order table is never persisted separately from the DataSet.
    ''' </summary>
    Private Function ShouldSerializeOrder() As Boolean
        Return false
    End Function
    
    Public Delegate Sub OrderRowChangeEventHandler(ByVal sender As Object, ByVal e As OrderRowChangeEvent)
    
    ''' <summary>
    ''' The table is named "Order", and that name becomes the element name of each row in the
    ''' DataSet's XML. It implements IEnumerable so that callers can loop over its rows directly.
    ''' </summary>
    Public Class OrderDataTable
        Inherits System.Data.DataTable
        Implements System.Collections.IEnumerable
        
        Private columnOrderID As System.Data.DataColumn
        
        Private columnCustomerID As System.Data.DataColumn
        
        Private columnTypeID As System.Data.DataColumn
        
        Private columnDescription As System.Data.DataColumn
        
        Private columnDateCreated As System.Data.DataColumn
        
        Private columnmodStateId As System.Data.DataColumn
        
        Private columnUserID As System.Data.DataColumn
        
        Friend Sub New()
            MyBase.New("Order")
            Me.InitClass
        End Sub
        
        ''' <summary>
        ''' Counts every row in the Rows collection, including rows whose state is Deleted.
        ''' </summary>
        <System.ComponentModel.BrowsableAttribute(false)>  _
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property
        
        ''' <summary>
        ''' These column accessors are Friend so that OrderRow can index its own values by
        ''' DataColumn instead of by column name.
        ''' </summary>
        Friend ReadOnly Property OrderIDColumn() As System.Data.DataColumn
            Get
                Return Me.columnOrderID
            End Get
        End Property
        
        Friend ReadOnly Property CustomerIDColumn() As System.Data.DataColumn
            Get
                Return Me.columnCustomerID
            End Get
        End Property
        
        Friend ReadOnly Property TypeIDColumn() As System.Data.DataColumn
            Get
                Return Me.columnTypeID
            End Get
        End Property
        
        Friend ReadOnly Property DescriptionColumn() As System.Data.DataColumn
            Get
                Return Me.columnDescription
            End Get
        End Property
        
        Friend ReadOnly Property DateCreatedColumn() As System.Data.DataColumn
            Get
                Return Me.columnDateCreated
            End Get
        End Property
        
        Friend ReadOnly Property modStateIdColumn() As System.Data.DataColumn
            Get
                Return Me.columnmodStateId
            End Get
        End Property
        
        Friend ReadOnly Property UserIDColumn() As System.Data.DataColumn
            Get
                Return Me.columnUserID
            End Get
        End Property
        
        ''' <summary>
        ''' Casts the row at the given index to OrderRow. The cast holds because NewRowFromBuilder
        ''' makes this table create only OrderRow objects. An index outside the range of Rows
        ''' throws.
        ''' </summary>
        Public Default ReadOnly Property Item(ByVal index As Integer) As OrderRow
            Get
                Return CType(Me.Rows(index),OrderRow)
            End Get
        End Property
        
        Public Event OrderRowChanged As OrderRowChangeEventHandler
        
        Public Event OrderRowChanging As OrderRowChangeEventHandler
        
        Public Event OrderRowDeleted As OrderRowChangeEventHandler
        
        Public Event OrderRowDeleting As OrderRowChangeEventHandler
        
        ''' <summary>
        ''' The row passed in should come from NewOrderRow on this same table. Rows.Add refuses a
        ''' row that already belongs to a table.
        ''' </summary>
        Public Overloads Sub AddOrderRow(ByVal row As OrderRow)
            Me.Rows.Add(row)
        End Sub
        
        ''' <summary>
        ''' The array order must match the column order set in InitClass. Nothing in the OrderID
        ''' slot lets AutoIncrement supply the key: with the default seed of 0 and step of 1, three
        ''' rows added to an empty table get OrderID 0, 1 and 2.
        ''' </summary>
        Public Overloads Function AddOrderRow(ByVal CustomerID As Integer, ByVal TypeID As String, ByVal Description As String, ByVal DateCreated As Date, ByVal modStateId As Integer, ByVal UserID As String) As OrderRow
            Dim rowOrderRow As OrderRow = CType(Me.NewRow,OrderRow)
            rowOrderRow.ItemArray = New Object() {Nothing, CustomerID, TypeID, Description, DateCreated, modStateId, UserID}
            Me.Rows.Add(rowOrderRow)
            Return rowOrderRow
        End Function
        
        ''' <summary>
        ''' Looks up the row through the OrderID primary key and returns Nothing when no row has
        ''' that key.
        ''' </summary>
        Public Function FindByOrderID(ByVal OrderID As Integer) As OrderRow
            Return CType(Me.Rows.Find(New Object() {OrderID}),OrderRow)
        End Function
        
        ''' <summary>
        ''' Enumerates the Rows collection, so each item is an OrderRow typed as Object and needs a
        ''' cast.
        ''' </summary>
        Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return Me.Rows.GetEnumerator
        End Function
        
        ''' <summary>
        ''' Creates the seven columns in the order that AddOrderRow's ItemArray relies on. OrderID
        ''' alone is auto-numbered, non-null, read-only and unique. Every other column accepts
        ''' DBNull.
        ''' </summary>
        Private Sub InitClass()
            ' MappingType.Element makes each column appear as a child element of its row in the
            ' DataSet's XML, not as an attribute.
            Me.columnOrderID = New System.Data.DataColumn("OrderID", GetType(System.Int32), "", System.Data .MappingType.Element)
            Me.columnOrderID.AutoIncrement = true
            Me.columnOrderID.AllowDBNull = false
            Me.columnOrderID.ReadOnly = true
            Me.columnOrderID.Unique = true
            Me.Columns.Add(Me.columnOrderID)
            Me.columnCustomerID = New System.Data.DataColumn("CustomerID", GetType(System.Int32), "", System.Data .MappingType.Element)
            Me.Columns.Add(Me.columnCustomerID)
            Me.columnTypeID = New System.Data.DataColumn("TypeID", GetType(System.String), "", System.Data .MappingType.Element)
            Me.Columns.Add(Me.columnTypeID)
            Me.columnDescription = New System.Data.DataColumn("Description", GetType(System.String), "", System.Data .MappingType.Element)
            Me.Columns.Add(Me.columnDescription)
            Me.columnDateCreated = New System.Data.DataColumn("DateCreated", GetType(System.DateTime), "", System.Data .MappingType.Element)
            Me.Columns.Add(Me.columnDateCreated)
            Me.columnmodStateId = New System.Data.DataColumn("modStateId", GetType(System.Int32), "", System.Data .MappingType.Element)
            Me.Columns.Add(Me.columnmodStateId)
            Me.columnUserID = New System.Data.DataColumn("UserID", GetType(System.String), "", System.Data .MappingType.Element)
            Me.Columns.Add(Me.columnUserID)
            ' Making OrderID the primary key is what lets FindByOrderID call Rows.Find. Without
            ' it, Find throws.
            Me.PrimaryKey = New System.Data.DataColumn() {Me.columnOrderID}
        End Sub
        
        Public Function NewOrderRow() As OrderRow
            Return CType(Me.NewRow,OrderRow)
        End Function
        
        ''' <summary>
        ''' Overriding this makes NewRow, and every load into the table, build OrderRow objects. The
        ''' casts to OrderRow elsewhere in this file depend on it.
        ''' </summary>
        Protected Overrides Function NewRowFromBuilder(ByVal builder As System.Data.DataRowBuilder) As System.Data.DataRow
            Return New OrderRow(builder)
        End Function
        
        Protected Overrides Function GetRowType() As System.Type
            Return GetType(OrderRow)
        End Function
        
        ''' <summary>
        ''' The base handler runs first, so the untyped RowChanged event fires before the typed one.
        ''' The typed event is raised only when at least one handler is attached.
        ''' </summary>
        Protected Overrides Sub OnRowChanged(ByVal e As System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanged(e)
            If (Not (Me.OrderRowChangedEvent) Is Nothing) Then
                RaiseEvent OrderRowChanged(Me, New OrderRowChangeEvent(CType(e.Row,OrderRow), e.Action))
            End If
        End Sub
        
        ''' <summary>
        ''' Runs before a change is committed. An exception thrown by a handler here propagates and
        ''' stops the change.
        ''' </summary>
        Protected Overrides Sub OnRowChanging(ByVal e As System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanging(e)
            If (Not (Me.OrderRowChangingEvent) Is Nothing) Then
                RaiseEvent OrderRowChanging(Me, New OrderRowChangeEvent(CType(e.Row,OrderRow), e.Action))
            End If
        End Sub
        
        ''' <summary>
        ''' By the time this event fires, the row's state is Deleted, so reading its current column
        ''' values from a handler throws.
        ''' </summary>
        Protected Overrides Sub OnRowDeleted(ByVal e As System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleted(e)
            If (Not (Me.OrderRowDeletedEvent) Is Nothing) Then
                RaiseEvent OrderRowDeleted(Me, New OrderRowChangeEvent(CType(e.Row,OrderRow), e.Action))
            End If
        End Sub
        
        Protected Overrides Sub OnRowDeleting(ByVal e As System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleting(e)
            If (Not (Me.OrderRowDeletingEvent) Is Nothing) Then
                RaiseEvent OrderRowDeleting(Me, New OrderRowChangeEvent(CType(e.Row,OrderRow), e.Action))
            End If
        End Sub
        
        ''' <summary>
        ''' Removes the row outright instead of marking it Deleted. No deleted record remains for
        ''' later change tracking to see.
        ''' </summary>
        Public Sub RemoveOrderRow(ByVal row As OrderRow)
            Me.Rows.Remove(row)
        End Sub
    End Class
    
    ''' <summary>
    ''' A strongly typed view over one Order row. It caches its owning table at construction so each
    ''' property can reach its column directly.
    ''' </summary>
    Public Class OrderRow
        Inherits System.Data.DataRow
        
        ''' <summary>
        ''' Assigned once in the constructor from the row's Table. It stays valid only while the row
        ''' belongs to an OrderDataTable.
        ''' </summary>
        Private tableOrder As OrderDataTable
        
        Friend Sub New(ByVal rb As System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tableOrder = CType(Me.Table,OrderDataTable)
        End Sub
        
        ''' <summary>
        ''' This getter has no DBNull guard because the OrderID column does not allow null.
        ''' </summary>
        Public Property OrderID() As Integer
            Get
                Return CType(Me(Me.tableOrder.OrderIDColumn),Integer)
            End Get
            Set
                Me(Me.tableOrder.OrderIDColumn) = value
            End Set
        End Property
        
        ''' <summary>
        ''' A DBNull value makes the Integer cast fail. That failure is rethrown as
        ''' StrongTypingException, so callers should check IsCustomerIDNull before reading. The
        ''' other nullable properties below follow the same pattern.
        ''' </summary>
        Public Property CustomerID() As Integer
            Get
                Try 
                    Return CType(Me(Me.tableOrder.CustomerIDColumn),Integer)
                Catch e As System.InvalidCastException
                    Throw New System.Data.StrongTypingException("Cannot get value because it is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableOrder.CustomerIDColumn) = value
            End Set
        End Property
        
        Public Property TypeID() As String
            Get
                Try 
                    Return CType(Me(Me.tableOrder.TypeIDColumn),String)
                Catch e As System.InvalidCastException
                    Throw New System.Data.StrongTypingException("Cannot get value because it is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableOrder.TypeIDColumn) = value
            End Set
        End Property
        
        Public Property Description() As String
            Get
                Try 
                    Return CType(Me(Me.tableOrder.DescriptionColumn),String)
                Catch e As System.InvalidCastException
                    Throw New System.Data.StrongTypingException("Cannot get value because it is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableOrder.DescriptionColumn) = value
            End Set
        End Property
        
        ''' <summary>
        ''' Reading a DateCreated that was never set throws StrongTypingException rather than
        ''' returning a default date.
        ''' </summary>
        Public Property DateCreated() As Date
            Get
                Try 
                    Return CType(Me(Me.tableOrder.DateCreatedColumn),Date)
                Catch e As System.InvalidCastException
                    Throw New System.Data.StrongTypingException("Cannot get value because it is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableOrder.DateCreatedColumn) = value
            End Set
        End Property
        
        Public Property modStateId() As Integer
            Get
                Try 
                    Return CType(Me(Me.tableOrder.modStateIdColumn),Integer)
                Catch e As System.InvalidCastException
                    Throw New System.Data.StrongTypingException("Cannot get value because it is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableOrder.modStateIdColumn) = value
            End Set
        End Property
        
        Public Property UserID() As String
            Get
                Try 
                    Return CType(Me(Me.tableOrder.UserIDColumn),String)
                Catch e As System.InvalidCastException
                    Throw New System.Data.StrongTypingException("Cannot get value because it is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableOrder.UserIDColumn) = value
            End Set
        End Property
        
        ''' <summary>
        ''' Each IsXNull and SetXNull pair lets a caller test for a missing value, or store one,
        ''' without going through the throwing getter.
        ''' </summary>
        Public Function IsCustomerIDNull() As Boolean
            Return Me.IsNull(Me.tableOrder.CustomerIDColumn)
        End Function
        
        ''' <summary>
        ''' Stores DBNull in the column. From then on, the CustomerID getter throws until a value is
        ''' assigned again.
        ''' </summary>
        Public Sub SetCustomerIDNull()
            Me(Me.tableOrder.CustomerIDColumn) = System.Convert.DBNull
        End Sub
        
        Public Function IsTypeIDNull() As Boolean
            Return Me.IsNull(Me.tableOrder.TypeIDColumn)
        End Function
        
        Public Sub SetTypeIDNull()
            Me(Me.tableOrder.TypeIDColumn) = System.Convert.DBNull
        End Sub
        
        Public Function IsDescriptionNull() As Boolean
            Return Me.IsNull(Me.tableOrder.DescriptionColumn)
        End Function
        
        Public Sub SetDescriptionNull()
            Me(Me.tableOrder.DescriptionColumn) = System.Convert.DBNull
        End Sub
        
        Public Function IsDateCreatedNull() As Boolean
            Return Me.IsNull(Me.tableOrder.DateCreatedColumn)
        End Function
        
        Public Sub SetDateCreatedNull()
            Me(Me.tableOrder.DateCreatedColumn) = System.Convert.DBNull
        End Sub
        
        Public Function IsmodStateIdNull() As Boolean
            Return Me.IsNull(Me.tableOrder.modStateIdColumn)
        End Function
        
        Public Sub SetmodStateIdNull()
            Me(Me.tableOrder.modStateIdColumn) = System.Convert.DBNull
        End Sub
        
        Public Function IsUserIDNull() As Boolean
            Return Me.IsNull(Me.tableOrder.UserIDColumn)
        End Function
        
        Public Sub SetUserIDNull()
            Me(Me.tableOrder.UserIDColumn) = System.Convert.DBNull
        End Sub
    End Class
    
    ''' <summary>
    ''' Event data for the four typed row events. It carries the affected OrderRow and the
    ''' DataRowAction that the underlying DataTable event reported.
    ''' </summary>
    Public Class OrderRowChangeEvent
        Inherits System.EventArgs
        
        Private eventRow As OrderRow
        
        Private eventAction As System.Data.DataRowAction
        
        Public Sub New(ByVal row As OrderRow, ByVal action As System.Data.DataRowAction)
            MyBase.New
            Me.eventRow = row
            Me.eventAction = action
        End Sub
        
        Public ReadOnly Property Row() As OrderRow
            Get
                Return Me.eventRow
            End Get
        End Property
        
        Public ReadOnly Property Action() As System.Data.DataRowAction
            Get
                Return Me.eventAction
            End Get
        End Property
    End Class
End Class
