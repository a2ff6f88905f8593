namespace BRAVONIA.pages
{
    public partial class compmanagerchart
    {
        protected global::System.Web.UI.HtmlControls.HtmlForm form1;

        protected global::System.Web.UI.HtmlControls.HtmlGenericControl chartdiv;
    }
}
