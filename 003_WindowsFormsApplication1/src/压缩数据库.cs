/*
 * A dialog form with a Database field, two static byte arrays, a save-file dialog, and buttons
 * that close it with Cancel or Abort. Its static constructor runs Word.Startup and then
 * old_acctor_mc.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using WindowsFormsApplication1;

namespace WindowsFormsApplication1
{
    /// <summary>
    /// 压缩数据库
    /// </summary>
    public partial class 压缩数据库 : System.Windows.Forms.Form
    {

        /// <summary>
        /// 试卷操作
        /// </summary>
        Database database;

        /// <summary>
        /// Static, so ray1 and ray are shared by every instance of this form.
        /// </summary>
        static byte[] ray1;

        static byte[] ray;

        private System.ComponentModel.IContainer WindowsFormsDesignerComponentsContainer;

        private System.Windows.Forms.Button XShapeButton1;

        private System.Windows.Forms.Button YellowButton1;

        private System.Windows.Forms.Label lblRate;

        private System.Windows.Forms.Button XShapeButton2;

        private System.Windows.Forms.SaveFileDialog SaveFileDialog1;

        private System.Windows.Forms.PictureBox btnStart;

        private System.Windows.Forms.HelpProvider helpProvider1;

        /// <summary>
        /// 静态构造
        /// </summary>

        static 压缩数据库()
        {
            Word.Startup();
            old_acctor_mc();
        }



        /// <summary>
        /// 取消
        /// </summary>
        private void YellowButton1_Click(object sender, System.EventArgs e)
        {
            DialogResult = System.Windows.Forms.DialogResult.Cancel;
        }

        /// <summary>
        /// 退出程序
        /// </summary>
        private void XShapeButton1_Click(object sender, System.EventArgs e)
        {
            // Returns Abort rather than Cancel, so the code that showed the dialog can tell this
            // button apart from YellowButton1.
            DialogResult = System.Windows.Forms.DialogResult.Abort;
        }



    }

}
