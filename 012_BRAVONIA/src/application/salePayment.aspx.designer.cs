namespace BRAVONIA.application
{
    public partial class salePayment
    {
        protected global::System.Web.UI.HtmlControls.HtmlForm form1;
    }
}
