/*
 * Builds the controls of the question bank and paper forms and holds handlers that read the SQLite
 * database through Database.Query. Most forms only set a title and a cancel or close button. The
 * browse, single-question, paper-list, transfer and duplicate-check forms query the Question, Bank
 * and Paper tables to fill lists, grids or trees. Duplicate checking runs on a background thread
 * and passes every control change back to the UI thread with Invoke.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.IO;
using System.Threading;
using System.Windows.Forms;

// Designer code of the forms: only the controls the code uses or that carry its handlers, and the
// methods the handlers call.
namespace WindowsFormsApplication1
{
    public partial class 关于
    {
        public 关于() { InitializeComponent(); }

        private void InitializeComponent()
        {
            XShapeButton5 = new Button { Text = "确定", Location = new Point(120, 120), Size = new Size(75, 25) };
            XShapeButton1 = new Button { Text = "取消", Location = new Point(205, 120), Size = new Size(75, 25) };
            XShapeButton5.Click += XShapeButton6_Click;
            XShapeButton1.Click += XShapeButton1_Click;
            Text = "关于";
            ClientSize = new Size(300, 160);
            Controls.AddRange(new Control[] { XShapeButton5, XShapeButton1 });
        }
    }

    public partial class 注册
    {
        public 注册() { InitializeComponent(); }

        private void InitializeComponent()
        {
            XShapeButton2 = new Button { Text = "取消", Location = new Point(205, 120), Size = new Size(75, 25) };
            XShapeButton2.Click += YellowButton1_Click;
            Text = "注册";
            ClientSize = new Size(300, 160);
            Controls.Add(XShapeButton2);
        }
    }

    public partial class 压缩数据库
    {
        public 压缩数据库() { InitializeComponent(); }

        private void InitializeComponent()
        {
            XShapeButton1 = new Button { Text = "退出程序", Location = new Point(120, 120), Size = new Size(75, 25) };
            YellowButton1 = new Button { Text = "取消", Location = new Point(205, 120), Size = new Size(75, 25) };
            XShapeButton1.Click += XShapeButton1_Click;
            YellowButton1.Click += YellowButton1_Click;
            Text = "压缩数据库";
            ClientSize = new Size(300, 160);
            Controls.AddRange(new Control[] { XShapeButton1, YellowButton1 });
        }
    }

    public partial class BatchExport
    {
        public BatchExport() { InitializeComponent(); }

        private void InitializeComponent()
        {
            Load += BatchExport_Load;
            Text = "批量导出试卷";
            ClientSize = new Size(400, 300);
        }
    }

    public partial class 批量保存
    {
        public 批量保存() { InitializeComponent(); }

        private void InitializeComponent()
        {
            Fcancel = new Button { Text = "取消", Location = new Point(205, 120), Size = new Size(75, 25) };
            Fcancel.Click += Fcancel_Click;
            Text = "批量保存";
            ClientSize = new Size(300, 160);
            Controls.Add(Fcancel);
        }
    }

    public partial class 删除试题
    {
        public 删除试题() { InitializeComponent(); }

        private void InitializeComponent()
        {
            button2 = new Button { Text = "取消", Location = new Point(205, 120), Size = new Size(75, 25) };
            button2.Click += button2_Click;
            Text = "删除试题";
            ClientSize = new Size(300, 160);
            Controls.Add(button2);
        }
    }

    public partial class 整合设置
    {
        public 整合设置() { InitializeComponent(); }

        private void InitializeComponent()
        {
            button2 = new Button { Text = "取消", Location = new Point(205, 120), Size = new Size(75, 25) };
            button2.Click += button2_Click;
            Text = "整合设置";
            ClientSize = new Size(300, 160);
            Controls.Add(button2);
        }
    }

    public partial class 系统设置
    {
        public 系统设置() { InitializeComponent(); }

        private void InitializeComponent()
        {
            HelpButton = true;
            MaximizeBox = false;
            MinimizeBox = false;
            HelpButtonClicked += 系统设置_HelpButtonClicked;
            Text = "系统设置";
            ClientSize = new Size(300, 160);
        }
    }

    public partial class 观看放映
    {
        public 观看放映() { InitializeComponent(); }

        private void InitializeComponent()
        {
            HelpButton = true;
            MaximizeBox = false;
            MinimizeBox = false;
            HelpButtonClicked += 观看放映_HelpButtonClicked;
            Text = "观看放映";
            ClientSize = new Size(300, 160);
        }
    }

    public partial class 试题浏览
    {
        private void InitializeComponent()
        {
            Db = new Database();
            ComboBox1 = new ComboBox { Location = new Point(10, 10), Size = new Size(360, 21) };
            Button2 = new Button { Text = "刷新路径", Location = new Point(380, 9), Size = new Size(80, 23) };
            ListView1 = new ListView { Location = new Point(10, 70), Size = new Size(450, 120), View = View.List, MultiSelect = false };
            Win41 = new Win4 { ReadOnly = true, Location = new Point(10, 195), Size = new Size(450, 75) };
            BindingNavigator1 = new BindingNavigator(false) { Dock = DockStyle.None, Location = new Point(10, 40) };
            APreview = new ToolStripButton { Text = "预览" };
            BindingNavigator1.Items.Add(APreview);
            Button1 = new Button { Text = "取消", Location = new Point(385, 280), Size = new Size(75, 25) };
            Button2.Click += RefreshPath_Click;
            ComboBox1.SelectedIndexChanged += ComboBox1_SelectedIndexChanged;
            APreview.Click += APreview_Click;
            Button1.Click += Cancel_Click;
            ListView1.MouseDoubleClick += Item_MouseDoubleClick;
            HelpButton = true;
            MaximizeBox = false;
            MinimizeBox = false;
            HelpButtonClicked += 试题浏览_HelpButtonClicked;
            Text = "试题浏览";
            ClientSize = new Size(470, 315);
            Controls.AddRange(new Control[] { ComboBox1, Button2, BindingNavigator1, ListView1, Win41, Button1 });
        }

        /// <summary>
        /// ListView1 lists the questions of the banks in the chosen folder.
        /// </summary>
        private void ComboBox1_SelectedIndexChanged(object sender, EventArgs e)
        {
            ListView1.Items.Clear();
            // The chosen folder is bound as @p0, so only questions whose bank lies in that folder
            // are listed, in ID order. The list is cleared first so switching folders does not mix
            // results.
            foreach (DataRow row in Db.Query("SELECT Question.Content FROM Question JOIN Bank ON Bank.ID = Question.BankID "
                + "WHERE Bank.Folder = @p0 ORDER BY Question.ID", ComboBox1.Text).Rows)
            {
                ListView1.Items.Add(Convert.ToString(row[0]));
            }
        }

        /// <summary>
        /// 预览：所选试题显示在 Win41 中。
        /// </summary>
        private void APreview_Click(object sender, EventArgs e)
        {
            // With nothing selected, Win41 keeps its previous text.
            if (ListView1.SelectedItems.Count > 0)
            {
                Win41.Text = ListView1.SelectedItems[0].Text;
            }
        }

        /// <summary>
        /// 刷新文件所在的路径：ComboBox1 列出各题库文件所在的文件夹，并选中第一个。
        /// </summary>
        private void 刷新文件所在的路径(object sender, EventArgs e)
        {
            ComboBox1.Items.Clear();
            foreach (DataRow row in Db.Query("SELECT DISTINCT Folder FROM Bank ORDER BY Folder").Rows)
            {
                ComboBox1.Items.Add(row[0]);
            }
            // Setting SelectedIndex raises SelectedIndexChanged, which fills ListView1 for the
            // first folder.
            if (ComboBox1.Items.Count > 0)
            {
                ComboBox1.SelectedIndex = 0;
            }
        }
    }

    public partial class 单题处理
    {
        public 单题处理() { InitializeComponent(); }

        private void InitializeComponent()
        {
            MyConn = new Database();
            TabControl1 = new TabControl { Location = new Point(10, 10), Size = new Size(560, 330) };
            TabPage1 = new TabPage("试题");
            TabPage2 = new TabPage("筛选");
            TabControl1.TabPages.AddRange(new[] { TabPage1, TabPage2 });
            WordWin = new Win1 { ReadOnly = true, Location = new Point(5, 5), Size = new Size(540, 120) };
            QuestionGrid = new MyDataGridView { Location = new Point(5, 130), Size = new Size(540, 160), ReadOnly = true, AllowUserToAddRows = false,
                SelectionMode = DataGridViewSelectionMode.FullRowSelect };
            TabPage1.Controls.AddRange(new Control[] { WordWin, QuestionGrid });
            BindingNavigator1 = new BindingNavigator(false) { Dock = DockStyle.None, Location = new Point(10, 345) };
            MoveFirstItem1 = new ToolStripButton { Text = "首页" };
            BindingNavigator1.Items.Add(MoveFirstItem1);
            BindingNavigator2 = new BindingNavigator(false) { Dock = DockStyle.None, Location = new Point(200, 345) };
            MoveFirstItem2 = new ToolStripButton { Text = "第一题" };
            BindingNavigator2.Items.Add(MoveFirstItem2);
            Fcancel = new Button { Text = "关闭", Location = new Point(495, 345), Size = new Size(75, 25) };
            MoveFirstItem1.Click += FirstPage_Click;
            MoveFirstItem2.Click += FirstQuestion_Click;
            Fcancel.Click += Fcancel_Click;
            Activated += VistaForm_Activated;
            HelpButton = true;
            MaximizeBox = false;
            MinimizeBox = false;
            HelpButtonClicked += VistaForm_HelpButtonClicked;
            Text = "单题处理";
            ClientSize = new Size(580, 380);
            Controls.AddRange(new Control[] { TabControl1, BindingNavigator1, BindingNavigator2, Fcancel });
        }

        /// <summary>
        /// 显示 CurrentPosition 处的试题：题库中按编号排列的试题装入列表，选中该行，题目显示在 WordWin 中。
        /// </summary>
        private void ShowQuestion()
        {
            // The question list is queried once and cached in BqueView. Later calls only move the
            // selection, so rows added to the database afterwards stay unseen while BqueView is
            // set.
            if (BqueView == null)
            {
                BqueView = MyConn.Query("SELECT ID, Type, Content, Answer, Score FROM Question ORDER BY ID").DefaultView;
                QuestionGrid.DataSource = BqueView;
            }
            // An out-of-range position, such as -1 or 0 on an empty table, returns without
            // touching the grid or WordWin.
            if (CurrentPosition < 0 || CurrentPosition >= BqueView.Count)
            {
                return;
            }
            QuestionGrid.ClearSelection();
            QuestionGrid.Rows[CurrentPosition].Selected = true;
            WordWin.Text = Convert.ToString(BqueView[CurrentPosition]["Content"]);
        }
    }

    public partial class 搜索试题
    {
        public 搜索试题() { InitializeComponent(); }

        private void InitializeComponent()
        {
            button2 = new Button { Text = "取消", Location = new Point(205, 120), Size = new Size(75, 25) };
            button2.Click += btnCancel_Click;
            Text = "搜索试题";
            ClientSize = new Size(300, 160);
            Controls.Add(button2);
        }
    }

    public partial class 查看组卷
    {
        public 查看组卷() { InitializeComponent(); }

        private void InitializeComponent()
        {
            db = new Database();
            dataGridView1 = new DataGridView { Location = new Point(10, 10), Size = new Size(460, 200), ReadOnly = true, AllowUserToAddRows = false,
                AutoGenerateColumns = false, RowHeadersVisible = false };
            Column1 = new DataGridViewTextBoxColumn { HeaderText = "编号", DataPropertyName = "ID", Width = 50 };
            Column2 = new DataGridViewTextBoxColumn { HeaderText = "试卷", DataPropertyName = "Name", Width = 200 };
            Column3 = new DataGridViewTextBoxColumn { HeaderText = "学期", DataPropertyName = "Term", Width = 60 };
            Column4 = new DataGridViewTextBoxColumn { HeaderText = "日期", DataPropertyName = "Created", Width = 100 };
            dataGridView1.Columns.AddRange(new DataGridViewColumn[] { Column1, Column2, Column3, Column4 });
            button1 = new Button { Text = "显示全部", Location = new Point(395, 220), Size = new Size(75, 25) };
            button1.Click += btnShowAll_Click;
            Load += 查看试题_Load;
            Text = "查看组卷";
            ClientSize = new Size(480, 255);
            Controls.AddRange(new Control[] { dataGridView1, button1 });
        }

        /// <summary>
        /// 列出试卷：科目、年级、学期为 -1 时不限。
        /// </summary>
        private void LoadPaperList(int subjectID, int gradeID, int term)
        {
            // Each filter has the form (@pN = -1 OR column = @pN), so -1 turns it off. For
            // example, (3, -1, -1) lists every paper of subject 3.
            dataGridView1.DataSource = db.Query("SELECT ID, Name, Term, Created FROM Paper WHERE (@p0 = -1 OR SubjectID = @p0) "
                + "AND (@p1 = -1 OR GradeID = @p1) AND (@p2 = -1 OR Term = @p2) ORDER BY ID", subjectID, gradeID, term);
        }
    }

    public partial class 转移试题
    {
        public 转移试题()
        {
            InitializeComponent();
            // Each bank's node keeps its ID in Tag, which ajn reads later.
            foreach (DataRow row in database.Query("SELECT ID, Name FROM Bank ORDER BY ID").Rows)
            {
                sourceTreeView.Nodes.Add(new TreeNode(Convert.ToString(row["Name"])) { Tag = row["ID"] });
            }
        }

        private void InitializeComponent()
        {
            database = new Database();
            sourceTreeView = new TreeView { Location = new Point(10, 10), Size = new Size(180, 220), HideSelection = false };
            targetTreeView = new TreeView { Location = new Point(210, 10), Size = new Size(180, 220), HideSelection = false };
            cancelButton = new Button { Text = "取消", Location = new Point(315, 240), Size = new Size(75, 25) };
            sourceTreeView.AfterSelect += TreeView_AfterSelect;
            cancelButton.Click += CancelButton_Click;
            HelpButton = true;
            MaximizeBox = false;
            MinimizeBox = false;
            HelpButtonClicked += HelpButton_Clicked;
            Text = "转移试题";
            ClientSize = new Size(400, 275);
            Controls.AddRange(new Control[] { sourceTreeView, targetTreeView, cancelButton });
        }

        /// <summary>
        /// 为所选的题库填写目标：其余各题库。
        /// </summary>
        private void ajn()
        {
            targetTreeView.Nodes.Clear();
            // A node must be selected in sourceTreeView. Its Tag is bound as @p0, so the source
            // bank never appears among the targets. The target list is rebuilt on each call.
            foreach (DataRow row in database.Query("SELECT ID, Name FROM Bank WHERE ID <> @p0 ORDER BY ID", sourceTreeView.SelectedNode.Tag).Rows)
            {
                targetTreeView.Nodes.Add(new TreeNode(Convert.ToString(row["Name"])) { Tag = row["ID"] });
            }
        }
    }

    public partial class 试题重复检测
    {
        public 试题重复检测() { InitializeComponent(); }

        private void InitializeComponent()
        {
            db = new Database();
            treeView1 = new TreeView { Location = new Point(10, 10), Size = new Size(280, 100) };
            progressBar1 = new ProgressBar { Location = new Point(10, 120), Size = new Size(200, 20), Step = 10 };
            button1 = new Button { Text = "检测", Location = new Point(215, 118), Size = new Size(75, 25) };
            button1.Click += button1_Click;
            Text = "试题重复检测";
            ClientSize = new Size(300, 160);
            Controls.AddRange(new Control[] { treeView1, progressBar1, button1 });
        }

        /// <summary>
        /// 检测：在线程 th 上逐题检查，试题内容与另一题相同的列入 treeView1。
        /// </summary>
        private void button1_Click(object sender, EventArgs e)
        {
            // isChecking stops a second click from starting another thread. It is reset only at
            // the end of CheckRepeats, on the UI thread.
            if (isChecking)
            {
                return;
            }
            isChecking = true;
            treeView1.Nodes.Clear();
            progressBar1.Value = 0;
            th = new Thread(CheckRepeats) { IsBackground = true };
            th.Start();
        }

        private void CheckRepeats()
        {
            // The query runs on the worker thread. Every control access below goes through Invoke,
            // which waits until the UI thread has run it.
            DataTable questions = db.Query("SELECT ID, Content FROM Question ORDER BY ID");
            Invoke(new MethodInvoker(delegate
            {
                progressBar1.Maximum = questions.Rows.Count;
                progressBar1.Step = 1;
            }));
            // Groups IDs by exact content text. For example, contents A, B, A for IDs 1, 2, 3 give
            // A → [编号 1, 编号 3] and B → [编号 2].
            var byContent = new Dictionary<string, List<string>>();
            foreach (DataRow row in questions.Rows)
            {
                string content = Convert.ToString(row["Content"]);
                if (!byContent.ContainsKey(content))
                {
                    byContent[content] = new List<string>();
                }
                byContent[content].Add("编号 " + row["ID"]);
                Invoke(new MethodInvoker(RefreshdgvList));
            }
            Invoke(new MethodInvoker(delegate
            {
                foreach (KeyValuePair<string, List<string>> repeat in byContent)
                {
                    // Only content shared by two or more questions is listed, as one parent node
                    // with a child node per ID. In the example above, only A appears.
                    if (repeat.Value.Count > 1)
                    {
                        treeView1.Nodes.Add(new TreeNode(repeat.Key, repeat.Value.ConvertAll(id => new TreeNode(id)).ToArray()));
                    }
                }
                // isChecking is reset in the same Invoke, after the tree is filled, so a new check
                // can start only once the results are shown.
                isChecking = false;
            }));
        }
    }

    public partial class 导出试卷设置
    {
        public 导出试卷设置() { InitializeComponent(); }

        private void InitializeComponent()
        {
            button2 = new Button { Text = "取消", Location = new Point(205, 120), Size = new Size(75, 25) };
            button2.Click += button2_Click;
            Text = "导出试卷设置";
            ClientSize = new Size(300, 160);
            Controls.Add(button2);
        }
    }
}
