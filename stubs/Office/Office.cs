// Stand-in for the Office interop assemblies (office.dll and Microsoft.Office.Interop.Word), which
// can't be had here: only the names 003_WindowsFormsApplication1 refers to, and no Office behind them.
namespace Microsoft.Office.Core
{
    /// <summary>A button of a Word command bar.</summary>
    public interface CommandBarButton
    {
    }
}

namespace Microsoft.Office.Interop.Word
{
}
