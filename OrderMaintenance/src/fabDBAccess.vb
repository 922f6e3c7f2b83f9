Imports RegistryAccess
''' <summary>
''' Reads the supplier connection string from the registry component and builds at most one
''' SqlConnection from it. Field initializers run in declaration order, so the registry object
''' exists before the string is read. InitDB creates the connection before opening it because the
''' open step assumes the connection already exists.
''' </summary>
Public Class fabDBAccess
    Dim objRegistry As New RegistryAccess.RegistryData
    Protected connFabSupplier As System.Data.SqlClient.SqlConnection
    Private strConnectionString As String = objRegistry.DotNetSupplierConnectionString()

    Private Sub CreateDBConnection()
        If connFabSupplier Is Nothing Then
            connFabSupplier = _
                New System.Data.SqlClient.SqlConnection(strConnectionString)
        End If
    End Sub

    Private Sub OpenDBConnection()
        If connFabSupplier.State = ConnectionState.Closed Then
            connFabSupplier.Open()
        End If
    End Sub

    Public Sub InitDB()
        CreateDBConnection()
        OpenDBConnection()
    End Sub

    Public Property ConnectionString() As String
        Get
            Return strConnectionString
        End Get
        Set(ByVal Value As String)
            ' Only the stored string changes, and a connection that was already created keeps the
            ' string it was built with.
            strConnectionString = Value
        End Set
    End Property

End Class
