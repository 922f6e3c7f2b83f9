/*
 * Checks the fabStatistics reports against orders that the constructor inserts for a fresh
 * customer: one dated two days ago and one forty days ago, so a 30-day period covers only the
 * first. xUnit builds a new instance per test, so each test adds its own customer and orders, and
 * the database may also hold rows from other tests. Tests on totals over all customers therefore
 * read a value before inserting and assert on the difference, while per-customer tests filter by
 * this customer's id. Value turns a missing node into zero, so such differences work even when no
 * row existed yet.
 */
using System;
using System.Data.SqlClient;
using System.Xml;
using Xunit;

namespace CsTests
{
    /// <summary>fabStatistics: order history and the sums over a period of days.</summary>
    public class StatisticsTests
    {
        readonly SqlConnection conn = Db.Operations();
        readonly fabStatistics.fabStatistics service = new fabStatistics.fabStatistics();
        readonly string name = Db.NewKey("Cust");
        /// <summary>
        /// These fields are set in the constructor, because their values come from inserts that
        /// need the connection.
        /// </summary>
        readonly int customer;
        readonly int recent, old;

        public StatisticsTests()
        {
            customer = Db.NewCustomer(conn, name);
            string user = Db.NewUser(conn, true);
            // The recent order's items sum to cost 10+5=15, wholesale 15+7.5=22.5 and retail
            // 20+10=30; the old order's single item (100, 150, 200) lies outside a 30-day window.
            recent = Db.NewOrder(conn, customer, user, DateTime.Now.AddDays(-2));
            Db.NewItem(conn, recent, 10m, 15m, 20m);
            Db.NewItem(conn, recent, 5m, 7.5m, 10m);
            old = Db.NewOrder(conn, customer, user, DateTime.Now.AddDays(-40));
            Db.NewItem(conn, old, 100m, 150m, 200m);
        }

        /// <summary>
        /// Reads a decimal with XmlConvert, which uses the XML number format; a path that matches
        /// nothing counts as 0 rather than throwing.
        /// </summary>
        static decimal Value(XmlDocument doc, string path) =>
            doc.SelectSingleNode(path) == null ? 0 : XmlConvert.ToDecimal(doc.SelectSingleNode(path).InnerText);

        [Fact]
        public void CustomerOrdersHoldTheCustomersOrders()
        {
            var doc = service.CustomerOrdersXML();
            Assert.Equal(name, doc.SelectSingleNode("/CustomerOrderHistory/CustomerOrderHistoryItem[OrderID='" + old + "']/CustomerName").InnerText);
            var text = new XmlDocument();
            text.LoadXml(service.CustomerOrders());
            // Both the recent and the 40-day-old order belong to this customer, so the unfiltered
            // history lists exactly two rows for it.
            Assert.Equal(2, text.SelectNodes("/CustomerOrderHistory/CustomerOrderHistoryItem[CustomerID='" + customer + "']").Count);
        }

        [Fact]
        public void OrdersForPeriodSumsPerCustomerAndCostCalculatorWithinThePeriod()
        {
            var doc = service.OrdersForPeriod(30);
            string row = "/OrderHistory/OrderHistoryItem[CustomerID='" + customer + "']";
            // Only the recent order falls within 30 days, so the customer has one summed row of
            // 15, 22.5 and 30, without the old order's 100, 150 and 200.
            Assert.Equal(1, doc.SelectNodes(row).Count);
            Assert.Equal("Wholesale", doc.SelectSingleNode(row + "/CostCalculatorDescription").InnerText);
            Assert.Equal(15m, Value(doc, row + "/TotalCostPrice"));
            Assert.Equal(22.5m, Value(doc, row + "/TotalWholesalePrice"));
            Assert.Equal(30m, Value(doc, row + "/TotalRetailPrice"));
        }

        [Fact]
        public void TotalAndValueOfOrdersForPeriodSumPerCostCalculator()
        {
            string w = "/OrderHistory/OrderHistoryItem[CostCalculator='W']";
            // Snapshots are taken before the extra order because these per-calculator totals
            // include every customer's orders; the deltas of 1, 2 and 3 equal the prices of the
            // one new item dated now.
            var totals = service.TotalOrdersForPeriod(30);
            var values = service.ValueOfOrdersForPeriod(30);
            int extra = Db.NewOrder(conn, customer, Db.NewUser(conn, false), DateTime.Now);
            Db.NewItem(conn, extra, 1m, 2m, 3m);
            Assert.Equal(1m, Value(service.TotalOrdersForPeriod(30), w + "/TotalCostPrice") - Value(totals, w + "/TotalCostPrice"));
            Assert.Equal(2m, Value(service.TotalOrdersForPeriod(30), w + "/TotalWholesalePrice") - Value(totals, w + "/TotalWholesalePrice"));
            Assert.Equal(3m, Value(service.ValueOfOrdersForPeriod(30), w + "/TotalRetailPrice") - Value(values, w + "/TotalRetailPrice"));
            // This report's wholesale element is read as TotalWholeSalePrice, unlike
            // TotalOrdersForPeriod's TotalWholesalePrice; Value would give 0 for a wrong name, so
            // the delta of 2 also checks the name.
            Assert.Equal(2m, Value(service.ValueOfOrdersForPeriod(30), w + "/TotalWholeSalePrice") - Value(values, w + "/TotalWholeSalePrice"));
        }

        [Fact]
        public void DetailedOrdersForPeriodHoldOnlyOrdersOfThePeriod()
        {
            var doc = service.DetailedOrdersForPeriod(30);
            Assert.Equal(30m, Value(doc, "/OrderHistory/OrderHistoryItem[OrderID='" + recent + "']/TotalRetailPrice"));
            // The 40-day-old order must be absent, while the recent order shows its retail total
            // of 20+10=30.
            Assert.Null(doc.SelectSingleNode("/OrderHistory/OrderHistoryItem[OrderID='" + old + "']"));
        }

        [Fact]
        public void CountsOfOrdersCountThoseOfThePeriodOrAll()
        {
            decimal inPeriod = Value(service.CountOfOrdersForPeriod(30), "//CountOfOrders");
            decimal all = Value(service.CountOfOrders(), "//CountOfOrders");
            // Adds one order a day old and one fifty days old: the 30-day count rises by one, the
            // all-time count by two.
            Db.NewOrder(conn, customer, Db.NewUser(conn, false), DateTime.Now.AddDays(-1));
            Db.NewOrder(conn, customer, Db.NewUser(conn, false), DateTime.Now.AddDays(-50));
            Assert.Equal(inPeriod + 1, Value(service.CountOfOrdersForPeriod(30), "//CountOfOrders"));
            Assert.Equal(all + 2, Value(service.CountOfOrders(), "//CountOfOrders"));
        }

        [Fact]
        public void CustomersGivesTheCustomerDetails()
        {
            var doc = service.Customers();
            // The customer created by the constructor is expected to report Bristol as its city.
            Assert.Equal("Bristol", doc.SelectSingleNode("/Customers/CustomerDetail[CustomerID='" + customer + "']/City").InnerText);
        }

        [Fact]
        public void OrderDetailsForOrderGiveProductPricesAndAnItemWithoutPricesAsZero()
        {
            int order = Db.NewOrder(conn, customer, Db.NewUser(conn, false), DateTime.Now);
            // Passing null for all three prices adds an item without prices, which the report must
            // show as 0 rather than leave empty.
            Db.NewItem(conn, order, null, null, null);
            var doc = service.OrderDetailsForOrder(order);
            string row = "/OrderHistory/OrderHistoryItem[OrderID='" + order + "']";
            // The product figures are expected as 20 and 1.5 on this order's row; the item prices
            // are compared as text so that the literal "0" is required, since Value would also
            // read a missing node as 0.
            Assert.Equal(20m, Value(doc, row + "/ProductRetailPrice"));
            Assert.Equal("1.5", doc.SelectSingleNode(row + "/LabourHours").InnerText);
            Assert.Equal("0", doc.SelectSingleNode(row + "/OrderItemCostPrice").InnerText);
            Assert.Equal("0", doc.SelectSingleNode(row + "/OrderItemRetailPrice").InnerText);
        }
    }
}
