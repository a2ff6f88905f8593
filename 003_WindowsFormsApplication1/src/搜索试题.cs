/*
 * Part of a modal form class: these fields hold its database handle and the input controls a user
 * fills in. Cancel closes the dialog through DialogResult, and a static constructor calls
 * Word.Startup before the form's first use. The two DateTimePicker pairs, the numeric pair and the
 * two radio pairs give several related inputs.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using Word = Microsoft.Office.Interop.Word;
using Microsoft.Office.Interop.Word;
using System.Runtime.CompilerServices;


namespace WindowsFormsApplication1
{
    public partial class 搜索试题 : Form
    {
        private Database db;
        private IContainer components;
        private Button button1;
        private Button button2;
        private Label label1;
        private Label label2;
        private Label label3;
        private Label label4;
        private Label label5;
        private Label label6;
        private TextBox textBox1;
        private DateTimePicker dateTimePicker1;
        private DateTimePicker dateTimePicker2;
        private Label label7;
        private TextBox textBox2;
        private TextBox textBox3;
        private TextBox textBox4;
        private Label label8;
        /// <summary>
        /// The full name is needed because Microsoft.Office.Interop.Word, also imported here, has
        /// its own CheckBox type, so a bare CheckBox would not compile.
        /// </summary>
        private System.Windows.Forms.CheckBox checkBox1;
        private Label label9;
        private TextBox textBox5;
        private Label label10;
        private Label label11;
        private Label label12;
        private Label label13;
        /// <summary>
        /// A HelpProvider only shows help, on F1, for controls it has been given help for; others
        /// get nothing.
        /// </summary>
        private HelpProvider helpProvider1;
        private Button button4;
        private Button button5;
        private Button button3;
        private System.Windows.Forms.CheckBox checkBox2;
        private Label label14;
        private Label label15;
        private Label label16;
        /// <summary>
        /// NumericUpDown holds a decimal and keeps Value between Minimum and Maximum, so read
        /// values need a cast before integer use.
        /// </summary>
        private NumericUpDown numericUpDown1;
        private NumericUpDown numericUpDown2;
        private Panel panel1;
        private RadioButton radioButton2;
        private RadioButton radioButton1;
        private TreeView treeView1;
        /// <summary>
        /// A TreeView picks node icons from its ImageList by index or key, so reordering the images
        /// changes the icons shown.
        /// </summary>
        private ImageList imageList3;
        private Label label17;
        private TextBox textBox6;
        private DateTimePicker dateTimePicker3;
        private DateTimePicker dateTimePicker4;
        private Label label18;
        private Label label19;
        private Label label20;
        private TextBox textBox7;
        private Panel panel2;
        private RadioButton radioButton3;
        private RadioButton radioButton4;
        private Label label21;

        /// <summary>
        /// Setting DialogResult closes a form shown with ShowDialog and makes ShowDialog return
        /// Cancel, so the caller gets no search criteria.
        /// </summary>
        private void btnCancel_Click(object sender, EventArgs e)
        {
            base.DialogResult = DialogResult.Cancel;
        }

        /// <summary>
        /// This runs once, before the first instance or static member of this form is used. If
        /// Word.Startup throws, every later use of the form raises TypeInitializationException.
        /// </summary>
        static 搜索试题()
        {
            Word.Startup();
        }
    }
}
