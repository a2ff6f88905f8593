/*
 * A dialog form with a source tree, a target tree, and move and cancel buttons. Cancel ends the
 * dialog with a Cancel result, a tree selection change calls ajn, and the help button is turned
 * into an F1 keystroke. Word.Startup runs before the form type is first used.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;


namespace WindowsFormsApplication1
{
    public partial class 转移试题 : System.Windows.Forms.Form
    {

        #region " Windows 窗体设计器生成的代码 "
        private Database database;


        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.Button cancelButton;
        private System.Windows.Forms.TreeView sourceTreeView;
        private System.Windows.Forms.Button moveButton;
        private System.Windows.Forms.TreeView targetTreeView;
        private System.Windows.Forms.PictureBox pictureBox;
        private System.Windows.Forms.HelpProvider helpProvider;

        private void CancelButton_Click(System.Object sender, System.EventArgs e)
        {
            // On a form shown with ShowDialog, setting DialogResult closes it and returns Cancel
            // to the caller.
            DialogResult = DialogResult.Cancel;
        }

        private void TreeView_AfterSelect(System.Object sender, System.Windows.Forms.TreeViewEventArgs e)
        {

            ajn();
        }


        private void HelpButton_Clicked(System.Object sender, System.ComponentModel.CancelEventArgs e)
        {
            // Sending F1 sends the help button's request through the ordinary F1 help path, which
            // a HelpProvider can answer.
            SendKeys.Send("{F1}");
        }

        /// <summary>
        /// The runtime runs a static constructor once, before the first instance is created or any
        /// static member is accessed.
        /// </summary>
        static 转移试题()
        {
            Word.Startup();
        }
        #endregion

    }

}
