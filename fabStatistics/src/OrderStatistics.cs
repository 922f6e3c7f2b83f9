/*
 * Runs order reporting queries over the connection held in the DataAccess base and returns each
 * result as an XmlDocument. Every public method takes the same path: it builds a SqlDataAdapter
 * over one SELECT, binds a parameter where needed, and fills a new DataSet. It then renames the
 * DataSet to OrderHistory with rows named OrderHistoryItem, and parses the DataSet's XML into a
 * fresh document. The period methods count back iPeriod days from the server's current local time.
 * Callers see the same element names whichever query ran.
 */
namespace fabStatistics
{
    using System;
    using System.ComponentModel;
    using System.Data;
    using System.Xml;
    using System.Xml.Serialization;
    using System.Xml.XPath;
    using System.Xml.Xsl;
    using System.Data.SqlClient;
	using System.Web.Services;
    using fabDataAccess;

    /// <summary>
    ///    Summary description for OrderStatistics.
    /// </summary>
    public class OrderStatistics : DataAccess
    {
        public OrderStatistics()
        {
            // InitDB runs first because every query method passes connFabOps to its adapter.
            InitDB();
        }
        public XmlDocument GetOrdersForPeriodOfDays(int iPeriod)
        {
            DataSet dsRet;
            // Sums cost, wholesale and retail totals per customer and cost calculator for orders
            // created after @DateFrom. The COLLATE clause compares CostCalculator with
            // CostCalculatorType.Type under one collation. The inner join drops any order whose
            // CostCalculator has no matching type row.
            SqlDataAdapter oAdapter =
                    new SqlDataAdapter("SELECT od.CustomerID, od.CustomerName, od.CostCalculator, cct.Description AS CostCalculatorDescription, SUM(od.TotalCostPrice) AS TotalCostPrice, SUM(od.TotalWholeSalePrice) AS TotalWholesalePrice, SUM(od.TotalRetailPrice) AS TotalRetailPrice FROM (SELECT * FROM vw_reporting_OrderDetails WHERE DateCreated > @DateFrom) od INNER JOIN CostCalculatorType cct ON od.CostCalculator COLLATE SQL_Latin1_General_CP1_CI_AS = cct.Type GROUP BY od.CustomerID, od.CustomerName, od.CostCalculator, cct.Description", connFabOps);
            XmlDataDocument oXMLDoc  = new XmlDataDocument();
			            
            oAdapter.SelectCommand.Parameters.Add("@DateFrom", SqlDbType.SmallDateTime);
            // For iPeriod 7 called at noon, @DateFrom is noon seven days earlier; because the
            // WHERE uses >, an order stamped at exactly that minute is left out. A negative period
            // puts the date in the future. The value is sent as smalldatetime, which keeps only
            // whole minutes.
            oAdapter.SelectCommand.Parameters["@DateFrom"].Value = DateTime.Now.AddDays(-iPeriod);
            dsRet = new DataSet();
            oAdapter.Fill(dsRet);
            dsRet.DataSetName = "OrderHistory";
            // Fill creates a table even when no rows match, so Tables[0] exists; in that case
            // GetXml yields the OrderHistory root element alone.
            dsRet.Tables[0].TableName="OrderHistoryItem";
            // The document is built from the XML text, so it holds no link back to dsRet.
            oXMLDoc.LoadXml( dsRet.GetXml()); 
            return oXMLDoc;
        }
        public XmlDocument TotalOrdersForPeriodOfDays(int iPeriod)
        {
            DataSet dsRet;
            // Uses the same period filter as GetOrdersForPeriodOfDays, but groups totals by
            // CostCalculator only and makes no join, so orders of every calculator value are kept.
            SqlDataAdapter oAdapter =
                new SqlDataAdapter("SELECT CostCalculator, SUM(TotalCostPrice) AS TotalCostPrice, SUM(TotalWholeSalePrice) AS TotalWholesalePrice, SUM(TotalRetailPrice) AS TotalRetailPrice FROM (SELECT * FROM vw_reporting_OrderDetails WHERE DateCreated > @DateFrom) od GROUP BY CostCalculator ", connFabOps);
            XmlDataDocument oXMLDoc  = new XmlDataDocument();
			            
            oAdapter.SelectCommand.Parameters.Add("@DateFrom", SqlDbType.SmallDateTime);
            oAdapter.SelectCommand.Parameters["@DateFrom"].Value = DateTime.Now.AddDays(-iPeriod);
            dsRet = new DataSet();
            oAdapter.Fill(dsRet);
            dsRet.DataSetName = "OrderHistory";
            dsRet.Tables[0].TableName="OrderHistoryItem";
            oXMLDoc.LoadXml( dsRet.GetXml()); 
            return oXMLDoc;
        }
        public XmlDocument CountOfOrdersForPeriodOfDays(int iPeriod)
        {
            DataSet dsRet;
            // Returns exactly one row, CountOfOrders, which is 0 when no order falls in the
            // period; COUNT(OrderID) skips rows whose OrderID is null.
            SqlDataAdapter oAdapter =
                new SqlDataAdapter("SELECT COUNT(OrderID) AS CountOfOrders FROM (SELECT * FROM vw_reporting_OrderDetails WHERE DateCreated > @DateFrom) od", connFabOps);
            XmlDataDocument oXMLDoc  = new XmlDataDocument();
			            
            oAdapter.SelectCommand.Parameters.Add("@DateFrom", SqlDbType.SmallDateTime);
            oAdapter.SelectCommand.Parameters["@DateFrom"].Value = DateTime.Now.AddDays(-iPeriod);
            dsRet = new DataSet();
            oAdapter.Fill(dsRet);
            dsRet.DataSetName = "OrderHistory";
            dsRet.Tables[0].TableName="OrderHistoryItem";
            oXMLDoc.LoadXml( dsRet.GetXml()); 
            return oXMLDoc;
        }
        public XmlDocument CountOfOrders()
        {
            DataSet dsRet;
            // Computes the same count as CountOfOrdersForPeriodOfDays with no date filter, so it
            // covers every row of the view and takes no parameter.
            SqlDataAdapter oAdapter =
                new SqlDataAdapter("SELECT COUNT(OrderID) AS CountOfOrders FROM (SELECT * FROM vw_reporting_OrderDetails) od", connFabOps);
            XmlDataDocument oXMLDoc  = new XmlDataDocument();
			            
            dsRet = new DataSet();
            oAdapter.Fill(dsRet);
            dsRet.DataSetName = "OrderHistory";
            dsRet.Tables[0].TableName="OrderHistoryItem";
            oXMLDoc.LoadXml( dsRet.GetXml()); 
            return oXMLDoc;
        }
        public XmlDocument GetDetailedOrdersForPeriodOfDays(int iPeriod)
        {
            DataSet dsRet;
            // Lists individual orders after @DateFrom, oldest first, rather than totals.
            SqlDataAdapter oAdapter =
                    new SqlDataAdapter("SELECT OrderID, Description, CustomerID, CustomerName, FirstName, LastName, FullName, Email, CostCalculator, TotalCostPrice, TotalWholeSalePrice, TotalRetailPrice , DateCreated FROM vw_reporting_OrderDetails WHERE (DateCreated > @DateFrom) ORDER BY DateCreated ", connFabOps);
            XmlDataDocument oXMLDoc  = new XmlDataDocument();
			
			
            oAdapter.SelectCommand.Parameters.Add("@DateFrom", SqlDbType.SmallDateTime);
            oAdapter.SelectCommand.Parameters["@DateFrom"].Value = DateTime.Now.AddDays(-iPeriod);
            dsRet = new DataSet();
            oAdapter.Fill(dsRet);
            dsRet.DataSetName = "OrderHistory";
            dsRet.Tables[0].TableName="OrderHistoryItem";
            oXMLDoc.LoadXml( dsRet.GetXml()); 
            return oXMLDoc;
        }
        public XmlDocument GetOrderDetailsForOrderNumber(int iOrderNum)
        {
            DataSet dsRet;

            // Joins each item of one order to its product; an item whose ProductID has no Products
            // row is dropped, and an unknown order ID gives an empty OrderHistory document. ISNULL
            // turns missing item prices into 0, so those three elements appear in every row,
            // whereas GetXml omits null columns such as a missing product price.
            SqlDataAdapter oAdapter =
                new SqlDataAdapter("SELECT OrderItems.OrderID, OrderItems.Quantity, Products.ProductID, Products.Name, Products.Description, Products.CostPrice AS ProductCostPrice, Products.WholesalePrice AS ProductWholesalePrice, Products.RetailPrice AS ProductRetailPrice, Products.LabourHours, Products.WholesaleProfitPercentage, Products.RetailProfitPercentage, OrderItems.DateRequired, ISNULL(OrderItems.CostPrice, 0) AS OrderItemCostPrice, ISNULL(OrderItems.WholesalePrice, 0) AS OrderItemWholesalePrice, ISNULL(OrderItems.RetailPrice, 0) AS OrderItemRetailPrice FROM OrderItems INNER JOIN Products ON OrderItems.ProductID = Products.ProductID WHERE OrderItems.OrderID = @OrderID", connFabOps);
            XmlDataDocument oXMLDoc  = new XmlDataDocument();
			            
            oAdapter.SelectCommand.Parameters.Add("@OrderID", SqlDbType.Int);
            oAdapter.SelectCommand.Parameters["@OrderID"].Value = iOrderNum;

            dsRet = new DataSet();
            oAdapter.Fill(dsRet);
            dsRet.DataSetName = "OrderHistory";
            dsRet.Tables[0].TableName="OrderHistoryItem";
            oXMLDoc.LoadXml( dsRet.GetXml()); 
            return oXMLDoc;
        }
        public XmlDocument ValueOfOrdersForPeriodOfDays(int iPeriod)
        {
            DataSet dsRet;
            // Identical to TotalOrdersForPeriodOfDays except that the wholesale total is aliased
            // TotalWholeSalePrice, so its XML element name differs in case from the one that
            // method returns.
            SqlDataAdapter oAdapter =
                new SqlDataAdapter("SELECT CostCalculator, SUM(TotalCostPrice) AS TotalCostPrice, SUM(TotalWholeSalePrice) AS TotalWholeSalePrice, SUM(TotalRetailPrice) AS TotalRetailPrice FROM (SELECT * FROM vw_reporting_OrderDetails WHERE DateCreated > @DateFrom) od GROUP BY CostCalculator ", connFabOps);
            XmlDataDocument oXMLDoc  = new XmlDataDocument();
			            
            oAdapter.SelectCommand.Parameters.Add("@DateFrom", SqlDbType.SmallDateTime);
            oAdapter.SelectCommand.Parameters["@DateFrom"].Value = DateTime.Now.AddDays(-iPeriod);
            dsRet = new DataSet();
            oAdapter.Fill(dsRet);
            dsRet.DataSetName = "OrderHistory";
            dsRet.Tables[0].TableName="OrderHistoryItem";
            oXMLDoc.LoadXml( dsRet.GetXml()); 
            return oXMLDoc;
        }







    }
}
