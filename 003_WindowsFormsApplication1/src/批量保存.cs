/*
 * A dialog form that calls Word.Startup() once in its static constructor, and whose cancel button
 * ends the dialog with a Cancel result.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace WindowsFormsApplication1
{
    public partial class 批量保存 : Form
    {
        private int StartPage;
        private IContainer components;
        private Button Fok;
        private NumericUpDown NumericUpDown1;
        private NumericUpDown NumericUpDown2;
        private Label Label1;
        private Button Button1;
        private Button Button2;
        private Button Button3;
        private Button Fcancel;
        private TreeView TreeView1;
        private ImageList ImageList1;

        static 批量保存()
        {
            Word.Startup();
        }

        private void Fcancel_Click(object sender, EventArgs e)
        {
            // On a form shown with ShowDialog, setting DialogResult closes the form, and
            // ShowDialog then returns Cancel.
            DialogResult = DialogResult.Cancel;
        }
    }
}
