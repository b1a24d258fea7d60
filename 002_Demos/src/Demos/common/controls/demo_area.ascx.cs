using System;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;

namespace Demos.common.controls
{
	public partial class demo_area : System.Web.UI.UserControl
	{
		public string Xml;
		public string Logo;
		public string Name;

		private void Page_Load(object sender, System.EventArgs e)
		{
			// Initialize control-specific attributes
			System.Web.UI.UserControl parent = (System.Web.UI.UserControl)this.Parent;
			// The parent must be a UserControl, or the cast throws, and it must carry the
			// SiteMapFile, ProductLogo and DemoName attributes.
			Xml = parent.Attributes["SiteMapFile"];
			// Underscores become dashes and .gif becomes .png. For example, "grid_logo.gif"
			// becomes "grid-logo.png".
			Logo = parent.Attributes["ProductLogo"].Replace("_","-");
			Logo = Logo.Replace(".gif",".png");
			Name = parent.Attributes["DemoName"];
			ProductImage.ImageUrl = "~/common/images/demos/"+Logo;
			DemoNav.SiteMapXmlFile = "~/common/xml/"+Xml;
			// The previous and next links are read after the site map file is assigned, so they
			// come from that file.
			LinkPrevious.NavigateUrl = DemoNav.PreviousUrl;
			LinkNext.NavigateUrl = DemoNav.NextUrl;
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
