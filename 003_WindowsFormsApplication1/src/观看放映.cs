/*
 * Declares the show-viewing form as a partial Windows Forms class. Its state covers a database
 * helper, a data view, a count of records already displayed, a zoom rate, the selected list value,
 * text and XML storage paths and a query symbol. It also has a public static starting question ID,
 * initially 1, that every instance shares and other classes can read. It imports Win32 functions
 * to read the cursor position, read and change window styles, remove system-menu items, check and
 * force the foreground window (including attaching thread input), read window titles and
 * synthesize key presses. A help handler sends F1, and a static constructor calls Word.Startup
 * once before first use.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Text;
using Microsoft.Office.Interop;
using System.Runtime.InteropServices;

namespace WindowsFormsApplication1
{
    /// <summary>
    /// 观看放映 的摘要说明。
    /// </summary>
    public partial class 观看放映 : System.Windows.Forms.Form
    {
        //数据库操作类变量。
        private Database Db;

        //数据库数据视图
        private System.Data.DataView MyDataView;

        //开始放映的题目ID
        public static int ShowQueTH = 1;
        //定义已经显示的记录的数量
        int NumberDisplayed;

        //应用程序的缩放比例
        float ZoomRate;

        //ListBox中选中的值
        int SelectValue;


        //定义存储路径
        string TxTpath;//文本存储路径
        /// <summary>
        /// Storage path for XML data, kept beside the text storage path; like every string field
        /// here it is null until assigned.
        /// </summary>
        string XmlPath;

        /// <summary>
        /// Declared as object and not initialized here, so it holds null until code assigns it.
        /// </summary>
        object MissingValue;

        string CurrentTree;//查询用的符号

        /// <summary>
        /// Container for non-visual components; disposing it disposes every component that was
        /// added to it.
        /// </summary>
        System.ComponentModel.IContainer components;
        private System.Windows.Forms.HelpProvider HelpProvider1;
        private Win8 Win81;
        private System.Windows.Forms.ToolStripContainer ToolStripContainer1;
        private System.Windows.Forms.ToolStrip ToolStrip1;
        private System.Windows.Forms.ToolStripButton ToolStripButton1;
        private System.Windows.Forms.ToolStripButton ToolStripButton2;
        private System.Windows.Forms.ToolStripButton ToolStripButton3;
        private System.Windows.Forms.ToolStripButton ToolStripButton4;
        private System.Windows.Forms.ToolStripButton ToolStripButton5;
        /// <summary>
        /// A BindingNavigator moves through the records of the binding source it is attached to,
        /// and does nothing until its BindingSource property is set.
        /// </summary>
        private System.Windows.Forms.BindingNavigator BindingNavigator1;
        private System.Windows.Forms.ToolStripButton ToolStripButton6;
        private System.Windows.Forms.ToolStripLabel ToolStripLabel1;
        private System.Windows.Forms.ToolStripLabel ToolStripLabel2;
        private System.Windows.Forms.ToolStripButton ToolStripButton7;
        private System.Windows.Forms.ToolStripSeparator ToolStripSeparator1;
        private System.Windows.Forms.ToolStripSeparator ToolStripSeparator2;
        private System.Windows.Forms.ToolStripSeparator ToolStripSeparator3;
        private System.Windows.Forms.ToolStripButton ToolStripButton8;
        private System.Windows.Forms.ToolStripButton ToolStripButton9;
        private System.Windows.Forms.ToolStripComboBox ToolStripComboBox1;
        private System.Windows.Forms.Panel Panel1;
        private System.Windows.Forms.ToolStripButton ToolStripButton10;
        private System.Windows.Forms.ToolStripButton ToolStripButton11;
        /// <summary>
        /// A TrackBar's Value is an int limited to the range from its Minimum to its Maximum.
        /// </summary>
        private System.Windows.Forms.TrackBar TrackBar1;

        //获取光标位置
        [DllImport("user32.dll")]
        private static extern bool GetCursorPos(out Point lpPoint);

        //----------------常量
        /// <summary>
        /// 系统参数
        /// </summary>
        /// <param name="hWnd"></param>
        /// <param name="nIndex"></param>
        /// <returns></returns>
        [DllImport("user32.dll", CharSet = CharSet.Auto)]
        public static extern int GetWindowLong(System.Runtime.InteropServices.HandleRef hWnd, int nIndex);
        /// <summary>
        /// 系统参数
        /// </summary>
        /// <param name="hWnd"></param>
        /// <param name="nIndex"></param>
        /// <param name="dwNewLong"></param>
        /// <returns></returns>
        [DllImport("user32.dll", CharSet = CharSet.Auto)]
        public static extern IntPtr SetWindowLong(System.Runtime.InteropServices.HandleRef hWnd, int nIndex, int dwNewLong);

        //返回SystemMenu菜单整体
        [DllImport("user32.dll")]
        public static extern IntPtr GetSystemMenu(IntPtr hWnd, bool bRevert);
        //删除单个菜单项
        [DllImport("user32.dll")]
        public static extern bool DeleteMenu(IntPtr hMenu, int nPosition, int wFlags);
        //该函数将创建指定窗口的线程设置到前台，并且激活该窗口。键盘输入转向该窗口，并为用户改各种可视的记号。
        //系统给创建前台窗口的线程分配的权限稍高于其他线程
        [DllImport("user32.dll")]
        private static extern bool SetForegroundWindow(IntPtr hWnd);
        //将线程附着到另一个线程
        [DllImport("user32.dll")]
        private static extern IntPtr AttachThreadInput(IntPtr idAttach, IntPtr idAttachTo, bool fAttach);
        //返回特定窗口的ID
        [DllImport("user32.dll")]
        private static extern IntPtr GetWindowThreadProcessId(IntPtr hWnd, IntPtr lpdwProcessId);
        //返回调用线程的线程ID
        [DllImport("kernel32.dll")]
        private static extern IntPtr GetCurrentThreadId();

        //------------判定窗口位于哪个位置的函数
        //判定窗口是否最前面
        [DllImport("user32.dll", EntryPoint = "GetForegroundWindow", ExactSpelling = true, CharSet = CharSet.Auto)]
        private static extern IntPtr GetForegroundWindow();

        //判断窗口标题
        [DllImport("user32.dll")]
        private static extern int GetWindowText(IntPtr hWnd, StringBuilder text, int count);

        //系统程序调用的命令
        [System.Runtime.InteropServices.DllImportAttribute("user32.dll", EntryPoint = "keybd_event")]
        public static extern void keybd_event(Byte bVk, Byte bScan, int dwFlags, int dwExtraInfo);//4

        /// <summary>
        /// Simulates F1 so the help provider answers for the focused control; e.Cancel stays false,
        /// so the default help-button behaviour also runs.
        /// </summary>
        private void 观看放映_HelpButtonClicked(object sender, System.ComponentModel.CancelEventArgs e)
        {
            // SendKeys sends to the active application, which is this form right after its help
            // button is clicked.
            System.Windows.Forms.SendKeys.Send("{F1}");
        }

        /// <summary>
        /// Runs once, before the first instance is created or any static member such as ShowQueTH
        /// is accessed, so Word.Startup precedes any use of this form type.
        /// </summary>
        static 观看放映()
        {
            Word.Startup();
        }
    }
}
