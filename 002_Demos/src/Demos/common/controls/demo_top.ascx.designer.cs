namespace Demos.common.controls
{
	public partial class demo_top
	{
		protected global::MimeVex.Web.UI.SiteMap Breadcrumbs;

		protected global::System.Web.UI.WebControls.Image ca_logo;

		protected global::System.Web.UI.WebControls.Image home;

		protected global::System.Web.UI.WebControls.Image website;

		protected global::System.Web.UI.WebControls.Literal Css;
	}
}
