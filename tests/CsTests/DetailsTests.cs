/*
 * Exercises the wsfabDetails service against rows that each test first inserts through Db, then
 * reads the replies as XML and checks them with XPath. Some service calls return a string, which
 * Load parses into an XmlDocument, while others return an XmlDocument directly. Fresh keys from
 * Db.NewKey let each test pick out its own customer or user among rows already in the database.
 */
using System.Data.SqlClient;
using System.Xml;
using Xunit;

namespace CsTests
{
    /// <summary>fabDetails: customers, users and orders through wsfabDetails.</summary>
    public class DetailsTests
    {
        /// <summary>
        /// xUnit builds a new instance for each test, so every test gets its own connection and
        /// service proxy from these initializers.
        /// </summary>
        readonly SqlConnection conn = Db.Operations();
        readonly fabDetails.wsfabDetails service = new fabDetails.wsfabDetails();

        /// <summary>
        /// Parses a reply that comes back as XML text; LoadXml throws on malformed text, so a bad
        /// reply fails the test here.
        /// </summary>
        static XmlDocument Load(string xml)
        {
            var doc = new XmlDocument();
            doc.LoadXml(xml);
            return doc;
        }

        [Fact]
        public void CustomerAddressByIdAndByNameListTheAddressesUnlessPrimaryOnly()
        {
            string name = Db.NewKey("Cust");
            int id = Db.NewCustomer(conn, name);

            // The customer inserted above is expected to carry the address line checked below;
            // false asks for the addresses rather than only a primary one.
            var byId = Load(service.CustomerAddress(id, false));
            Assert.Equal(name, byId.SelectSingleNode("/NewDataSet/Table/CustomerName").InnerText);
            Assert.Equal("9 Quay St", byId.SelectSingleNode("/NewDataSet/Table/AddressLine1").InnerText);
            var byName = Load(service.CustomerAddressByName(name, false));
            Assert.Equal(id.ToString(), byName.SelectSingleNode("/NewDataSet/Table/CustomerID").InnerText);
            // With the primary-only flag set, the service returns null for this customer, both by
            // id and by name.
            Assert.Null(service.CustomerAddress(id, true));
            Assert.Null(service.CustomerAddressByName(name, true));
        }

        [Fact]
        public void CustomersAndCostCalculatorTypesAreListed()
        {
            string name = Db.NewKey("Cust");
            int id = Db.NewCustomer(conn, name);
            // The predicate pins both the new id and the unique name, so only the row just
            // inserted can satisfy it.
            Assert.NotNull(Load(service.Customers()).SelectSingleNode("/NewDataSet/Table[CustomerID='" + id + "' and CustomerName='" + name + "']"));
            Assert.NotNull(service.CostCalculatorTypes().SelectSingleNode("/CostCalculatorTypes/CalcDetails[Type='W' and Description='Wholesale']"));
        }

        [Fact]
        public void UserListsHoldTheirUsersAndSalesListsOnlySalesUsers()
        {
            // A sales user, an ordinary active user and one created inactive, which Users must
            // omit while AllUsers keeps it.
            string sales = Db.NewUser(conn, true), other = Db.NewUser(conn, false), gone = Db.NewUser(conn, false, active: false);

            var users = service.Users();
            Assert.NotNull(users.SelectSingleNode("/Users/User[UserID='" + other + "']"));
            Assert.Null(users.SelectSingleNode("/Users/User[UserID='" + gone + "']"));
            Assert.NotNull(service.AllUsers().SelectSingleNode("/Users/User[UserID='" + gone + "']"));
            var salesUsers = service.SalesUsers();
            Assert.NotNull(salesUsers.SelectSingleNode("/SalesUsers/SalesUser[UserID='" + sales + "']"));
            Assert.Null(salesUsers.SelectSingleNode("/SalesUsers/SalesUser[UserID='" + other + "']"));
        }

        [Fact]
        public void UserDetailsGiveOneUserAndSalesDetailsOnlyASalesUser()
        {
            string sales = Db.NewUser(conn, true), other = Db.NewUser(conn, false);

            Assert.Equal("Bo " + other, service.UserDetail(other).SelectSingleNode("/UserDetails/User/FullName").InnerText);
            Assert.Equal(sales, service.SalesUserDetail(sales).SelectSingleNode("/UserDetails/User/UserID").InnerText);
            // For a user without the sales flag the service still returns a document, just one
            // with no User element, so the check is on the node and not on the reply.
            Assert.Null(service.SalesUserDetail(other).SelectSingleNode("/UserDetails/User"));
            Assert.Equal("bo@fab.example", Load(service.SalesUserDetailAsString(sales)).SelectSingleNode("/UserDetails/User/Email").InnerText);
        }

        [Fact]
        public void OrdersListsTheOrders()
        {
            string name = Db.NewKey("Cust");
            // The order is dated now and belongs to the new customer; Orders is then searched by
            // the returned order id.
            int order = Db.NewOrder(conn, Db.NewCustomer(conn, name), Db.NewUser(conn, true), System.DateTime.Now);
            Assert.Equal(name, service.Orders().SelectSingleNode("/OrderList/Orders[OrderID='" + order + "']/CustomerName").InnerText);
        }
    }
}
