/*
 * Declares an empty page class that adds no members or behavior to System.Web.UI.Page.
 */
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using DBUnitity;
using System.Security.Cryptography;


namespace BRAVONIA
{
    public class _Default : System.Web.UI.Page
    {
    }
}
