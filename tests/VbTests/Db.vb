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

    ''' <summary>The named table of a service's XML answer.</summary>
    Public Function Table(ByVal xml As String, ByVal name As String) As DataTable
        Dim ds As New DataSet
        ds.ReadXml(New StringReader(xml))
        Return ds.Tables(name)
    End Function

    ''' <summary>
    ''' Connections this machine holds open to the SQL Server stand-in, pooled ones included;
    ''' emptyPools first closes those that this process's pools hold unused.
    ''' </summary>
    Public Function SqlSessions(Optional ByVal emptyPools As Boolean = False) As Integer
        If emptyPools Then SqlConnection.ClearAllPools()
        Return {"/proc/net/tcp", "/proc/net/tcp6"}.Sum(Function(f) File.ReadLines(f).Skip(1).
            Select(Function(l) l.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)).Count(Function(c) c(2).EndsWith(":0599") AndAlso c(3) = "01"))
    End Function

    ''' <summary>A key no other test uses, at most ten characters long.</summary>
    Public Function NewKey(ByVal prefix As String) As String
        Return prefix & Guid.NewGuid().ToString("N").Substring(0, 10 - prefix.Length)
    End Function

End Module

''' <summary>
''' Rows of FabOperations that the tests build on.
''' </summary>
Public Module Fixtures

    Public Function NewUser(ByVal conn As SqlClient.SqlConnection, Optional ByVal isSales As Boolean = False) As String
        Dim user As String = Db.NewKey("U")
        Db.Query(conn, "INSERT INTO Users (UserID, FirstName, LastName, Email, IsSales) VALUES (@p0, 'Ada', @p1, 'ada@fab.example', @p2)", user, "Lovelace" & user, isSales)
        Return user
    End Function

    Public Function NewCustomer(ByVal conn As SqlClient.SqlConnection) As Integer
        Dim id As Integer = CInt(Db.Query(conn, "INSERT INTO Customer (CustomerName) VALUES (@p0) RETURNING CustomerID", Db.NewKey("Cust")))
        Db.Query(conn, "INSERT INTO Addresses (CustomerID, AddressLine1, City, IsPrimary) VALUES (@p0, '9 Quay St', 'Bristol', @p1)", id, True)
        Db.Query(conn, "INSERT INTO Contacts (CustomerID, FirstName, LastName) VALUES (@p0, 'Cy', 'Buyer')", id)
        Return id
    End Function

    Public Function NewOrder(ByVal conn As SqlClient.SqlConnection, ByVal customer As Integer, ByVal user As String, Optional ByVal modState As Object = 9, Optional ByVal created As Object = Nothing) As Integer
        Return CInt(Db.Query(conn, "INSERT INTO Orders (CustomerID, AddressID, TypeID, Description, DateCreated, modStateID, UserID, CostCalculator) " &
            "SELECT @p0, AddressID, 'P', 'Test order', @p1, @p2, @p3, 'W' FROM Addresses WHERE CustomerID = @p0 RETURNING OrderID",
            customer, If(created, Now), If(modState, DBNull.Value), user))
    End Function

    Public Function NewJob(ByVal conn As SqlClient.SqlConnection, Optional ByVal orderId As Object = Nothing) As Integer
        Return CInt(Db.Query(conn, "INSERT INTO Jobs (OrderID, Name) VALUES (@p0, @p1) RETURNING JobID", If(orderId, DBNull.Value), Db.NewKey("Job")))
    End Function

    Public Function NewTask(ByVal conn As SqlClient.SqlConnection, ByVal jobId As Integer) As Integer
        Return CInt(Db.Query(conn, "INSERT INTO Tasks (TypeID, Name, Hours, JobID) VALUES (1, @p0, 2, @p1) RETURNING TaskID", Db.NewKey("Task"), jobId))
    End Function

End Module

''' <summary>
''' A web method called as its users call it: SOAP 1.1 through the web host, at the address that
''' the suite's configuration (wsFabConfiguration's fabConfig.xml) gives the service.
''' </summary>
Public Module Soap

    Public Function Invoke(ByVal service As String, ByVal ns As String, ByVal method As String, ByVal ParamArray namesAndValues() As String) As String
        Dim config As New XmlDocument
        config.Load(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "XMLConfig", "fabConfig.xml"))
        Dim url As String = config.SelectSingleNode("//Service[@Name='" & service & "']/@Url").Value
        Dim body As String = ""
        For i As Integer = 0 To namesAndValues.Length - 1 Step 2
            body &= "<" & namesAndValues(i) & ">" & Security.SecurityElement.Escape(namesAndValues(i + 1)) & "</" & namesAndValues(i) & ">"
        Next
        Using client As New Net.WebClient
            client.Headers(Net.HttpRequestHeader.ContentType) = "text/xml; charset=utf-8"
            client.Headers("SOAPAction") = """" & ns & "/" & method & """"
            Dim response As New XmlDocument
            response.LoadXml(client.UploadString(url, "<?xml version=""1.0"" encoding=""utf-8""?><soap:Envelope xmlns:soap=""http://schemas.xmlsoap.org/soap/envelope/""><soap:Body>" &
                "<" & method & " xmlns=""" & ns & """>" & body & "</" & method & "></soap:Body></soap:Envelope>"))
            Return response.GetElementsByTagName(method & "Result", ns)(0).InnerText
        End Using
    End Function

End Module
