/*
 * Declares the state, controls and helpers of a form. Its handlers close the form, switch to the
 * first tab page, reset the question position to 0 before calling ShowQuestion, and turn the help
 * button into an F1 keystroke. The static constructor calls Word.Startup() once before the form
 * type is first used, and the nested grid class does the same for itself. Alongside these sit
 * Win32 declarations for keyboard input, window placement and foreground handling, the RECT layout
 * that GetWindowRect fills, and a DataGridView subclass that makes scroll-bar visibility readable
 * from outside.
 */
using System;
using System.ComponentModel;
using System.Data;
using System.Data.OleDb;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using DataTable = System.Data.DataTable;

namespace WindowsFormsApplication1
{
    public partial class 单题处理 : Form
    {
        private Database MyConn;
        private int BelowCtrlH;
        private bool BlIsFirstOpen;
        private DataView BqueView;
        private int CurrentleFilterCtrlHeight;
        private int CurrentPosition;
        /// <summary>
        /// Holds Missing.Value, the object COM interop accepts in place of an omitted optional
        /// argument.
        /// </summary>
        private object EmptyMissing = Missing.Value;
        private string[] Style;
        private string[] StyleStr;
        private int[] StylesNum;
        private string TestFileID;
        private int TestPage;
        private int TestStartPage;
        private int TestTotalPage;
        private string TestTotalPageStr;
        private string XmlFilePath;
        private string openname;
        /// <summary>
        /// ShowWordID and BatchStr are static. Every instance of this form shares one value, and
        /// the value survives after an instance closes.
        /// </summary>
        public static int ShowWordID;
        public static string BatchStr;
        private bool BlIsChanged;
        private bool BlIsLoading;
        private bool BlShowAnswer;
        private bool BlIsSearch;
        private string[] QuestionTypes;

        private IContainer components;
        private Button Fcancel;
        private Button Fok;
        private Win1 WordWin;
        private Label Label1;
        private Label Label2;
        private Label Label3;
        private Label Label4;
        private Label Label5;
        private CheckBox CheckBox1;
        private TextBox TextBox1;
        private ComboBox ComboBox1;
        private Button Button1;
        private RadioButton RadioButton1;
        private RadioButton RadioButton2;
        private RadioButton RadioButton3;
        private RadioButton RadioButton4;
        private TreeView TreeView1;
        private TextBox TextBox2;
        private CheckBox CheckBox2;
        private MyDataGridView QuestionGrid;
        private CheckBox CheckBox3;
        private TabControl TabControl1;
        private TabPage TabPage1;
        private TabPage TabPage2;
        private Label Label6;
        private Label Label7;
        private Label Label8;
        private Label Label9;
        private Label Label10;
        private Label Label11;
        private Label Label12;
        private Button Button4;
        private Button Button5;
        private Button Button3;
        private Button Button2;
        private BindingNavigator BindingNavigator1;
        private ToolStripButton MoveFirstItem1;
        private ToolStripButton MovePreviousItem1;
        private ToolStripSeparator Separator1;
        private ToolStripTextBox PositionItem1;
        private ToolStripLabel CountItem1;
        private ToolStripSeparator Separator2;
        private ToolStripButton MoveNextItem1;
        private ToolStripButton MoveLastItem1;
        private ListBox ListBox1;
        private TextBox TextBox3;
        private CheckBox CheckBox4;
        private Label Label13;
        private BindingNavigator BindingNavigator2;
        private ToolStripButton MoveFirstItem2;
        private ToolStripButton MovePreviousItem2;
        private ToolStripSeparator Separator3;
        private ToolStripTextBox PositionItem2;
        private ToolStripLabel CountItem2;
        private ToolStripSeparator Separator4;
        private ToolStripButton MoveNextItem2;
        private ToolStripButton MoveLastItem2;
        private Button Button6;
        private ToolStripButton ToolStripButton1;
        private ToolStripButton ToolStripButton2;
        private HelpProvider HelpProvider1;
        private TreeView TreeView2;
        private ImageList ImageList1;
        private Button Button7;
        private ImageList ImageList2;
        private ToolTip ToolTip1;
        private CheckBox CheckBox5;
        private DataGridViewTextBoxColumn Column1;
        private DataGridViewTextBoxColumn Column2;
        private DataGridViewTextBoxColumn Column3;
        private DataGridViewTextBoxColumn Column4;
        private DataGridViewTextBoxColumn Column5;
        private CheckBox CheckBox6;
        private Button Button8;
        private Button Button9;
        private Button Button10;
        private RadioButton RadioButton5;
        private Button Button11;

        /// <summary>
        /// Runs once per process, before the first instance is created or any static member is
        /// used. If it throws, every later use of the form fails with a
        /// TypeInitializationException.
        /// </summary>
        static 单题处理()
        {
            Word.Startup();
        }

        private void Fcancel_Click(object sender, EventArgs e)
        {
            Close();
        }

        private void VistaForm_Activated(object sender, EventArgs e)
        {
        }

        private void FirstPage_Click(object sender, EventArgs e)
        {
            TabControl1.SelectedIndex = 0;
        }

        /// <summary>
        /// CurrentPosition is set to 0 first, so ShowQuestion runs after the position has been
        /// reset.
        /// </summary>
        private void FirstQuestion_Click(object sender, EventArgs e)
        {
            CurrentPosition = 0;
            ShowQuestion();
        }

        /// <summary>
        /// SendKeys.Send queues an F1 key press to the active window. Help is then requested
        /// through the same route as a real F1 press rather than handled in this method.
        /// </summary>
        private void VistaForm_HelpButtonClicked(object sender, CancelEventArgs e)
        {
            SendKeys.Send("{F1}");
        }

        /// <summary>
        /// Each call simulates a single key event. A complete key press needs one call with dwFlags
        /// 0 followed by one with the key-up flag; without the second call the key stays logically
        /// down.
        /// </summary>
        [DllImport("user32.dll", EntryPoint = "keybd_event")]
        private static extern void
            keybd_event(
                byte bVk, //定义被模拟的虚拟键的键码：对应BYTE vk；
                byte bScan, //定义被模拟的虚拟键的硬件扫描码：对应BYTE bScan;
                int dwFlags, //键动作的选项标志：可取值为：KEYEVENTF_EXTENDEDKEY（表示虚拟键值为扩展键）、KEYEVENTF_KEYUP（表示键松开），0（表示键按下）：对应DWORD dwFlags；
                int dwExtraInfo //指定与击键相关的附加的32位值，用GetMessageExtraInfo函数获得：对应DWORD dwExtraInfo
                );

        [DllImport("user32.dll", EntryPoint = "GetForegroundWindow", ExactSpelling = true,
            CharSet = CharSet.Auto)]
        private static extern IntPtr GetForegroundWindow();

        /// <summary>
        /// hWnd is declared as int here, so a window handle held as IntPtr must be narrowed, for
        /// example with ToInt32, before it is passed.
        /// </summary>
        [DllImport("user32.dll", EntryPoint = "MoveWindow")]
        private static extern bool
            MoveWindow(
                int hWnd, //要移动的窗口的句柄
                int x, //窗口左上角横座标
                int y, //窗口左上角纵座标
                int nWidth, //窗口的宽度
                int nHeight, //窗口的高度
                bool bRepaint //是否重画窗口
                );

        [DllImport("user32.dll", EntryPoint = "SetForegroundWindow")]
        public static extern bool SetForegroundWindow(IntPtr hWnd);

        [DllImport("user32.dll", EntryPoint = "GetWindowRect")]
        private static extern int GetWindowRect(IntPtr hwnd, out RECT lpRect);

        /// <summary>
        /// Takes thread identifiers such as those from GetCurrentThreadId and
        /// GetWindowThreadProcessId. Passing true links the two threads' input state and false
        /// unlinks it, so each attach needs a matching detach.
        /// </summary>
        [DllImport("user32.dll", EntryPoint = "AttachThreadInput")]
        private static extern IntPtr
            AttachThreadInput(
                IntPtr idAttach, //表示将要被附加到另一个线程的线程标识符
                IntPtr idAttachTo,
                bool fAttach //true为附加，false为分离
                );

        /// <summary>
        /// Passing IntPtr.Zero as lpdwProcessId requests only the thread identifier, which comes
        /// back as the return value.
        /// </summary>
        [DllImport("user32.dll", EntryPoint = "GetWindowThreadProcessId")]
        private static extern IntPtr
            GetWindowThreadProcessId(
                IntPtr hWnd,
                IntPtr lpdwProcessId
                );

        [DllImport("kernel32.dll", EntryPoint = "GetCurrentThreadId")]
        private static extern IntPtr GetCurrentThreadId();

        /// <summary>
        /// DataGridView exposes its scroll bars only to subclasses, through protected properties.
        /// This subclass republishes just their Visible state, as read-only properties.
        /// </summary>
        public class MyDataGridView : DataGridView
        {
            static MyDataGridView()
            {
                Word.Startup();
            }

            /// <summary>Gets whether the horizontal scroll bar is visible.</summary>
            public bool HorizontalScrollBarIsVisible
            {
                get { return HorizontalScrollBar.Visible; }
            }

            /// <summary>Gets whether the vertical scroll bar is visible.</summary>
            public bool VerticalScrollBarIsVisible
            {
                get { return VerticalScrollBar.Visible; }
            }
        }

        /// <summary>
        /// The field order must stay Left, Top, Right, Bottom, because GetWindowRect writes four
        /// consecutive 32-bit values into this sequentially laid-out struct. Width is Right minus
        /// Left and height is Bottom minus Top: a window from (100, 50) to (900, 650) is 800 by
        /// 600.
        /// </summary>
        private struct RECT
        {
            public int Left; //最左坐标
            public int Top; //最上坐标
            public int Right; //最右坐标
            public int Bottom; //最下坐标
        }
    }
}
