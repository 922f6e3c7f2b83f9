Imports System.Data.SqlClient

''' <summary>
''' The tests' own rows, written and read back through the SQL Server stand-in at the address the
''' registry gives the parts.
''' </summary>
Public Module Db

    Public Function Supplier() As SqlConnection
        Return Connect(New RegistryAccess.RegistryData().DotNetSupplierConnectionString)
    End Function

    Public Function Operations() As SqlConnection
        Return Connect(New RegistryAccess.RegistryData().DotNetSupplierConnectionString.Replace("FabSupplier", "FabOperations"))
    End Function

    Private Function Connect(ByVal connectionString As String) As SqlConnection
        Dim conn As New SqlConnection(connectionString)
        conn.Open()
        Return conn
    End Function

    ''' <summary>Runs sql with values bound to @p0, @p1, ...; returns the first value of its result.</summary>
    Public Function Query(ByVal conn As SqlConnection, ByVal sql As String, ByVal ParamArray values() As Object) As Object
        Using cmd As New SqlCommand(sql, conn)
            For i As Integer = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, values(i))
            Next
            Return cmd.ExecuteScalar()
        End Using
    End Function

    ''' <summary>A key no other test uses, at most ten characters long.</summary>
    Public Function NewKey(ByVal prefix As String) As String
        Return prefix & Guid.NewGuid().ToString("N").Substring(0, 10 - prefix.Length)
    End Function

End Module
