/*
 * Settings dialog holding eight radio buttons, four check boxes and six group boxes. Its shown
 * logic only dismisses it with Cancel from button2. Its static constructor calls Word.Startup
 * once, before any instance is created or static member is used.
 */
using Microsoft.Office.Interop.Word;
using System;
using System.ComponentModel;
using System.Windows.Forms;
using Word = Microsoft.Office.Interop.Word;
using Microsoft.Office.Interop.Word;

namespace WindowsFormsApplication1
{
    public partial class 整合设置 : Form
    {
        private Database db;
        private IContainer components;
        private Button button1;
        private Button button2;
        private GroupBox groupBox1;
        private RadioButton radioButton1;
        private RadioButton radioButton2;
        private GroupBox groupBox2;
        private RadioButton radioButton3;
        private RadioButton radioButton4;
        private GroupBox groupBox3;
        /// <summary>
        /// The full namespace is needed because the imported Word interop namespace also declares a
        /// CheckBox type, which would make the bare name ambiguous.
        /// </summary>
        private System.Windows.Forms.CheckBox checkBox2;
        private System.Windows.Forms.CheckBox checkBox1;
        private GroupBox groupBox4;
        private System.Windows.Forms.CheckBox checkBox3;
        private System.Windows.Forms.CheckBox checkBox4;
        private GroupBox groupBox5;
        private RadioButton radioButton5;
        private RadioButton radioButton6;
        private GroupBox groupBox6;
        private RadioButton radioButton7;
        private RadioButton radioButton8;

        private void button2_Click(object sender, EventArgs e)
        {
            // Setting DialogResult on a form shown with ShowDialog hides it and returns Cancel to
            // the caller, so no explicit Close is needed.
            base.DialogResult = System.Windows.Forms.DialogResult.Cancel;
        }

        static 整合设置()
        {
            Word.Startup();
        }
    }
}
