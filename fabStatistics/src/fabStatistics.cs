namespace fabStatistics
{
    using System.ComponentModel;
    using System.Diagnostics;
    using System.Web;
    using System.Web.Services;
    using System.Xml;
    using System.Xml.XPath;
    using System.Xml.Xsl;
    using System.Xml.Serialization;
    using fabDataAccess;
	// Fenvilor statistics services
	[WebService(Namespace="http://www.fenvilor.com/wsFabStatistics")]
	public class fabStatistics : System.Web.Services.WebService
    {
        private System.ComponentModel.Container components;

        public fabStatistics()
        {
            //CODEGEN: This call is required by the ASP.NET Web Services Designer

            InitializeComponent();
        }

        [DebuggerStepThrough()]private void InitializeComponent()           //Required by the Web Services Designer
        {
        }

        protected override void Dispose(bool disposing)   //Required by the Web Services Designer
        {
        }

		/**/   /***************************************************************/
		/**/  /*   Returns a valid XML document of the customers' orders     */
		/**/ /*****************************************************************/
		[WebMethod]
		public XmlDocument CustomerOrdersXML()
		{
            CustomerStatistics customerStatistics = new CustomerStatistics();
            XmlDataDocument xmlDoc = new XmlDataDocument();
            XmlDocument xmlRet = new XmlDocument();
            xmlDoc.LoadXml(customerStatistics.CustomerOrders.GetXml());
            xmlRet.LoadXml(xmlDoc.InnerXml);
            return xmlRet;
		}

        /**/   /***************************************************************/
        /**/  /*   Returns the XML of the customers' orders as a string      */
        /**/ /*****************************************************************/
        [WebMethod]
        public string CustomerOrders()
        {
            CustomerStatistics customerStatistics = new CustomerStatistics();
            return customerStatistics.CustomerOrders.GetXml();
        }

        /**/   /***************************************************************/
        /**/  /*   Returns a valid XML document of the cost of orders       */
        /**/ /*****************************************************************/
        [WebMethod]
        public XmlDocument OrdersForPeriod(int iPeriod)
        {
            OrderStatistics orderStatistics = new OrderStatistics();
            return orderStatistics.GetOrdersForPeriodOfDays(iPeriod);
        }

        /**/   /***************************************************************/
        /**/  /*   Returns a valid XML document of the cost of orders       */
        /**/ /*****************************************************************/
        [WebMethod]
        public XmlDocument TotalOrdersForPeriod(int iPeriod)
        {
            OrderStatistics orderStatistics = new OrderStatistics();
            return orderStatistics.TotalOrdersForPeriodOfDays(iPeriod);
        }

        /**/   /***************************************************************/
        /**/  /*   Returns a valid XML document of the cost of orders       */
        /**/ /*****************************************************************/
        [WebMethod]
        public XmlDocument DetailedOrdersForPeriod(int iPeriod)
        {
            OrderStatistics orderStatistics = new OrderStatistics();
            return orderStatistics.GetDetailedOrdersForPeriodOfDays(iPeriod);
        }

        /**/   /***************************************************************/
        /**/  /*   Returns a valid XML document of the count of orders      */
        /**/ /*****************************************************************/
        [WebMethod]
        public XmlDocument CountOfOrdersForPeriod(int iPeriod)
        {
            OrderStatistics orderStatistics = new OrderStatistics();
            return orderStatistics.CountOfOrdersForPeriodOfDays(iPeriod);
        }

        /**/   /***************************************************************/
        /**/  /*   Returns a valid XML document of the count of orders      */
        /**/ /*****************************************************************/
        [WebMethod]
        public XmlDocument CountOfOrders()
        {
            OrderStatistics orderStatistics = new OrderStatistics();
            return orderStatistics.CountOfOrders();
        }

        /**/   /***************************************************************/
        /**/  /*   Returns a valid XML document of the cost of orders       */
        /**/ /*****************************************************************/
        [WebMethod]
        public XmlDocument ValueOfOrdersForPeriod(int iPeriod)
        {
            OrderStatistics orderStatistics = new OrderStatistics();
            return orderStatistics.ValueOfOrdersForPeriodOfDays(iPeriod);
        }

        /**/   /***************************************************************/
        /**/  /*   Returns a valid XML document of the customers            */
        /**/ /*****************************************************************/
        [WebMethod]
        public XmlDocument Customers()
        {
            CustomerStatistics customerStatistics = new CustomerStatistics();
            return customerStatistics.GetCustomers();
        }

        /**/   /***************************************************************/
        /**/  /*   Returns a valid XML document of the items of an order    */
        /**/ /*****************************************************************/
        [WebMethod]
        public XmlDocument OrderDetailsForOrder(int iOrderID)
        {
            OrderStatistics orderStatistics = new OrderStatistics();
            return orderStatistics.GetOrderDetailsForOrderNumber(iOrderID);
        }



    }
}
