/*
 * Drives the WindowsFormsApplication1 forms in-process by clicking their controls and reading
 * private fields through reflection. WithDialogs starts a Windows Forms timer before an action.
 * While a modal loop pumps messages, the timer hands each modal form that opened after the start
 * to an answer callback exactly once, which closes it or clicks one of its buttons. The tests then
 * check dialog results, list contents and disposal. The duplicate-check test works on a temporary
 * copy of the question database, so its inserted row does not reach the shipped questions.db.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using WindowsFormsApplication1;
using Xunit;

public class ExamTests
{
    /// <summary>
    /// Reads a private instance field by name. A wrong name makes GetField return null, so the test
    /// fails with a NullReferenceException.
    /// </summary>
    static T Field<T>(object o, string name)
    {
        return (T)o.GetType().GetField(name, BindingFlags.Instance | BindingFlags.NonPublic).GetValue(o);
    }

    static void Click(object form, string button)
    {
        Field<Button>(form, button).PerformClick();
    }

    /// <summary>Runs action while a timer answers each modal form that opens with answer.</summary>
    static void WithDialogs(Action<Form> answer, Action action)
    {
        // Forms already open are recorded first, so only dialogs opened by the action get
        // answered.
        var known = new HashSet<Form>(Application.OpenForms.Cast<Form>());
        // A Windows Forms timer ticks only while messages are pumped, which a modal ShowDialog
        // loop does. The timer is disposed once the action returns.
        using (var timer = new Timer { Interval = 100 })
        {
            timer.Tick += (s, e) =>
            {
                foreach (Form f in Application.OpenForms.Cast<Form>().Where(f => f.Modal && !known.Contains(f)).ToList())
                {
                    // A form is marked known before it is answered, so a later tick does not
                    // answer it twice.
                    known.Add(f);
                    answer(f);
                }
            };
            timer.Start();
            action();
        }
    }

    static ToolStripItem MenuItem(Form main, string text)
    {
        // Searches only the first level of drop-down items under each top menu; Single fails if no
        // item, or more than one, has this text.
        return main.MainMenuStrip.Items.Cast<ToolStripMenuItem>().SelectMany(m => m.DropDownItems.Cast<ToolStripItem>()).Single(i => i.Text == text);
    }

    [Fact]
    public void EveryMenuEntryOpensItsScreen()
    {
        var main = new 主窗口();
        main.Show();
        var opened = new List<string>();
        var items = main.MainMenuStrip.Items.Cast<ToolStripMenuItem>().SelectMany(m => m.DropDownItems.Cast<ToolStripItem>()).ToList();
        // Every menu item opens a modal form; the answer records its type name and closes it, so
        // the list follows menu order.
        WithDialogs(f => { opened.Add(f.GetType().Name); f.Close(); }, () => items.ForEach(i => i.PerformClick()));
        Assert.Equal(new[] { "试题浏览", "单题处理", "搜索试题", "删除试题", "转移试题", "试题重复检测", "批量保存", "压缩数据库",
            "查看组卷", "观看放映", "BatchExport", "整合设置", "导出试卷设置", "系统设置", "注册", "关于" }, opened);
        // Closing each screen must leave the main window alive, unlike the compact-database exit
        // below.
        Assert.False(main.IsDisposed);
        main.Close();
    }

    [Fact]
    public void ExitProgramInCompactDatabaseEndsTheProgram()
    {
        var main = new 主窗口();
        main.Show();
        // XShapeButton1 in 压缩数据库 returns Abort (see the next test), and here that closes and
        // disposes the main window.
        WithDialogs(f => Click(f, "XShapeButton1"), () => MenuItem(main, "压缩数据库").PerformClick());
        Assert.True(main.IsDisposed);
    }

    [Fact]
    public void OkAndCancelButtonsSetTheDialogResult()
    {
        // Each case pairs a freshly built form, the button that is clicked once the form is shown
        // modally, and the DialogResult that ShowDialog must return.
        var cases = new (Form form, string button, DialogResult result)[]
        {
            (new 关于(), "XShapeButton5", DialogResult.OK), (new 关于(), "XShapeButton1", DialogResult.Cancel),
            (new 注册(), "XShapeButton2", DialogResult.Cancel), (new 压缩数据库(), "YellowButton1", DialogResult.Cancel),
            (new 压缩数据库(), "XShapeButton1", DialogResult.Abort), (new 批量保存(), "Fcancel", DialogResult.Cancel),
            (new 删除试题(), "button2", DialogResult.Cancel), (new 整合设置(), "button2", DialogResult.Cancel),
            (new 搜索试题(), "button2", DialogResult.Cancel), (new 导出试卷设置(), "button2", DialogResult.Cancel),
            (new 试题浏览(), "Button1", DialogResult.Cancel), (new 转移试题(), "cancelButton", DialogResult.Cancel),
        };
        foreach (var c in cases)
        {
            DialogResult shown = DialogResult.None;
            WithDialogs(f => Click(f, c.button), () => shown = c.form.ShowDialog());
            Assert.Equal(c.result, shown);
        }
    }

    [Fact]
    public void QuestionBrowserListsTheChosenFolderAndPreviewsOnDoubleClick()
    {
        var form = new 试题浏览();
        form.Show();
        // Button2 fills ComboBox1 with three bank paths and the list with one item per question;
        // the next line checks those three paths.
        Click(form, "Button2");
        var paths = Field<ComboBox>(form, "ComboBox1");
        Assert.Equal(new object[] { "题库/初一数学", "题库/初一语文", "题库/初二物理" }, paths.Items.Cast<object>());
        var list = Field<ListView>(form, "ListView1");
        Assert.Equal(3, list.Items.Count);

        // Choosing the second path reloads the list with that bank's single question.
        paths.SelectedIndex = 1;
        Assert.Equal(new[] { "“床前明月光”的下一句是____。" }, list.Items.Cast<ListViewItem>().Select(i => i.Text));
        list.Items[0].Selected = true;
        // OnMouseDoubleClick is protected, so it is called by reflection to simulate a
        // double-click on the selected item, which shows its text in Win41.
        typeof(ListView).GetMethod("OnMouseDoubleClick", BindingFlags.Instance | BindingFlags.NonPublic)
            .Invoke(list, new object[] { new MouseEventArgs(MouseButtons.Left, 2, 5, 5, 0) });
        Assert.Equal("“床前明月光”的下一句是____。", Field<Win4>(form, "Win41").Text);
        form.Close();
    }

    [Fact]
    public void SingleQuestionShowsTheFirstQuestionAndFirstPage()
    {
        var form = new 单题处理();
        form.Show();
        var tabs = Field<TabControl>(form, "TabControl1");
        tabs.SelectedIndex = 1;
        // The first navigator item of BindingNavigator1 returns from tab 1 to tab 0.
        Field<BindingNavigator>(form, "BindingNavigator1").Items[0].PerformClick();
        Assert.Equal(0, tabs.SelectedIndex);

        // BindingNavigator2's first item moves to the first question, shown in WordWin and
        // selected in the five-row grid.
        Field<BindingNavigator>(form, "BindingNavigator2").Items[0].PerformClick();
        Assert.StartsWith("3 + 4 × 2 = ?", Field<Win1>(form, "WordWin").Text);
        var grid = Field<DataGridView>(form, "QuestionGrid");
        Assert.Equal(5, grid.Rows.Count);
        Assert.True(grid.Rows[0].Selected);

        // Fcancel closes the form, and closing a form shown without ShowDialog disposes it.
        Click(form, "Fcancel");
        Assert.True(form.IsDisposed);
    }

    [Fact]
    public void ShowAllListsEveryPaper()
    {
        var form = new 查看组卷();
        form.Show();
        Click(form, "button1");
        var grid = Field<DataGridView>(form, "dataGridView1");
        Assert.Equal(new[] { "初一数学期中试卷", "初一语文单元测试", "初二物理期末试卷" }, grid.Rows.Cast<DataGridViewRow>().Select(r => (string)r.Cells[1].Value));
        form.Close();
    }

    [Fact]
    public void SelectingASourceBankFillsTheTargets()
    {
        var form = new 转移试题();
        form.Show();
        var source = Field<TreeView>(form, "sourceTreeView");
        // Selecting source bank 1 lists the remaining banks as targets.
        source.SelectedNode = source.Nodes[1];
        Assert.Equal(new[] { "初一数学", "初二物理" }, Field<TreeView>(form, "targetTreeView").Nodes.Cast<TreeNode>().Select(n => n.Text));
        form.Close();
    }

    [Fact]
    public void DuplicateCheckListsARepeatedQuestionAndFillsTheBar()
    {
        string bank = System.IO.Path.Combine(System.IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") + ".db");
        System.IO.File.Copy(System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "questions.db"), bank);
        // Database reads this path, so the test works on its own copy; finally resets it to null.
        UserConfig.OpenDatabase = bank;
        try
        {
            // Question 6 repeats the text of question 3, giving exactly one group of duplicates.
            new Database().Query("INSERT INTO Question VALUES (6, 2, '解答题', '解方程：2x - 3 = 7。', 'x = 5', 6)");
            var form = new 试题重复检测();
            form.Show();
            Click(form, "button1");
            DateTime deadline = DateTime.Now.AddSeconds(10);
            while (Field<bool>(form, "isChecking") && DateTime.Now < deadline) Application.DoEvents();
            TreeNode repeat = Field<TreeView>(form, "treeView1").Nodes.Cast<TreeNode>().Single();
            Assert.Equal("解方程：2x - 3 = 7。", repeat.Text);
            Assert.Equal(new[] { "编号 3", "编号 6" }, repeat.Nodes.Cast<TreeNode>().Select(n => n.Text));
            var bar = Field<ProgressBar>(form, "progressBar1");
            // Maximum 6 with Value equal to it shows the bar ran to its end.
            Assert.Equal(6, bar.Maximum);
            Assert.Equal(bar.Maximum, bar.Value);
            form.Close();
        }
        finally
        {
            UserConfig.OpenDatabase = null;
        }
    }
}
