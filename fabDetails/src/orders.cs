/*
 * Returns every row of vw_Orders_OrderLookup as XML, queried again from the database on each read
 * of OrderList.
 */
using System.Data;
using System.Data.SqlClient;
using System.Web;
using System.Xml;
using fabDataAccess;


namespace fabDetails {
    public class Orders : fabDataAccess.DataAccess {

        public XmlDocument OrderList {
            get { return this.GetOrderList(); }
        }

        private XmlDocument GetOrderList () {

            DataSet ds;

			SqlDataAdapter objDA = new SqlDataAdapter ("Select * from vw_Orders_OrderLookup",connFabOps);

            ds= new DataSet();

            XmlDocument oXML = new XmlDocument ();

            objDA.Fill (ds);

            ds.DataSetName = "OrderList";
            // Renaming the single filled table gives XML shaped like
            // <OrderList><Orders>...</Orders></OrderList>. With no rows the document is just the
            // empty OrderList root.
            ds.Tables[0].TableName = "Orders";

			oXML.LoadXml (ds.GetXml());

            return oXML;

        }

        public Orders () {

			this.InitDB();
		}

    }		
}
