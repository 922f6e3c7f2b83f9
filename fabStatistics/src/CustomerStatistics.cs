/*
 * Reads customer data from two reporting views over the connection held in the DataAccess base,
 * and returns it either as a DataSet or as an XmlDocument. Each read fills a new DataSet and
 * renames it, so the XML root and row elements always have fixed names.
 */
namespace fabStatistics
{
    using System.Data;
    using System.Xml;
    using System.Xml.Serialization;
    using System.Xml.XPath;
    using System.Xml.Xsl;
    using System.Data.SqlClient;
	using System.Web.Services;
    using fabDataAccess;

	/// <summary>
	/// Summary description for CustomerStatistics.
	/// </summary>
	public class CustomerStatistics : DataAccess
	{
		public CustomerStatistics()
		{
            InitDB();
			
		}

		
		public DataSet CustomerOrders
		{
			get
			{
				// GetCustomerOrders returns the filled DataSet typed as IXmlSerializable, so this
				// cast back to DataSet holds; every read of the property runs the query again.
				return (DataSet)GetCustomerOrders();
			}
		}

		
		/// <summary>
		/// GetCustomerOrders
		/// </summary>
		/// <returns></returns>
		private IXmlSerializable GetCustomerOrders() 
        {

			DataSet dsRet;

			SqlDataAdapter oAdapter = 
                new SqlDataAdapter("Select * from vw_Stats_CustomerOrderHistory", this.connFabOps);

            dsRet = new DataSet();

            oAdapter.Fill(dsRet);
            dsRet.DataSetName = "CustomerOrderHistory";
            dsRet.Tables[0].TableName="CustomerOrderHistoryItem";
            return dsRet;

        }
        public XmlDocument GetCustomers()
        {
            DataSet dsRet;
            string strSQLCommand = "Select * from vw_reporting_customerdetails";
            SqlDataAdapter oAdapter =
                    new SqlDataAdapter(strSQLCommand, connFabOps);
            XmlDataDocument oXMLDoc  = new XmlDataDocument();
			

            dsRet = new DataSet();
            oAdapter.Fill(dsRet);
            dsRet.DataSetName = "Customers";
            dsRet.Tables[0].TableName="CustomerDetail";
            // The document is parsed from the DataSet's XML text; when no rows come back, the
            // output is the Customers root element alone.
            oXMLDoc.LoadXml( dsRet.GetXml()); 
            return oXMLDoc;
        }
	}
}
