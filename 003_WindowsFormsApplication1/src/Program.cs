/*
 * Starts the question bank program. Main runs 主窗口, whose menus open each form as a modal dialog
 * through one generic helper. Only a 压缩数据库 dialog that closes with Abort ends the program.
 */
using System;
using System.Windows.Forms;

namespace WindowsFormsApplication1
{
    static class Program
    {
        [STAThread]
        static void Main()
        {
            Application.EnableVisualStyles();
            Application.SetCompatibleTextRenderingDefault(false);
            Application.Run(new 主窗口());
        }
    }

    /// <summary>
    /// 主窗口：菜单打开各个窗口；压缩数据库返回 Abort（退出程序）时结束程序。
    /// </summary>
    public class 主窗口 : Form
    {
        public 主窗口()
        {
            Text = "试题与组卷";
            ClientSize = new System.Drawing.Size(640, 400);
            MenuStrip menu = new MenuStrip();
            ToolStripMenuItem 题库 = new ToolStripMenuItem("题库(&Q)");
            ToolStripMenuItem 试卷 = new ToolStripMenuItem("试卷(&P)");
            ToolStripMenuItem 设置 = new ToolStripMenuItem("设置(&S)");
            ToolStripMenuItem 帮助 = new ToolStripMenuItem("帮助(&H)");
            Add<试题浏览>(题库, "试题浏览");
            Add<单题处理>(题库, "单题处理");
            Add<搜索试题>(题库, "搜索试题");
            Add<删除试题>(题库, "删除试题");
            Add<转移试题>(题库, "转移试题");
            Add<试题重复检测>(题库, "试题重复检测");
            Add<批量保存>(题库, "批量保存");
            Add<压缩数据库>(题库, "压缩数据库");
            Add<查看组卷>(试卷, "查看组卷");
            Add<观看放映>(试卷, "观看放映");
            Add<BatchExport>(试卷, "批量导出试卷");
            Add<整合设置>(设置, "整合设置");
            Add<导出试卷设置>(设置, "导出试卷设置");
            Add<系统设置>(设置, "系统设置");
            Add<注册>(帮助, "注册");
            Add<关于>(帮助, "关于");
            menu.Items.AddRange(new ToolStripItem[] { 题库, 试卷, 设置, 帮助 });
            Controls.Add(menu);
            MainMenuStrip = menu;
        }

        /// <summary>
        /// Each click builds a fresh T, which is why new() is required, then shows it modally over
        /// the main window. The using block disposes the form when it closes, so no form state
        /// carries over between openings.
        /// </summary>
        private void Add<T>(ToolStripMenuItem parent, string text) where T : Form, new()
        {
            parent.DropDownItems.Add(text, null, delegate
            {
                using (T form = new T())
                {
                    // Abort from any other form is ignored. For 压缩数据库, it closes the main window,
                    // which ends Application.Run in Main.
                    if (form.ShowDialog(this) == DialogResult.Abort && form is 压缩数据库)
                    {
                        Close();
                    }
                }
            });
        }
    }
}
