namespace fabStatistics
{
    using System;
    using 
System.Collections;
    using System.ComponentModel;
    using System.Web;
	using System.Web.SessionState;

	/// <summary>
	/// Summary description for Global.
	/// </summary>
	public class Global : System.Web.HttpApplication
	{
		private System.ComponentModel.Container components;

		public Global()
		{
			InitializeComponent();
		}	
		
    		//NOTE: The following procedure is required by the Web Forms Designer
    		//It can be modified using the Web Forms Designer.  
    		//Do not modify it using the code editor.
    		[System.Diagnostics.DebuggerStepThrough()]private void InitializeComponent()
    		{    
    			this.components = new System.ComponentModel.Container();
    		}

		public void Application_BeginRequest(Object sender, EventArgs e)
		{
		}
		

		public void Application_AuthenticateRequest(Object sender, EventArgs e)
		{
		}

		public void Application_Error(Object sender, EventArgs e)
		{
		}

	}
}
