namespace NPOI
{
    public partial class _Default
    {
        protected global::System.Web.UI.HtmlControls.HtmlForm form1;

        protected global::MimeVex.Web.UI.Grid Grid1;
    }
}
