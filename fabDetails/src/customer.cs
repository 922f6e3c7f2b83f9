/*
 * Loads one customer's rows from vw_customeraddresses into a DataSet when the object is built,
 * looking them up by ID or by name, and exposes them as XML through CustomerAddresses. Each
 * constructor calls InitDB before its lookup, and that lookup hands connFabOps to its adapter.
 */
using System.Data;
using System.Data.SqlClient;
using System.Xml;
using fabDataAccess;

namespace fabDetails
{
	public class Customer: DataAccess
	{

		/// <summary>
		/// Builds a fresh document from the loaded rows on each read. With the default names the
		/// XML is a NewDataSet root holding one Table element per row, and a customer with no match
		/// gives only the empty root.
		/// </summary>
		public XmlDataDocument CustomerAddresses {
			get {
				XmlDataDocument objDoc = new XmlDataDocument ();
				objDoc.LoadXml(dsCustomer.GetXml());
				return objDoc;
			}
		}

		DataSet dsCustomer;
		SqlDataAdapter sdaCustomer;

		public Customer(int iCustomerID) : base() {
            this.InitDB();
			this.CustomerFromID(iCustomerID);
		}

		public Customer(string strCustomerName) : base() {
            this.InitDB();
            this.CustomerFromName(strCustomerName);
        }

		private void CustomerFromID(int iCustID) {

			dsCustomer = new DataSet();
			sdaCustomer = new SqlDataAdapter("Select * from vw_customeraddresses where CustomerID = @CustID",connFabOps);
			
			SqlCommand cmdTemp =	sdaCustomer.SelectCommand;

			cmdTemp.Parameters.Add("@CustID",SqlDbType.Int);
			cmdTemp.Parameters["@CustID"].Value = iCustID;
			cmdTemp = null;

			sdaCustomer.Fill(dsCustomer);

		}

		private void CustomerFromName(string strCustName) {

			dsCustomer = new DataSet();
			sdaCustomer = new SqlDataAdapter("Select * from vw_customeraddresses where CustomerName = @CustName",connFabOps);
			
			SqlCommand cmdTemp =	sdaCustomer.SelectCommand;

			cmdTemp.Parameters.Add("@CustName",SqlDbType.VarChar,50);
			cmdTemp.Parameters["@CustName"].Value = strCustName;
			cmdTemp = null;

			sdaCustomer.Fill(dsCustomer);

		}

	}
}
