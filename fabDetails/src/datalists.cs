/*
 * Reads every row of CostCalculatorType and returns it as XML. The root is CostCalculatorTypes,
 * with one CalcDetails element per row, and the query runs again on each read of the property.
 */
using System.Data;
using System.Data.SqlClient;
using System.Xml;
using fabDataAccess;

namespace fabDetails
{
	public class DataLists : DataAccess
	{
		public DataLists() : base()
		{
			this.InitDB();
		}

		public XmlDocument CostCalculatorTypes
		{
			get 
			{
				return this.GetCostCalculatorTypes();
			}
		}

		private XmlDocument GetCostCalculatorTypes()
		{
			DataSet ds;

			SqlDataAdapter objDA = new SqlDataAdapter("Select * from CostCalculatorType", this.connFabOps);

            ds= new DataSet();

            XmlDocument oXML = new XmlDocument ();

            objDA.Fill (ds, "CalcDetails");

            ds.DataSetName = "CostCalculatorTypes";

			oXML.LoadXml (ds.GetXml());

			return oXML;
		}
	}
}
