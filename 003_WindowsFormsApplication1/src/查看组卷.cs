/*
 * Form combining tree views, a data grid, tab pages and Word command-bar buttons with Win32
 * imports. The imports read the cursor position, a window's style bits, vertical scroll bar
 * geometry and the foreground window, and send raw window messages. The show-all button delegates
 * to LoadPaperList rather than loading data itself. The static constructor calls Word.Startup
 * once, before any instance is built or static member used, so all form code runs after it. RECT
 * and SCROLLBARINFO are the layouts GetScrollBarInfo fills in.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using Word = Microsoft.Office.Interop.Word;
using Microsoft.Office.Interop.Word;
using System.Runtime.CompilerServices;

namespace WindowsFormsApplication1
{
    public partial class 查看组卷 : Form
    {
        /// <summary>
        /// Returns the cursor position in screen coordinates, not client coordinates of this form.
        /// </summary>
        [DllImport("user32.dll")]
        private static extern bool GetCursorPos(out Point point);
        /// <summary>
        /// Sends a window message synchronously and returns the target's result; wParam and lParam
        /// are declared as 32-bit ints here.
        /// </summary>
        [DllImport("user32.dll")]
        private static extern int SendMessage(IntPtr hwnd, int wMsg, int wParam, int lParam);
        /// <summary>
        /// Reads the window attribute chosen by nIndex; with GWL_STYLE the result carries the WS_*
        /// style bits tested with the constants below.
        /// </summary>
        [DllImport("user32.dll")]
        private static extern long GetWindowLong(IntPtr hWnd, int nIndex);
        /// <summary>
        /// psbi.cbSize must be set to the struct's marshaled size before the call, or the call
        /// fails; SetLastError lets Marshal.GetLastWin32Error report the failure reason.
        /// </summary>
        [DllImport("user32.dll", SetLastError=true)]
        private static extern int GetScrollBarInfo(IntPtr hwnd, uint idObject, ref SCROLLBARINFO psbi);
        /// <summary>
        /// Returns the top-level window that has user input, which may belong to another process.
        /// </summary>
        [DllImport("user32.dll")]
        private static extern IntPtr GetForegroundWindow();
        private int[] toolStripWidth = new int[15];
        private int IntervalTimeSpan;
        private Microsoft.Office.Core.CommandBarButton oSplBtn;
        private Microsoft.Office.Core.CommandBarButton oHlightBtn;
        private Microsoft.Office.Core.CommandBarButton oPasteBtn;
        private Microsoft.Office.Core.CommandBarButton oOptimBtn;
        private Microsoft.Office.Core.CommandBarButton oFontBtn;
        private Microsoft.Office.Core.CommandBarButton oParaBtn;
        private Microsoft.Office.Core.CommandBarButton oBtnDifSpl;
        private const float scrollRegion = 12f;
        private bool _bLBtnDown;
        private bool _isSelectedRow;
        private bool blnMouseDown;
        private TreeNode clickNode;
        private object missingValue;
        private Point oPoint;
        /// <summary>
        /// Set when the window shows a horizontal scroll bar; test it as (style &amp; WS_HSCROLL)
        /// != 0 on the GetWindowLong result.
        /// </summary>
        private const int WS_HSCROLL = 0x100000;
        /// <summary>
        /// The same test for the vertical scroll bar bit.
        /// </summary>
        private const int WS_VSCROLL = 0x200000;
        /// <summary>
        /// Index passed to GetWindowLong to read the window style.
        /// </summary>
        private const int GWL_STYLE = -16;
        /// <summary>
        /// The Win32 object id -5 written as an unsigned value, so GetScrollBarInfo reports on the
        /// window's vertical scroll bar.
        /// </summary>
        private const uint OBJID_VSCROLL = 0xFFFFFFFB;
        private string strWarning;
        private long x;
        private int[] toolStripPos;
        private Database db;
        private string strPath;
        private object oMissing;
        private TreeNode dragNode;
        private int nRow;
        private int nCol;

        private IContainer components;
        private Win3 win3;
        private ContextMenuStrip contextMenuStrip1;
        private ToolStripMenuItem toolStripMenuItem1;
        private ToolStripMenuItem toolStripMenuItem2;
        private ToolStripMenuItem toolStripMenuItem3;
        private TreeView treeView1;
        private TabControl tabControl1;
        private TabPage tabPage1;
        private TabPage tabPage2;
        private TabPage tabPage3;
        private Button button4;
        private Button button3;
        private Button button2;
        private Button button7;
        private Button button8;
        private DataGridView dataGridView1;
        private Button button1;
        private ToolStripMenuItem toolStripMenuItem4;
        private Button button5;
        private SaveFileDialog saveFileDialog1;
        private ImageList imageList1;
        private Button button6;
        private TextBox textBox1;
        private Label label1;
        private TextBox textBox2;
        private Label label2;
        private TreeView treeView2;
        private HelpProvider helpProvider1;
        private TextBox textBox3;
        private Button button9;
        private Button button10;
        private Button button11;
        private Button button12;
        private DataGridViewTextBoxColumn Column1;
        private DataGridViewTextBoxColumn Column2;
        private DataGridViewTextBoxColumn Column3;
        private DataGridViewTextBoxColumn Column4;
        private ToolStripSeparator toolStripSeparator1;
        private ToolStripMenuItem toolStripMenuItem5;
        private ToolStripMenuItem toolStripMenuItem6;
        private TabPage tabPage4;
        private TextBox textBox4;
        private Button button13;
        private ToolTip toolTip1;
        private BindingNavigator bindingNavigator1;
        private ToolStripDropDownButton toolStripDropDownButton1;
        private ToolStripMenuItem toolStripMenuItem7;
        private ToolStripMenuItem toolStripMenuItem8;
        private ToolStripSeparator toolStripSeparator2;
        private ToolStripMenuItem toolStripMenuItem9;
        private ToolStripMenuItem toolStripMenuItem10;
        private ToolStripMenuItem toolStripMenuItem11;
        private ToolStripMenuItem toolStripMenuItem12;
        private ToolStripMenuItem toolStripMenuItem13;
        private ToolStripMenuItem toolStripMenuItem14;
        private ToolStripMenuItem toolStripMenuItem15;
        private ImageList imageList2;
        private ToolStripMenuItem toolStripMenuItem16;
        private Button button14;

        private void btnShowAll_Click(object sender, EventArgs e)
        {
            // Filtering and loading happen in LoadPaperList; this handler only supplies -1 for
            // each of its three parameters.
            LoadPaperList(-1, -1, -1);
        }

        private void 查看试题_Load(object sender, EventArgs e)
        {
        }

        static 查看组卷()
        {
            Word.Startup();
        }

        /// <summary>
        /// Field order Left, Top, Right, Bottom matches the Win32 RECT layout, which sequential
        /// marshaling depends on, so the fields must not be reordered.
        /// </summary>
        public struct RECT
        {
            public int Left;
            public int Top;
            public int Right;
            public int Bottom;
        }

        /// <summary>
        /// Mirrors the Win32 SCROLLBARINFO layout field for field; set cbSize to Marshal.SizeOf of
        /// this struct before passing it to GetScrollBarInfo.
        /// </summary>
        public struct SCROLLBARINFO
        {
            public int cbSize;
            public RECT rcScrollBar;
            public int dxyLineButton;
            /// <summary>
            /// Thumb start and end positions along the scroll bar; their difference is the thumb
            /// length.
            /// </summary>
            public int xyThumbTop;
            public int xyThumbBottom;
            public int reserved;
            /// <summary>
            /// Marshaled inline as six ints: index 0 is the scroll bar itself, 1 to 5 its arrow,
            /// page and thumb parts.
            /// </summary>
            [MarshalAs(UnmanagedType.ByValArray, SizeConst = 6)]
            public int[] rgstate;
        }
    }
}
