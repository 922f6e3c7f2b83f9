using System;
using System.ComponentModel;
using System.Web;
using System.Web.SessionState;

namespace fabDetails
{
    public class Global : System.Web.HttpApplication
    {
        private System.ComponentModel.Container components = null;

        public Global()
        {
            InitializeComponent();
        }

        #region Component Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        [System.Diagnostics.DebuggerStepThrough()]
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
        }
        #endregion

        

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
