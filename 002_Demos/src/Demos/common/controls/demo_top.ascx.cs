using System;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;

namespace Demos.common.controls
{
	public partial class demo_top : System.Web.UI.UserControl
	{
		protected string Root;

		private void Page_Load(object sender, System.EventArgs e)
		{
			// ApplicationPath is "/" at a site root, so the trailing slash is trimmed before building URLs.
			Root = Request.ApplicationPath.TrimEnd('/');

			// Breadcrumbs are set before the header, but the three steps do not depend on each
			// other.
			InitializeCss();
			InitializeBreadcrumbs();
			InitializeHeader();
		}

		private void InitializeCss()
		{
			// IE6 CSS overrides
			Css.Text = "<!--[if lt IE 7]><link rel=\"stylesheet\" type=\"text/css\" href=\""+Root+"/common/css/ie6-demos.css\" /><![endif]-->";
		}

		private void InitializeHeader()
		{
			// Lowercase root is the image folder, while Root stays the application path, without
			// its trailing slash, used for the home links.
			string root = Root + "/common/images/demos/";
			
			// Home
			home.Attributes.Add("onmouseover","this.src='"+root+"header-home-hover.png';");
			home.Attributes.Add("onmouseout","this.src='"+root+"header-home.png';");
			// Home and the logo both open the application root in the same window.
			home.Attributes.Add("onclick","window.open('"+Root+"/','_self');");
			home.Attributes.Add("title","Live Demos - Home");

			// Website
			website.Attributes.Add("onmouseover","this.src='"+root+"header-website-hover.png';");
			website.Attributes.Add("onmouseout","this.src='"+root+"header-website.png';");
			website.Attributes.Add("onclick","window.open('http://www.componentart.com/','_blank');");
			website.Attributes.Add("title","ComponentArt.com");

			// Logo
			ca_logo.Attributes.Add("onmouseover","this.src='"+root+"header-logo-hover.png';");
			ca_logo.Attributes.Add("onmouseout","this.src='"+root+"header-logo.png';");
			ca_logo.Attributes.Add("onclick","window.open('"+Root+"/','_self');");
			ca_logo.Attributes.Add("title","Live Demos - Home");
		}

		private void InitializeBreadcrumbs()
		{
			// Set the breadcrumbs separator to a chevron image
			string separator = "<img src='"+Root+"/common/images/navigation/chevron-breadcrumb.png' width='5' height='6' alt='&gt;' title='&gt;' />";
			Breadcrumbs.BreadcrumbsSeparatorString = separator;

			// Make sure that the "Control" nodes never become the final selected node. If a "Control" node is final,
			// then select the first available child.
			if(Breadcrumbs.SelectedNode!=null)
			{
				// This assumes a "Control" node has a child that itself has a child; if either
				// level is empty, indexing throws.
				if(Breadcrumbs.SelectedNode.Value == "Control")
				{
					MimeVex.Web.UI.SiteMapNode node = Breadcrumbs.SelectedNode.Nodes[0].Nodes[0];
					Breadcrumbs.SelectedNode = node;
				}
			}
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
