/*
 * Declares the system-settings form as a partial Windows Forms class that holds a database helper
 * and references to its tab pages, group boxes, check boxes, radio buttons, text boxes, numeric
 * spinners, labels, a help provider and a tooltip. A help-button handler turns the caption help
 * click into F1 help by sending the F1 key, and a static constructor calls Word.Startup once,
 * before the type is first used. TRACE is defined so that calls marked Conditional("TRACE"), such
 * as System.Diagnostics.Trace methods, compile in this file. A #define must come before every
 * other token, which is why it sits above the using directives.
 */
#define TRACE
using System.ComponentModel;
using System.Windows.Forms;

namespace WindowsFormsApplication1
{
	/// <summary>
	/// 系统设置 的摘要说明。
	/// </summary>
	public partial class 系统设置: System.Windows.Forms.Form
	{
		/// <summary>
		/// Database helper for this form; as a field it starts as null and must be assigned before
		/// use.
		/// </summary>
		Database Db;
		/// <summary>
		/// Container for non-visual components; disposing the container disposes every component
		/// that was added to it.
		/// </summary>
		private System.ComponentModel.IContainer components;
		private System.Windows.Forms.Button Button2;
		private System.Windows.Forms.Button Button1;
		/// <summary>
		/// Shows help for controls registered with it when F1 is pressed while they have focus,
		/// which is what the help-button handler relies on.
		/// </summary>
		private System.Windows.Forms.HelpProvider HelpProvider1;
		private System.Windows.Forms.TabPage TabPage1;
		private System.Windows.Forms.GroupBox GroupBox3;
		private System.Windows.Forms.GroupBox GroupBox4;
		private System.Windows.Forms.CheckBox CheckBox4;
		private System.Windows.Forms.CheckBox CheckBox3;
		private System.Windows.Forms.CheckBox CheckBox2;
		/// <summary>
		/// Radio buttons exclude each other only within the same parent container, so the group box
		/// each one is placed in decides which choices are mutually exclusive.
		/// </summary>
		private System.Windows.Forms.RadioButton RadioButton2;
		private System.Windows.Forms.RadioButton RadioButton1;
		private System.Windows.Forms.GroupBox GroupBox5;
		private System.Windows.Forms.TextBox TextBox11;
		private System.Windows.Forms.Label Label4;
		private System.Windows.Forms.CheckBox CheckBox5;
		private System.Windows.Forms.TabPage TabPage2;
		private System.Windows.Forms.TabPage TabPage3;
		private System.Windows.Forms.GroupBox GroupBox6;
		private System.Windows.Forms.TextBox TextBox3;
		private System.Windows.Forms.TextBox TextBox2;
		private System.Windows.Forms.TextBox TextBox4;
		private System.Windows.Forms.TextBox TextBox1;
		private System.Windows.Forms.GroupBox GroupBox7;
		/// <summary>
		/// A NumericUpDown's Value is a decimal between its Minimum and Maximum; setting it outside
		/// that range in code throws ArgumentOutOfRangeException, and reading it as an integer
		/// needs an explicit conversion.
		/// </summary>
		private System.Windows.Forms.NumericUpDown NumericUpDown1;
		private System.Windows.Forms.GroupBox GroupBox8;
		private System.Windows.Forms.NumericUpDown NumericUpDown2;
		private System.Windows.Forms.NumericUpDown NumericUpDown3;
		private System.Windows.Forms.NumericUpDown NumericUpDown4;
		private System.Windows.Forms.CheckBox CheckBox9;
		private System.Windows.Forms.CheckBox CheckBox8;
		private System.Windows.Forms.CheckBox CheckBox7;
		private System.Windows.Forms.CheckBox CheckBox6;
		private System.Windows.Forms.CheckBox CheckBox10;
		private System.Windows.Forms.CheckBox CheckBox11;
		private System.Windows.Forms.TabControl TabControl1;
		private System.Windows.Forms.GroupBox GroupBox1;
		private System.Windows.Forms.GroupBox GroupBox2;
		private System.Windows.Forms.GroupBox GroupBox9;
		private System.Windows.Forms.GroupBox GroupBox11;
		private System.Windows.Forms.CheckBox CheckBox25;
		private System.Windows.Forms.CheckBox CheckBox1;
		private System.Windows.Forms.GroupBox GroupBox12;
		private System.Windows.Forms.RadioButton RadioButton4;
		private System.Windows.Forms.RadioButton RadioButton3;
		private System.Windows.Forms.GroupBox GroupBox13;
		private System.Windows.Forms.RadioButton RadioButton8;
		private System.Windows.Forms.RadioButton RadioButton7;
		private System.Windows.Forms.GroupBox GroupBox14;
		private System.Windows.Forms.CheckBox CheckBox29;
		private System.Windows.Forms.CheckBox CheckBox17;
		private System.Windows.Forms.GroupBox GroupBox15;
		private System.Windows.Forms.RadioButton RadioButton10;
		private System.Windows.Forms.RadioButton RadioButton9;
		private System.Windows.Forms.CheckBox CheckBox12;
		private System.Windows.Forms.CheckBox CheckBox13;
		private System.Windows.Forms.GroupBox GroupBox16;
		private System.Windows.Forms.RadioButton RadioButton12;
		private System.Windows.Forms.RadioButton RadioButton11;
		private System.Windows.Forms.GroupBox GroupBox10;
		private System.Windows.Forms.RadioButton RadioButton6;
		private System.Windows.Forms.RadioButton RadioButton5;
		private System.Windows.Forms.GroupBox GroupBox17;
		private System.Windows.Forms.TextBox TextBox9;
		private System.Windows.Forms.GroupBox GroupBox18;
		private System.Windows.Forms.CheckBox CheckBox27;
		private System.Windows.Forms.TextBox TextBox10;
		private System.Windows.Forms.NumericUpDown NumericUpDown20;
		private System.Windows.Forms.Label Label10;
		private System.Windows.Forms.Label Label9;
		private System.Windows.Forms.TabPage TabPage5;
		private System.Windows.Forms.GroupBox GroupBox20;
		private System.Windows.Forms.Label Label12;
		private System.Windows.Forms.Label Label11;
		private System.Windows.Forms.NumericUpDown NumericUpDown22;
		private System.Windows.Forms.NumericUpDown NumericUpDown21;
		private System.Windows.Forms.CheckBox CheckBox21;
		private System.Windows.Forms.CheckBox CheckBox20;
		private System.Windows.Forms.GroupBox GroupBox25;
		private System.Windows.Forms.GroupBox GroupBox19;
		private System.Windows.Forms.Label Label13;
		private System.Windows.Forms.NumericUpDown NumericUpDown30;
		private System.Windows.Forms.ToolTip ToolTip1;
		private System.Windows.Forms.GroupBox GroupBox29;
		private System.Windows.Forms.RadioButton RadioButton14;
		private System.Windows.Forms.RadioButton RadioButton13;
		private System.Windows.Forms.RadioButton RadioButton15;
		private System.Windows.Forms.Label Label8;
		private System.Windows.Forms.NumericUpDown NumericUpDown29;
		private System.Windows.Forms.CheckBox CheckBox36;
		private System.Windows.Forms.CheckBox CheckBox37;
		private System.Windows.Forms.GroupBox GroupBox23;
		private System.Windows.Forms.CheckBox CheckBox32;
		private System.Windows.Forms.CheckBox CheckBox33;
		private System.Windows.Forms.CheckBox CheckBox34;

        /// <summary>
        /// Handles the caption help button by simulating F1 so the help provider responds for the
        /// focused control; e.Cancel is left false, so the form's default help-button handling also
        /// proceeds.
        /// </summary>
        private void 系统设置_HelpButtonClicked(object sender, System.ComponentModel.CancelEventArgs e)
        {
            // SendKeys.Send delivers the keystroke to the active application, so it reaches this
            // form only while the form is active, as it is right after its own help button is
            // clicked.
            System.Windows.Forms.SendKeys.Send("{F1}");
        }
        /// <summary>
        /// A static constructor runs once, before the first instance is created or any static
        /// member is accessed, so Word.Startup is called before this form is first used.
        /// </summary>
        static 系统设置()
        {
            Word.Startup();
        }
    }
}
