using System;
using System.Data.SqlClient;

[assembly: Xunit.CollectionBehavior(DisableTestParallelization = true)]

namespace CsTests
{
    /// <summary>The tests' own FabOperations rows, through the SQL Server stand-in the registry names.</summary>
    static class Db
    {
        public static SqlConnection Operations()
        {
            var conn = new SqlConnection(new RegistryAccess.RegistryData().DotNetSupplierConnectionString.Replace("FabSupplier", "FabOperations"));
            conn.Open();
            return conn;
        }

        /// <summary>Runs sql with values bound to @p0, @p1, ...; returns the first value of its result.</summary>
        public static object Query(SqlConnection conn, string sql, params object[] values)
        {
            using (var cmd = new SqlCommand(sql, conn))
            {
                for (int i = 0; i < values.Length; i++) cmd.Parameters.AddWithValue("@p" + i, values[i]);
                return cmd.ExecuteScalar();
            }
        }

        public static string NewKey(string prefix) => prefix + Guid.NewGuid().ToString("N").Substring(0, 10 - prefix.Length);

        public static int NewCustomer(SqlConnection conn, string name)
        {
            int id = (int)Query(conn, "INSERT INTO Customer (CustomerName) VALUES (@p0) RETURNING CustomerID", name);
            Query(conn, "INSERT INTO Addresses (CustomerID, AddressLine1, City, IsPrimary) VALUES (@p0, '9 Quay St', 'Bristol', @p1)", id, true);
            return id;
        }

        public static string NewUser(SqlConnection conn, bool isSales, bool active = true)
        {
            string user = NewKey("U");
            Query(conn, "INSERT INTO Users (UserID, FirstName, LastName, Email, IsSales, Active) VALUES (@p0, 'Bo', @p0, 'bo@fab.example', @p1, @p2)", user, isSales, active);
            return user;
        }

        public static int NewOrder(SqlConnection conn, int customer, string user, DateTime created, char costCalculator = 'W')
        {
            return (int)Query(conn, "INSERT INTO Orders (CustomerID, TypeID, Description, DateCreated, modStateID, UserID, CostCalculator) " +
                "VALUES (@p0, 'P', 'Stats order', @p1, 9, @p2, @p3) RETURNING OrderID", customer, created, user, costCalculator.ToString());
        }

        /// <summary>An order item of a new product; prices null when not given.</summary>
        public static void NewItem(SqlConnection conn, int order, object cost, object wholesale, object retail)
        {
            int product = (int)Query(conn, "INSERT INTO Products (Name, CostPrice, WholesalePrice, RetailPrice, LabourHours) VALUES (@p0, 10, 15, 20, 1.5) RETURNING ProductID", NewKey("P"));
            Query(conn, "INSERT INTO OrderItems (OrderID, ProductID, Quantity, CostPrice, WholesalePrice, RetailPrice) VALUES (@p0, @p1, 2, @p2, @p3, @p4)",
                order, product, cost ?? DBNull.Value, wholesale ?? DBNull.Value, retail ?? DBNull.Value);
        }
    }
}
