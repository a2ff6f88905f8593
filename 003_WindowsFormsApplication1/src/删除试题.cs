/*
 * Dialog form whose shown logic dismisses it with Cancel from button2, and whose static
 * constructor runs Word.Startup once, before the type is first used.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace WindowsFormsApplication1
{
    public partial class 删除试题 : Form
    {
        private Database db;
        private IContainer components;
        private Button button1;
        private Button button2;
        private PictureBox pictureBox1;
        private DataGridView dataGridView2;
        private DataGridView dataGridView1;
        private Label label1;
        private Label label2;
        private Label label3;
        private DataGridViewTextBoxColumn Column5;
        private DataGridViewTextBoxColumn Column6;
        private Button button3;
        private DataGridViewTextBoxColumn Column7;
        private DataGridViewTextBoxColumn Column8;

        private void button2_Click(object sender, EventArgs e)
        {
            // On a form shown with ShowDialog, setting DialogResult hides the form and makes
            // ShowDialog return Cancel, so no Close call is needed.
            base.DialogResult = System.Windows.Forms.DialogResult.Cancel;
        }

        static 删除试题()
        {
            Word.Startup();
        }
    }
}
