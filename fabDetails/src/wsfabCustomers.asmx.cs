/*
 * Holds the whole customer table in memory. The constructor fills dsCustomers once, CustomerList
 * turns it into a new XmlDataDocument on each read, and Refresh reloads it.
 */
using System.Data;
using System.Xml;
using System.Data.SqlClient;
using fabDataAccess;

namespace fabDetails
{
	public class Customers : DataAccess
	{

        DataSet dsCustomers = new DataSet();
        SqlDataAdapter sdaCustomers;

        public XmlDataDocument CustomerList {
            get {
                XmlDataDocument objDoc = new XmlDataDocument ();

                objDoc.LoadXml(dsCustomers.GetXml());

                return objDoc;
            }
        }

        private object LoadCustomerList () {

            sdaCustomers.Fill(dsCustomers);
           
            object obj = null;
            return obj;
        }

        public object Refresh() {

            // Clearing comes first because Fill on a DataSet with no keys appends rows. Without
            // it, each row would appear twice after a refresh.
            dsCustomers.Clear();

            sdaCustomers.Fill(dsCustomers);

            object obj = null;

            return obj;

            }


        public Customers() : base() {

            this.InitDB();
            sdaCustomers = new SqlDataAdapter ("select * from customer",connFabOps);            
            this.LoadCustomerList ();
		}
   }
}
