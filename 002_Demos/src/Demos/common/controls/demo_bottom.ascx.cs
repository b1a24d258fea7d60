using System;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using System.IO;

namespace Demos.common.controls
{
	public partial class demo_bottom : System.Web.UI.UserControl
	{
		public string AboutText;
		public string AboutFile;
		public string DemoFolder;

		private void Page_Load(object sender, System.EventArgs e)
		{
			// Read in the HTML text from the "about.inc" file, and display it as HTML
			try
			{
				// The about.inc file is looked up in the same folder as the requested page. For
				// /a/b/page.aspx the path is /a/b/about.inc.
				AboutFile = Request.FilePath.Substring(0,Request.FilePath.LastIndexOf("/")+1)+"about.inc";
				// The stream is closed only on success, so if ReadToEnd throws, it is left for
				// finalisation.
				FileStream fs = new FileStream(MapPath(AboutFile), FileMode.Open, FileAccess.Read);
				StreamReader sr = new StreamReader(fs);
				AboutText = sr.ReadToEnd();
				fs.Close();

				// Every occurrence of "about.inc" in the physical path is removed, leaving the
				// folder path.
				DemoFolder = "<div>Full source code for this demo is located in the following folder:" +
					"<div class=\"demo-folder\">"+Server.MapPath(AboutFile).Replace("about.inc","")+"</div></div>"; 
			}
			catch
			{
				// Show error message if problems encountered reading the file
				AboutText = "<span><b class=\"red-orange\">Error:</b> \"about\" file could not be loaded.</span>";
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
