/*
 * A form that lists rows in a grid with text, check-box and button columns. It is backed by two
 * public static DataTables and a static Random, which every instance shares. Before the type is
 * first used, its static constructor runs Word.Startup and then old_acctor_mc, once per
 * application domain.
 */
using System;
using System.Windows.Forms;
using System.Data.OleDb;
using System.Data;


namespace WindowsFormsApplication1
{
    /// <summary>
    /// 批量导出试卷
    /// </summary>
    public partial class BatchExport : System.Windows.Forms.Form
    {

        /// <summary>
        /// 试卷操作
        /// </summary>
        Database database;

        /// <summary>
        /// 判断是否已经选中行
        /// </summary>
        private bool _Selected;

        /// <summary>
        /// 试题路径
        /// </summary>
        private string _QuePath;

        /// <summary>
        /// 试卷库
        /// </summary>
        public static DataTable testTable;

        /// <summary>
        /// 题库
        /// </summary>
        public static DataTable queTable;

        /// <summary>
        /// 随机数
        /// </summary>
        static Random rnd;

        /// <summary>
        /// Designer component container; components added to it are disposed along with the form.
        /// </summary>
        private System.ComponentModel.IContainer WindowsFormsDesignerComponentsContainer;

        private System.Windows.Forms.DataGridView DataGridView1;

        private System.Windows.Forms.DataGridViewTextBoxColumn Column2;

        private System.Windows.Forms.DataGridViewTextBoxColumn Column3;

        private System.Windows.Forms.DataGridViewTextBoxColumn Column4;

        private System.Windows.Forms.DataGridViewTextBoxColumn Column5;

        /// <summary>
        /// Check-box column, so each grid row carries its own boolean cell.
        /// </summary>
        private System.Windows.Forms.DataGridViewCheckBoxColumn selected;

        private System.Windows.Forms.Button XShapeButton1;

        private System.Windows.Forms.Button XShapeButton2;

        private System.Windows.Forms.GroupBox GroupBox1;

        private System.Windows.Forms.GroupBox GroupBox2;

        private System.Windows.Forms.DataGridViewButtonColumn col_OpenFiles;

        private System.Windows.Forms.Button XShapeButton3;

        private System.Windows.Forms.Button XShapeButton4;

        private System.Windows.Forms.TextBox TextBox1;

        private System.Windows.Forms.DataGridViewTextBoxColumn Column1;

        private System.Windows.Forms.OpenFileDialog XOpenFileDialog1;

        /// <summary>
        /// The Load handler is empty, so showing the form runs nothing extra here.
        /// </summary>
        private void BatchExport_Load(object sender, System.EventArgs e)
        {


        }

        static BatchExport()
        {
            // Runs first, ahead of old_acctor_mc.
            Word.Startup();
            old_acctor_mc();
        }
    }
}
