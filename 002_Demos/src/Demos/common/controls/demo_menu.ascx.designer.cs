namespace Demos.common.controls
{
	public partial class demo_menu
	{
		protected global::MimeVex.Web.UI.Menu DemoMenu;
	}
}
