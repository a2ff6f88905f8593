/*
 * Declares the question-browsing form. It keeps a database helper, a data view and a table for the
 * question grid, paper and question counts, and a shared page size of ten. It also keeps flags
 * that track edits to a question's body and answer, print preview, and whether work was saved.
 * Further fields hold cursor coordinates, Office command-bar buttons and an untyped
 * current-document reference, and Win32 imports read the cursor and read or set the foreground
 * window. The handlers shown are thin: cancel sets the dialog result, refresh and double-click
 * reuse other handlers, help sends F1, and a static constructor calls Word.Startup once before
 * first use.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Microsoft.Office.Core;
using System.Runtime.InteropServices;

namespace WindowsFormsApplication1
{
    /// <summary>
    /// 试题浏览 的摘要说明。
    /// </summary>
    public partial class 试题浏览 : System.Windows.Forms.Form
    {
        int[] K1, K2;

        Database Db;//数据库操作类变量。
        /// <summary>
        /// A DataView filters and sorts the rows of the table it wraps without changing that table.
        /// </summary>
        private System.Data.DataView MyDataView;
        private System.Data.DataTable MyQuestionGrid;
        private int PapersNum;
        private int QuesNum;
        //定义每页显示的试题个数的静态变量
        public static int PageSize = 10;
        //是否查询试卷的题库
        private string CurrentTree;  //储存CurrentTree删除数据的参数

        private bool IsHitTest = false;//是否截图
        //编辑试题的容器
        private bool QuestionBodyChanged = false;
        private string QuestionFile;
        /// <summary>
        /// Together with QuestionBodyChanged, records separately whether the answer was edited, so
        /// each part can be seen as changed on its own; both start false.
        /// </summary>
        private bool QuestionAnswerChanged = false;

        //预览的容器
        private bool IsPrintPreview = false;
        //已保存，这样关闭的时候不再提示保存
        private bool IsSaved = false;

        /// <summary>
        /// Typed as object, so members of the current document can be reached only after a cast or
        /// through late binding.
        /// </summary>
        private object MyCurrentDocument;

        //光标的坐标
        int X;
        int Y;
        System.Drawing.Point mp;// 当前坐标

        object MissingValue;

        /// <summary>
        /// Keeping these Office command-bar buttons in fields keeps their references reachable for
        /// the life of the form, which COM event handlers attached to them depend on.
        /// </summary>
        CommandBarButton SaveToFile;
        CommandBarButton New;
        CommandBarButton Del;
        CommandBarButton Mod;
        CommandBarButton Exit;
        bool Activated;

        private System.ComponentModel.IContainer components = null;

        private Win4 Win41;
        private System.Windows.Forms.TreeView TreeView1;
        private System.Windows.Forms.ContextMenuStrip ContextMenuStrip1;
        private System.Windows.Forms.ToolStripMenuItem ToolStripMenuItem1;
        private System.Windows.Forms.ToolStripMenuItem ToolStripMenuItem2;
        private System.Windows.Forms.ToolStripMenuItem ToolStripMenuItem3;
        private System.Windows.Forms.ToolStripMenuItem ToolStripMenuItem4;
        private System.Windows.Forms.ToolStripMenuItem ToolStripMenuItem5;
        private System.Windows.Forms.ToolStripButton ToolStripButton1;
        private System.Windows.Forms.ToolStripButton ToolStripButton2;
        private System.Windows.Forms.ToolStripSeparator ToolStripSeparator1;
        private System.Windows.Forms.ToolStripTextBox ToolStripTextBox1;
        private System.Windows.Forms.ToolStripLabel ToolStripLabel1;
        private System.Windows.Forms.ToolStripSeparator ToolStripSeparator2;
        private System.Windows.Forms.ToolStripButton ToolStripButton3;
        private System.Windows.Forms.ToolStripButton ToolStripButton4;
        private System.Windows.Forms.BindingNavigator BindingNavigator1;
        private System.Windows.Forms.ToolStripButton ToolStripButton5;
        private System.Windows.Forms.ToolStripButton ToolStripButton6;
        private System.Windows.Forms.ToolStripSeparator ToolStripSeparator3;
        private System.Windows.Forms.ToolStripTextBox ToolStripTextBox2;
        private System.Windows.Forms.ToolStripLabel ToolStripLabel2;
        private System.Windows.Forms.ToolStripSeparator ToolStripSeparator4;
        private System.Windows.Forms.ToolStripButton ToolStripButton7;
        private System.Windows.Forms.ToolStripButton ToolStripButton8;
        private System.Windows.Forms.ToolStripButton ToolStripButton9;
        private System.Windows.Forms.ComboBox ComboBox1;
        private System.Windows.Forms.Button Button2;
        private System.Windows.Forms.Label Label11;
        private System.Windows.Forms.ImageList ImageList1;
        private System.Windows.Forms.HelpProvider HelpProvider1;
        private System.Windows.Forms.ToolStripSeparator ToolStripSeparator5;
        private System.Windows.Forms.ToolStripButton ToolStripButton10;
        private System.Windows.Forms.ToolStripButton ToolStripButton11;
        private System.Windows.Forms.Button Button1;
        private System.Windows.Forms.ToolTip ToolTip1;
        private System.Windows.Forms.ToolStripButton ToolStripButton12;
        private System.Windows.Forms.ToolStripButton ToolStripButton13;
        private System.Windows.Forms.ToolStripButton APreview;
        private System.Windows.Forms.TabControl TabControl1;
        private System.Windows.Forms.TabPage TabPage3;
        private System.Windows.Forms.DataGridView DataGridView1;
        private System.Windows.Forms.DataGridView DataGridView2;
        private System.Windows.Forms.DataGridView DataGridView3;
        private System.Windows.Forms.DataGridViewTextBoxColumn Column1;
        private System.Windows.Forms.DataGridViewTextBoxColumn Column2;
        private System.Windows.Forms.DataGridViewTextBoxColumn Column3;
        private System.Windows.Forms.DataGridViewTextBoxColumn Column4;
        private System.Windows.Forms.ListView ListView1;
        private System.Windows.Forms.Panel Panel1;
        private System.Windows.Forms.ToolStripButton ToolStripButton14;
        private System.Windows.Forms.ToolStripButton ToolStripButton15;

        /// <summary>
        /// Win32 call that fills lpPoint with the cursor position in screen coordinates and returns
        /// false on failure.
        /// </summary>
        [DllImport("user32.dll")]
        private static extern bool GetCursorPos(out Point lpPoint);

        #region 更改窗体的置顶属性
        //判定窗口是否最前面
        [DllImport("user32.dll", EntryPoint = "GetForegroundWindow", ExactSpelling = true, CharSet = CharSet.Auto)]
        private static extern IntPtr GetForegroundWindow();

        //该函数将创建指定窗口的线程设置到前台，并且激活该窗口。键盘输入转向该窗口，并为用户改各种可视的记号。
        //系统给创建前台窗口的线程分配的权限稍高于其他线程
        [DllImportAttribute("user32.dll", EntryPoint = "SetForegroundWindow")]
        public static extern bool SetForegroundWindow(IntPtr hWnd);

        #endregion

        #region 窗体代码
        /// <summary>
        /// Builds the controls through InitializeComponent and sets no other field, so Db, the data
        /// view and the document reference stay null until later code assigns them. Until then, the
        /// flags keep their declared values.
        /// </summary>
        public 试题浏览()
        {
            //
            // Windows 窗体设计器支持所必需的
            //
            InitializeComponent();

        }

        /// <summary>
        /// When the form was shown with ShowDialog, setting DialogResult to Cancel closes it and
        /// makes ShowDialog return Cancel; nothing is saved here.
        /// </summary>
        private void Cancel_Click(object sender, System.EventArgs e)
        {
            DialogResult = System.Windows.Forms.DialogResult.Cancel;
        }

        /// <summary>
        /// Delegates to the path-refresh handler with Button2 as sender and null event args, so
        /// that handler must not read its EventArgs and always sees Button2, whichever control was
        /// clicked.
        /// </summary>
        private void RefreshPath_Click(object sender, System.EventArgs e)
        {
            刷新文件所在的路径(Button2, null);
        }

        /// <summary>
        /// Simulates F1 for the help provider; e.Cancel stays false, so the default help-button
        /// behaviour also runs.
        /// </summary>
        private void 试题浏览_HelpButtonClicked(object sender, System.ComponentModel.CancelEventArgs e)
        {
            System.Windows.Forms.SendKeys.Send("{F1}");
        }

        /// <summary>
        /// Routes a double-click through APreview's Click handling instead of repeating the preview
        /// logic; the mouse button and position in e are ignored.
        /// </summary>
        private void Item_MouseDoubleClick(object sender, System.Windows.Forms.MouseEventArgs e)
        {
            APreview.PerformClick();
        }
        /// <summary>
        /// Runs once, before the first instance is created or any static member such as PageSize is
        /// accessed, so Word.Startup precedes any use of this form.
        /// </summary>
        static 试题浏览()
        {
            Word.Startup();
        }
    }
    #endregion
}
