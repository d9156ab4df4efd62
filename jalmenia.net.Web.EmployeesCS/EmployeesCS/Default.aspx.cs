/*
 * Builds the page's form loader control at load time, fills it from the project settings, and adds
 * it to the page. OnInit attaches Page_Load before the Load event fires.
 */
using System;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Drawing;

using jalmenia.net.FormDatabase.WebLoader;
using jalmenia.net.Web.EmployeesCS;

namespace jalmenia.net.Web.EmployeesCS
{
    public class _Default : System.Web.UI.Page
    {
        protected WebLoader EmployeesWebLoader;

        private void Page_Load(object sender, EventArgs e)
        {
            // When the markup already declares a control bound to this field, it is not null, so
            // none of the settings below are applied to it.
            if (EmployeesWebLoader == null) {
                EmployeesWebLoader = new WebLoader();

                EmployeesWebLoader.DebugLevel = 1;
                EmployeesWebLoader.FormDatabaseName = Settings.ProjectName;
                EmployeesWebLoader.WebLoaderUrl = Settings.WebLoaderUrl;
                EmployeesWebLoader.FormWsdl = Settings.FormServer;
                EmployeesWebLoader.FormWsdlOperation = "GetFormSwf";
                EmployeesWebLoader.FormSize = new Size(554, 360);
                EmployeesWebLoader.FormName = "Employee";

                // The loader only renders after it joins the page's control tree.
                Controls.Add(EmployeesWebLoader);
            }
        }

        protected override void OnInit(EventArgs e)
        {
            // Wiring the Load handler here, during Init, ensures Page_Load is attached before the
            // page raises Load.
            InitializeComponent();
            base.OnInit(e);
        }

        private void InitializeComponent()
        {
            this.Load += new EventHandler(Page_Load);
        }
    }
}
