Imports System.Web.Services
Imports fabDataAccess

''' <summary>
''' Each web method builds a fresh OrderDetails for the requested order, so every call runs all
''' three stored procedure lookups even when only one of their results is returned.
''' </summary>
<System.Web.Services.WebService(Namespace:="http://www.fenvilor.com/wsDorvoTorStatus")> _
Public Class wsOrderStatus
	Inherits System.Web.Services.WebService

#Region " Web Services Designer Generated Code "

	Public Sub New()
		MyBase.New()

		'This call is required by the Web Services Designer.
		InitializeComponent()

	End Sub

	'Required by the Web Services Designer
	Private components As System.ComponentModel.Container

	'CODEGEN: This procedure is required by the Web Services Designer
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
	End Sub

	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		'CODEGEN: This procedure is required by the Web Services Designer
		'Do not modify it using the code editor.
	End Sub

#End Region

	''' <summary>
	''' Returns the status text as stored; if the status procedure failed, this is the literal
	''' string "err" rather than an error, while a failure in the creator or pricing lookup
	''' still surfaces as an error from the OrderDetails constructor.
	''' </summary>
	<WebMethod()> Public Function CurrentStatus(ByVal OrderNum As Int32) As String
		Dim objOrder As New OrderDetails(OrderNum)
		CurrentStatus = objOrder.OrderStatus
	End Function

	<WebMethod()> Public Function CreatorDetails(ByVal OrderNum As Int32) As String
		Dim objOrder As New OrderDetails(OrderNum)
		' Joins the ID and full name with a semicolon, so creator ID 17 with name Admin User
		' comes back as "17;Admin User".
		CreatorDetails = objOrder.OrderCreatorID & ";" & objOrder.OrderCreatorFullName
	End Function

	<WebMethod()> Public Function PricingType(ByVal OrderNum As Int32) As String
		Dim objOrder As New OrderDetails(OrderNum)
		' Same ID;description format as CreatorDetails, so pricing type 3 described as
		' Standard gives "3;Standard".
		PricingType = objOrder.PricingTypeID & ";" & objOrder.PricingTypeDescription
	End Function
End Class

''' <summary>
''' Loads one order eagerly: setting OrderID, which the constructor does once, runs the status,
''' creator and pricing procedures in that order and caches their output parameters in the
''' private fields that the read-only properties expose.
''' </summary>
Public Class OrderDetails

	Inherits fabDataAccess.DataAccess

	Private miOrderID As Integer
	Private mstrOrderStatus As String
	Private mstrOrderCreatorID As String
	Private mstrOrderCreatorFullName As String
	Private mstrOrderApproverID As String
	Private mstrOrderApproverFullName As String
	Private mstrPricingTypeID As String
	Private mstrPricingTypeDescription As String

	Public Property OrderID() As Integer
		Get
			OrderID = miOrderID
		End Get
		Set(ByVal Value As Integer)
			miOrderID = Value
			' Status comes back as the function's return value, while the creator and pricing
			' subs write their own fields; an error raised by the creator lookup leaves the
			' setter before the pricing procedure runs.
			mstrOrderStatus = FindOrderStatusSP(miOrderID)
			FindOrderCreatorSP(miOrderID)
			FindOrderPricingTypeSP(miOrderID)
		End Set
	End Property

	Public ReadOnly Property OrderStatus() As String
		Get
			OrderStatus = mstrOrderStatus
		End Get
	End Property

	Public ReadOnly Property OrderCreatorID() As String
		Get
			OrderCreatorID = mstrOrderCreatorID
		End Get
	End Property

	Public ReadOnly Property OrderCreatorFullName() As String
		Get
			OrderCreatorFullName = mstrOrderCreatorFullName
		End Get
	End Property

	Public ReadOnly Property PricingTypeID() As String
		Get
			PricingTypeID = mstrPricingTypeID
		End Get
	End Property

	Public ReadOnly Property PricingTypeDescription() As String
		Get
			PricingTypeDescription = mstrPricingTypeDescription
		End Get
	End Property

	Public Function FindOrderStatusSP(ByVal iOrderID As Integer) As String

		Dim myCommand As New SqlClient.SqlCommand
		Dim parameter As SqlClient.SqlParameter

		myCommand.Connection = connFabOps
		myCommand.CommandText = "sp_Orders_GetOrderStatus"
		myCommand.CommandType = CommandType.StoredProcedure

		myCommand.Parameters.Add("@OrderID", SqlDbType.Int)
		parameter = myCommand.Parameters.Add("@Status", SqlDbType.NVarChar, 255)
		parameter.Direction = ParameterDirection.Output

		myCommand.Parameters("@OrderID").Value = iOrderID

		' Any failure while executing the procedure is swallowed and reported as the string
		' "err", so callers must compare the result against that value to detect it.
		Try
			myCommand.ExecuteNonQuery()
		Catch eErr As Exception
			FindOrderStatusSP = "err"
			Exit Function
		End Try

		FindOrderStatusSP = myCommand.Parameters("@Status").Value
	End Function


	''' <summary>
	''' Two output parameters carry the creator ID and full name; unlike the status lookup, a
	''' failure here is raised again and leaves the method before either field is assigned.
	''' </summary>
	Private Sub FindOrderCreatorSP(ByVal iOrderID As Integer)

		Dim myCommand As New SqlClient.SqlCommand
		Dim parameter As SqlClient.SqlParameter

		myCommand.Connection = connFabOps
		myCommand.CommandText = "sp_Orders_GetOrderCreator"
		myCommand.CommandType = CommandType.StoredProcedure

		myCommand.Parameters.Add("@OrderID", SqlDbType.Int)
		myCommand.Parameters("@OrderID").Value = iOrderID
		parameter = myCommand.Parameters.Add("@CreatorID", SqlDbType.NVarChar, 255)
		parameter.Direction = ParameterDirection.Output
		parameter = myCommand.Parameters.Add("@CreatorFullName", SqlDbType.NVarChar, 255)
		parameter.Direction = ParameterDirection.Output

		Try
			myCommand.ExecuteNonQuery()
		Catch eErr As Exception
			' The Catch fills the VB Err object, and Err.Raise rebuilds the error from its
			' number, source and description rather than rethrowing the original exception
			' object.
			Err.Raise(Err.Number, Err.Source, Err.Description)
		End Try

		mstrOrderCreatorID = myCommand.Parameters("@CreatorID").Value
		mstrOrderCreatorFullName = myCommand.Parameters("@CreatorFullName").Value

	End Sub

	''' <summary>
	''' Works like FindOrderCreatorSP for the pricing type, filling the ID and description
	''' fields from two output parameters of up to 255 characters.
	''' </summary>
	Private Sub FindOrderPricingTypeSP(ByVal iOrderID As Integer)

		Dim myCommand As New SqlClient.SqlCommand
		Dim parameter As SqlClient.SqlParameter

		myCommand.Connection = connFabOps
		myCommand.CommandText = "sp_Orders_GetOrderPricingType"
		myCommand.CommandType = CommandType.StoredProcedure

		myCommand.Parameters.Add("@OrderID", SqlDbType.Int)
		myCommand.Parameters("@OrderID").Value = iOrderID
		parameter = myCommand.Parameters.Add("@PricingTypeID", SqlDbType.NVarChar, 255)
		parameter.Direction = ParameterDirection.Output
		parameter = myCommand.Parameters.Add("@PricingTypeDescription", SqlDbType.NVarChar, 255)
		parameter.Direction = ParameterDirection.Output

		Try
			myCommand.ExecuteNonQuery()
		Catch eErr As Exception
			Err.Raise(Err.Number, Err.Source, Err.Description)
		End Try

		mstrPricingTypeID = myCommand.Parameters("@PricingTypeID").Value
		mstrPricingTypeDescription = myCommand.Parameters("@PricingTypeDescription").Value

	End Sub


	''' <summary>
	''' InitDB from the base class runs first; the OrderID assignment then triggers all three
	''' lookups, so a constructed instance is already populated or construction has thrown.
	''' </summary>
	Public Sub New(ByVal iOrderID As Integer)
		InitDB()
		OrderID = iOrderID
		connFabOps.Close()
	End Sub


End Class
