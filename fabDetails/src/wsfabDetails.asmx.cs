/*
 * Publishes the customer, cost calculator, user and order lookups as ASP.NET web methods. Each
 * call builds a new data object and discards it afterwards, so no state is kept between requests.
 * Customer and Customers query in their constructors, while Users, Orders and DataLists query when
 * a property or method is read. Some methods return XML as a string, and others return an
 * XmlDocument that the service serializes into the response.
 */
using System.ComponentModel;
using System.Web;
using System.Web.Services;
 
namespace fabDetails
{
	[WebService(Namespace="http://www.fenvilor.com/wsFabPurchaseDetails")]
	public class wsfabDetails : System.Web.Services.WebService
	{
		private System.ComponentModel.Container components = null;

		public wsfabDetails() 
		{
			InitializeComponent();
		}

		#region Component Designer generated code
		
		[System.Diagnostics.DebuggerStepThrough()]
		private void InitializeComponent()
		{
			components = new System.ComponentModel.Container();
		}

		protected override void Dispose( bool disposing )
		{
		}
		
		#endregion


        /// <summary>
        /// The customer is always loaded, but only a false bPrimaryOnly returns the address XML.
        /// Passing true returns null.
        /// </summary>
        [WebMethod]
        public string CustomerAddress (int iCustomerID, bool bPrimaryOnly) {

            string strCustDetail;
            fabDetails.Customer oCustAddr = new fabDetails.Customer (iCustomerID);
            if(bPrimaryOnly) {
                strCustDetail = null;
                }
            else   {
                strCustDetail = oCustAddr.CustomerAddresses.InnerXml;
            }
            return strCustDetail;
        }


        /// <summary>
        /// Works the same as CustomerAddress, except that the lookup matches on CustomerName
        /// through the name parameter.
        /// </summary>
        [WebMethod]
        public string CustomerAddressByName (string strCustomerName, bool bPrimaryOnly) {

            string strCustDetail;
            fabDetails.Customer oCustAddr = new fabDetails.Customer (strCustomerName);

            if(bPrimaryOnly) {
                strCustDetail = null;
            }
            else   {
                strCustDetail = oCustAddr.CustomerAddresses.InnerXml;
            }
            return strCustDetail;
        }


        /// <summary>
        /// Loads the full customer table and returns it as text. The document's InnerXml includes
        /// its root element.
        /// </summary>
        [WebMethod]
        public string Customers () {

            string strCustDetail;
            fabDetails.Customers oCustList = new fabDetails.Customers();
            strCustDetail = oCustList.CustomerList.InnerXml;
            return strCustDetail;
        }

        [WebMethod]
        public System.Xml.XmlDocument CostCalculatorTypes()
        {
            fabDetails.DataLists dtls = new fabDetails.DataLists();
            return dtls.CostCalculatorTypes;
        }


        [WebMethod]
        public System.Xml.XmlDocument Users () {

            fabDetails.Users oUserList = new fabDetails.Users();
            return oUserList.UserList;
        }

        [WebMethod]
        public System.Xml.XmlDocument AllUsers() {

            fabDetails.Users oUsers = new fabDetails.Users();
            System.Xml.XmlDocument oResult = oUsers.GetAllUsers();

            return oResult;
        }

        [WebMethod]
        public System.Xml.XmlDocument SalesUsers () {

            fabDetails.Users oUserList = new fabDetails.Users();
            return oUserList.SalesUserList;
        }


        /// <summary>
        /// Uses the Users indexer, so an unknown ID returns an empty UserDetails document rather
        /// than an error.
        /// </summary>
        [WebMethod]
        public System.Xml.XmlDocument UserDetail (string strUserID) {

            fabDetails.Users oUserList = new fabDetails.Users();
            return oUserList[strUserID];
         }

        [WebMethod]
        public System.Xml.XmlDocument SalesUserDetail (string strUserID) {

            fabDetails.Users oUserList = new fabDetails.Users();
            return oUserList.SalesUserDetails(strUserID);
        }


        /// <summary>
        /// Returns the same data as SalesUserDetail, but as OuterXml text for callers that want a
        /// plain string.
        /// </summary>
        [WebMethod]
        public string SalesUserDetailAsString (string strUserID) {

            fabDetails.Users oUserList = new fabDetails.Users();
            return oUserList.SalesUserDetails(strUserID).OuterXml;
            
        }

        [WebMethod]
        public System.Xml.XmlDocument Orders() {

            Orders OrderList = new fabDetails.Orders();
            return OrderList.OrderList;
        }

    }
}
