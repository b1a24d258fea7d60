namespace Demos.common.controls
{
	public partial class demo_area
	{
		protected global::MimeVex.Web.UI.NavBar DemoNav;

		protected global::System.Web.UI.WebControls.HyperLink LinkPrevious;

		protected global::System.Web.UI.WebControls.HyperLink LinkNext;

		protected global::System.Web.UI.WebControls.Image ProductImage;
	}
}
