Option Strict On
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.Services
Imports System.Xml.Serialization
Imports fabDataAccess

Public Class Products
     Inherits DataAccess

    ''' <summary>
    ''' Calls InitDB again and runs a new query on every read, so each access returns a separate
    ''' DataSet.
    ''' </summary>
    Public ReadOnly Property ProductList() As DataSet
        Get
            InitDB()
            Return GetProductList()

        End Get
    End Property

    ''' <summary>
    ''' Renamed after Fill so the serialized root is ProductList, with one ProductListItem element
    ''' per catalog row.
    ''' </summary>
    Private Function GetProductList() As DataSet
        Dim sdaProductList As New SqlDataAdapter("Select * from vw_ProductCatalogItems", connFabOps)
        Dim dsProductList As New DataSet

        sdaProductList.Fill(dsProductList)
        dsProductList.DataSetName = "ProductList"
        dsProductList.Tables(0).TableName = "ProductListItem"
        Return dsProductList

    End Function

    Public Sub New()
        InitDB()
    End Sub


End Class
