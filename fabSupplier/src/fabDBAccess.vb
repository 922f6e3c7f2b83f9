Imports System.Data
Imports System.Data.SqlClient
Imports RegistryAccess

Public Class fabDBAccess

    'define object variables
    Private objRegistry As RegistryData = New RegistryAccess.RegistryData
    Protected connFabSupplier As SqlConnection

    'define properties
    Private strConnectionString As String = objRegistry.DotNetSupplierConnectionString

    'default constructor
    Public Sub New()
    End Sub

    'Re-use the Connection object if possible
    Private Sub CreateDBConnection()
        If connFabSupplier Is Nothing Then
            connFabSupplier = New SqlConnection(strConnectionString)
        End If
    End Sub


    'Open the database if not open
    Private Sub OpenDBConnection()
        If connFabSupplier.State = ConnectionState.Closed Then
            connFabSupplier.Open()
        End If
    End Sub

    'Method to create and open the connection

    Public Sub InitDB()
        CreateDBConnection()
        OpenDBConnection()
    End Sub

    'Available to override the default registry connection
    Public Property ConnectionString() As String
        Get
            ConnectionString = strConnectionString
        End Get
        Set(ByVal strConnectionStringOveride As String)
            strConnectionString = strConnectionStringOveride
        End Set
    End Property
End Class
