/*
 * Form combining a tree view, a progress bar and Word command-bar buttons, with a worker Thread
 * reference and a checking flag as fields. Its shown logic advances the progress bar one step per
 * call. Its static constructor runs Word.Startup once, before the type is first used.
 */
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Threading;
using System.Windows.Forms;
using Word = Microsoft.Office.Interop.Word;
using Microsoft.Office.Interop.Word;

namespace WindowsFormsApplication1
{
    public partial class 试题重复检测 : Form
    {
        [DllImport("user32.dll")]
        private static extern bool GetCursorPos(out Point point);
        private int[] toolStripWidth = new int[15];
        private Microsoft.Office.Core.CommandBarButton oSplBtn;
        private Microsoft.Office.Core.CommandBarButton oHlightBtn;
        private Microsoft.Office.Core.CommandBarButton oPasteBtn;
        private Microsoft.Office.Core.CommandBarButton oOptimBtn;
        private Microsoft.Office.Core.CommandBarButton oFontBtn;
        private Microsoft.Office.Core.CommandBarButton oParaBtn;
        
        private bool blnInflated;
        private bool isFirst;
        private string[] strArrayType;
        private int nTypeCount;
        private DataView dataView1;
        private Thread th;
        private int[] toolStripPos;
        private Database db;
        private object oMissing;
        private string strPath;
        private bool isChecking;
        private string strCurrent;

        private IContainer components;
        private TreeView treeView1;
        private Button button1;
        private ContextMenuStrip contextMenuStrip1;
        private ToolStripMenuItem toolStripMenuItem10;
        private Win5 win5;
        private Button button4;
        private Button button5;
        private ToolStripMenuItem toolStripMenuItem16;
        private ToolStripSeparator toolStripSeparator2;
        private ToolStripMenuItem toolStripMenuItem17;
        private ToolStripMenuItem toolStripMenuItem18;
        private ImageList imageList1;
        private Label label1;
        private Label label2;
        private Label label3;
        private HelpProvider helpProvider1;
        private ProgressBar progressBar1;
        private ToolStripMenuItem toolStripMenuItem9;
        private ToolStripMenuItem toolStripMenuItem11;
        /// <summary>
        /// Fully qualified because the Word interop namespace imported above also declares a
        /// CheckBox type.
        /// </summary>
        private System.Windows.Forms.CheckBox checkBox1;
        private ToolTip toolTip1;

        /// <summary>
        /// Touches only the progress bar. Each call adds progressBar1.Step to Value and stops at
        /// Maximum: with Step 1 and Maximum 10 the bar fills after ten calls, and further calls
        /// leave it at 10.
        /// </summary>
        private void RefreshdgvList()
        {
            progressBar1.PerformStep();
        }
        static 试题重复检测()
        {
            Word.Startup();
        }
    }
}
