/*
 * A dialog form with labels, a text box and buttons, plus two string-returning functions imported
 * from a native library. One handler closes it with Cancel, and the static constructor runs
 * Word.Startup and then old_acctor_mc.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using System.Runtime.InteropServices;

using WindowsFormsApplication1;


namespace WindowsFormsApplication1
{
    /// <summary>
    /// 注册
    /// </summary>
    public partial class 注册 : System.Windows.Forms.Form
    {
        /// <summary>
        /// Static, so one array is shared by all instances of the form.
        /// </summary>
        private static char[] constant;

        private System.ComponentModel.IContainer WindowsFormsDesignerComponentsContainer;
        private System.Windows.Forms.Label Label1;
        private System.Windows.Forms.Button XShapeButton1;
        private System.Windows.Forms.TextBox txtYesNO;
        private System.Windows.Forms.Button XShapeButton2;
        private System.Windows.Forms.LinkLabel lblQQ;
        private System.Windows.Forms.Label lblregComputerName;
        private System.Windows.Forms.Label lblOpenCount;
        private System.Windows.Forms.Label lblQuestionCount;
        private System.Windows.Forms.Label lblSchool;
        private System.Windows.Forms.Label lblActivate;
        private System.Windows.Forms.Label label7;
        private System.Windows.Forms.HelpProvider helpProvider1;

        /// <summary>
        /// Bound by entry-point name; the library is loaded on the first call, so a missing file
        /// shows up only then, as a DllNotFoundException.
        /// </summary>
        [DllImport(@"\Interop.JScript.dll", EntryPoint = "GetModelNumber")]
        static extern string GetModelNumber(int dwResult);


        /// <summary>
        /// Same lazy binding and failure behaviour as GetModelNumber, with its own entry point.
        /// </summary>
        [DllImport(@"\Interop.JScript.dll", EntryPoint = "GetSerialNumber")]
        static extern string GetSerialNumber(int dwResult);

        /// <summary>
        /// 取消
        /// </summary>
        private void YellowButton1_Click(object sender, System.EventArgs e)
        {
            // Closes the dialog with Cancel.
            DialogResult = System.Windows.Forms.DialogResult.Cancel;
        }



        static 注册()
        {
            Word.Startup();
            old_acctor_mc();
        }

    }
}
