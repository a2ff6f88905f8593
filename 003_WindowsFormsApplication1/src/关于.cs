/*
 * A dialog form whose two button handlers close it with OK or Cancel. Its labels, link label and
 * help provider are declared as fields, and the static constructor runs Word.Startup once.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using WindowsFormsApplication1;
using Microsoft.Win32;



namespace WindowsFormsApplication1
{
    /// <summary>
    /// 关于
    /// </summary>
    public partial class 关于 : System.Windows.Forms.Form
    {
        /// <summary>
        /// 确定
        /// </summary>
        private void XShapeButton6_Click(object sender, System.EventArgs e)
        {
            // Setting DialogResult to anything but None closes a modal form, and ShowDialog then
            // returns OK to the caller.
            DialogResult = System.Windows.Forms.DialogResult.OK;
        }

        /// <summary>
        /// 取消
        /// </summary>
        private void XShapeButton1_Click(object sender, System.EventArgs e)
        {
            // Closes the dialog with Cancel.
            DialogResult = System.Windows.Forms.DialogResult.Cancel;
        }

        /// <summary>
        /// Designer component container; components in it are disposed with the form.
        /// </summary>
        private System.ComponentModel.IContainer WindowsFormsDesignerComponentsContainer;
        private System.Windows.Forms.Label lblVersion;
        private System.Windows.Forms.Label lblActivate;
        private System.Windows.Forms.Label lblMathcScore;
        private System.Windows.Forms.Label lblOpenCount;
        private System.Windows.Forms.Label lblQuestionCount;
        private System.Windows.Forms.Label lblCardCount;
        private System.Windows.Forms.Label lblSchool;
        private System.Windows.Forms.Label lblregComputerName;
        private System.Windows.Forms.Label lblQuestionCountTitle;
        private System.Windows.Forms.Button XShapeButton1;
        private System.Windows.Forms.Label lblCount;
        /// <summary>
        /// A LinkLabel rather than a plain Label, so its text can raise LinkClicked.
        /// </summary>
        private System.Windows.Forms.LinkLabel lblQQ;
        private System.Windows.Forms.Label lblCardCountTitle;
        private System.Windows.Forms.Button XShapeButton5;
        private System.Windows.Forms.Label lblPages;
        private System.Windows.Forms.HelpProvider helpProvider1;

        static 关于()
        {
            // Only Word.Startup runs here, unlike the other forms, which also call old_acctor_mc.
            Word.Startup();
        }
    }
}
