/*
 * Turns user lookups into XML documents: lists of all users, sales users or reporting users, and
 * one user's details by ID from either the general view or the sales view. Each public member
 * calls a method that builds an adapter on connFabOps, fills a DataSet, renames the dataset and
 * its one table, and loads the GetXml text into an XmlDocument. Nothing is cached, so every access
 * queries again. The constructor runs InitDB before any of these queries.
 */
using System.Data;
using System.Data.SqlClient;
using System.Web;
using System.Xml;
using fabDataAccess;


namespace fabDetails {
    public class Users : fabDataAccess.DataAccess {

        public XmlDocument UserList {
            get { return this.GetUserList(); }
        }

        public XmlDocument SalesUserList {
            get { return this.GetSalesUserList(); }
        }

        /// <summary>
        /// The IndexerName attribute exposes this indexer to other .NET languages as a property
        /// named UserDetails. In C# it is read as users[id].
        /// </summary>
        [System.Runtime.CompilerServices.IndexerName("UserDetails")]
        public XmlDocument this [string strUserID] {
            get { return this.GetUserDetails(strUserID);}
        }

        public XmlDocument SalesUserDetails (string strUserID) {
            return this.GetSalesUserDetails(strUserID);
        }

        private XmlDocument GetUserDetails (string strUserID) {

            DataSet ds;

			SqlDataAdapter objDA = new SqlDataAdapter ("Select * from vwUserLookup where userid = @UserID",connFabOps);

            ds= new DataSet();

            XmlDocument oXML = new XmlDocument ();

            // The ID is passed as a VarChar(20) parameter rather than placed in the SQL text. An
            // ID with no match gives a document holding only an empty UserDetails root.
            objDA.SelectCommand.Parameters.Add ("@UserID",SqlDbType.VarChar,20);
            objDA.SelectCommand.Parameters["@UserID"].Value = strUserID;
            objDA.Fill (ds);

            objDA = null;

            ds.DataSetName = "UserDetails";
            ds.Tables[0].TableName = "User";

			oXML.LoadXml (ds.GetXml());

            return oXML;

        }

        private XmlDocument GetSalesUserDetails (string strUserID) {

            DataSet ds;

			SqlDataAdapter objDA = new SqlDataAdapter ("Select * from vw_SalesUsers where Userid = @UserID",connFabOps);

            ds= new DataSet();

            XmlDocument oXML = new XmlDocument ();

            objDA.SelectCommand.Parameters.Add ("@UserID",SqlDbType.VarChar,20);
            objDA.SelectCommand.Parameters["@UserID"].Value = strUserID;
            objDA.Fill (ds);

            objDA = null;

            // Uses the same UserDetails/User names as GetUserDetails, so callers can read either
            // result with the same element paths.
            ds.DataSetName = "UserDetails";
            ds.Tables[0].TableName = "User";

			oXML.LoadXml (ds.GetXml());

            return oXML;

        }

        private XmlDocument GetUserList () {

            DataSet ds;

			SqlDataAdapter objDA = new SqlDataAdapter ("Select * from vwUserLookup",connFabOps);

            ds= new DataSet();

            XmlDocument oXML = new XmlDocument ();

            objDA.Fill (ds);

            ds.DataSetName = "Users";
            ds.Tables[0].TableName = "User";

			oXML.LoadXml (ds.GetXml());

            return oXML;

        }
        
        /// <summary>
        /// This lookup is public, unlike the others. It gives the same Users/User shape as
        /// GetUserList but reads vw_reporting_users.
        /// </summary>
        public XmlDocument GetAllUsers() {
			DataSet ds;

			SqlDataAdapter objDA = new SqlDataAdapter ("Select * from vw_reporting_users",connFabOps);

            ds= new DataSet();

            XmlDocument oXML = new XmlDocument ();

            objDA.Fill (ds);

            ds.DataSetName = "Users";
            ds.Tables[0].TableName = "User";

			oXML.LoadXml (ds.GetXml());

            return oXML;
        }


        private XmlDocument GetSalesUserList () {

            DataSet ds;

			SqlDataAdapter objDA = new SqlDataAdapter ("Select * from vw_SalesUsers",connFabOps);

            ds= new DataSet();

            XmlDocument oXML = new XmlDocument ();

            objDA.Fill (ds);

            ds.DataSetName = "SalesUsers";
            ds.Tables[0].TableName = "SalesUser";

			oXML.LoadXml (ds.GetXml());

            return oXML;

        }


        public Users () {

			this.InitDB();
		}

    }		
}
