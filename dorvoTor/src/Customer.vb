Imports System.Data.sqlclient

''' <summary>
''' Loads one customer's rows into a DataSet when it is constructed. Both constructors call
''' InitDB before the lookup, and the result can be read only through CustomerAddresses.
''' </summary>
Public Class Customer
	Inherits fabDataAccess.DataAccess
	
	Dim dsCustomer as DataSet
	Dim sdaCustomer as SQLDataAdapter

	''' <summary>
	''' Builds a new XmlDataDocument from the DataSet's XML on every call, so edits to the
	''' returned document never reach dsCustomer.
	''' </summary>
	ReadOnly property CustomerAddresses as System.Xml.XmlDataDocument
		Get
			Dim xDoc as new System.Xml.XmlDataDocument()
			xDoc.LoadXML(Me.dsCustomer.GetXML)

			Return xDoc
		End Get
	End Property

	Public Sub New(ByVal iCustomerID As Integer)
		MyBase.New()

		InitDB()
		CustomerFromID(iCustomerID)
	End Sub
	
	Public Sub New(ByVal strCustomerName As String)
		MyBase.New()

		InitDB()
		CustomerFromName(strCustomerName)
	End Sub

	Private Sub CustomerFromID(ByVal iCustID As Integer)
		sdaCustomer = New SqlDataAdapter("Select * from vw_customeraddresses where CustomerID = @CustID", connFabOps)
		dsCustomer = New DataSet()
		
		With sdaCustomer.SelectCommand
			.Parameters.add("@CustID", System.Data.SqlDbType.Int)
			.Parameters("@CustID").Value = iCustID
		End With
		sdaCustomer.Fill(dsCustomer)
	End Sub
	
	Private Sub CustomerFromName(ByVal strCustName As String)
		' Reads the Customer table rather than the address view used by CustomerFromID, so the
		' columns that CustomerAddresses exposes depend on which constructor ran.
		sdaCustomer = New SqlDataAdapter("Select * from Customer where Customername = @CustName", connFabOps)
		dsCustomer = New DataSet()
		
		With sdaCustomer.SelectCommand
			.Parameters.add("@CustName", System.Data.SqlDbType.NVarChar)
			.Parameters("@CustName").Value = strCustName
		End With
		sdaCustomer.Fill(dsCustomer)
	End Sub
	
End Class
