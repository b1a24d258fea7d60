using System;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;

namespace Demos.common.controls
{
	public partial class demo_menu : System.Web.UI.UserControl
	{
		protected string Root;
		
		private void Page_Load(object sender, System.EventArgs e)
		{
			// Initialize control-specific attributes
			Root = Request.ApplicationPath;
			// The menu is rendered from its item with id "Home".
			DemoMenu.RenderRootItemId = "Home";

			// Enable Select-Free Zone if Multipage
			string path = Request.FilePath.ToLower();
			// Matching is done on the lowercased path, so the casing of the URL does not matter.
			if(path.IndexOf("demos_control-specific/multipage")>-1)
				DemoMenu.OverlayWindowedElements = true;
		}

		override protected void OnInit(EventArgs e)
		{
			//
			// CODEGEN: This call is required by the ASP.NET Web Form Designer.
			//
			InitializeComponent();
			base.OnInit(e);
		}

		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.Load += new System.EventHandler(this.Page_Load);
		}
	}
}
