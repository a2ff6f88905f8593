using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Management;
using WindowsFormsApplication1;
using System.Threading;


namespace WindowsFormsApplication1
{
    /// <summary>
    /// 设置导出样式
    /// </summary>
    public partial class 导出试卷设置 : System.Windows.Forms.Form
  {
      /// <summary>
      /// 颜色按钮
      /// </summary>
      private ColorPicker ColorPicker1;

      /// <summary>
      /// 当前颜色
      /// </summary>
      private Color _CurrentColor;

      /// <summary>
      /// 选择按钮字体
      /// </summary>
      private string[] _fonts;

      /// <summary>
      /// 选择按钮大小
      /// </summary>
      private string[] _numbers;

      /// <summary>
      /// 题型组合框选择
      /// </summary>
      private string[] _queChoCB;

      /// <summary>
      /// 判断组合框选择
      /// </summary>
      private string[] _queTofCB;

      /// <summary>
      /// 填空组合框选择
      /// </summary>
      private string[] _queFilCB;

      /// <summary>
      /// 解答组合框选择
      /// </summary>
      private string[] _queSubCB;

      /// <summary>
      /// 卷头字体大小
      /// </summary>
      private string[] _thNumbers;

      /// <summary>
      /// 卷头选择字体
      /// </summary>
      private string[] _thFonts;

      /// <summary>
      /// 装订线设置组合框
      /// </summary>
      private string[] _isCombindLine;

      /// <summary>
      /// 线程
      /// </summary>
      private Thread queChoCBThread;

      /// <summary>
      /// IsFont标记
      /// </summary>
      private bool IsFont;

      /// <summary>
      /// 学校说明
      /// </summary>
      private string ThSchoolDesStr;

      /// <summary>
      /// logo图片文件名
      /// </summary>
      private string ThLogoStr;

      /// <summary>
      /// Container for the designer's non-control components, such as toolTip1. These do not sit in
      /// the Controls collection.
      /// </summary>
      private System.ComponentModel.IContainer WindowsFormsDesignerComponentsContainer;

      /// <summary>
      /// 无
      /// </summary>
      private System.Windows.Forms.CheckBox chbNoBorder;

      /// <summary>
      /// 图文件
      /// </summary>
      private System.Windows.Forms.RadioButton rbLogoFile;

      /// <summary>
      /// 无
      /// </summary>
      private System.Windows.Forms.RadioButton rbNoShow;

      /// <summary>
      /// 无
      /// </summary>
      private System.Windows.Forms.CheckBox cbNoLineBox;

      /// <summary>
      /// 不转换
      /// </summary>
      private System.Windows.Forms.CheckBox cbNoOleToAspose;

      /// <summary>
      /// 不转换
      /// </summary>
      private System.Windows.Forms.CheckBox cbNoConver;

      /// <summary>
      /// 默认
      /// </summary>
      private System.Windows.Forms.Button btnAutoXY;

      /// <summary>
      /// 点击
      /// </summary>
      private System.Windows.Forms.Label lbNameHere;

      /// <summary>
      /// 点击
      /// </summary>
      private System.Windows.Forms.Label lbIDHere;

      /// <summary>
      /// 姓名方框组合框
      /// </summary>
      private System.Windows.Forms.ComboBox cmbNameBox;

      /// <summary>
      /// id方框组合框
      /// </summary>
      private System.Windows.Forms.ComboBox cmbIDLength;

      /// <summary>
      /// 方框组合框
      /// </summary>
      private System.Windows.Forms.RadioButton rbNoSelBox;

      /// <summary>
      /// 字体样式
      /// </summary>
      private System.Windows.Forms.RadioButton rbFirstChoBox;

      /// <summary>
      /// 不用升级
      /// </summary>
      private System.Windows.Forms.CheckBox cbNoUpData;

      private System.Windows.Forms.ComboBox cmbColorRow;

      private System.Windows.Forms.Label lbColorNumber;

      /// <summary>
      /// 行数
      /// </summary>
      private System.Windows.Forms.NumericUpDown numColorRow;

      private System.Windows.Forms.Button button8;

      private System.Windows.Forms.Button button2;

      private System.Windows.Forms.Label label54;

      /// <summary>
      /// 其他信息内容
      /// </summary>
      private System.Windows.Forms.NumericUpDown txtUserOtherPlace;

      /// <summary>
      /// 使用教研
      /// </summary>
      private System.Windows.Forms.CheckBox cbUserText;

      /// <summary>
      /// 设置行间距
      /// </summary>
      private System.Windows.Forms.ComboBox cmSpaceBetRows;

      /// <summary>
      /// A single ToolTip serves every control on the form. Each control's text is set through
      /// SetToolTip on this one instance.
      /// </summary>
      private System.Windows.Forms.ToolTip toolTip1;

      private System.Windows.Forms.TabControl tabControl1;

      private System.Windows.Forms.TabPage tabPage1;

      private System.Windows.Forms.TabPage tabPage2;

      private System.Windows.Forms.GroupBox groupBox1;

      private System.Windows.Forms.GroupBox groupBox2;

      /// <summary>
      /// 使用时间
      /// </summary>
      private System.Windows.Forms.CheckBox cbUserTime;

      /// <summary>
      /// 年份
      /// </summary>
      private System.Windows.Forms.CheckBox cbUserUserYear;

      private System.Windows.Forms.TextBox textBox1;

      private System.Windows.Forms.TextBox textBox2;

      /// <summary>
      /// 其他信息位置
      /// </summary>
      private System.Windows.Forms.Label label13;

      /// <summary>
      /// 设置页面间距
      /// </summary>
      private System.Windows.Forms.Label lbBetSpace;

      /// <summary>
      /// 总分
      /// </summary>
      private System.Windows.Forms.ComboBox cmbQueTotScore;

      private System.Windows.Forms.Label label25;

      /// <summary>
      /// 装订线
      /// </summary>
      private System.Windows.Forms.Label label42;

      /// <summary>
      /// 分隔符选择
      /// </summary>
      private System.Windows.Forms.ComboBox cmbSeperatLineIsShow;

      private System.Windows.Forms.TreeView treeView1;

      private System.Windows.Forms.GroupBox groupBox3;

      private System.Windows.Forms.GroupBox groupBox4;

      /// <summary>
      /// 文件选择
      /// </summary>
      private System.Windows.Forms.Button btnLogoFile;

      /// <summary>
      /// btnRefresh
      /// </summary>
      private System.Windows.Forms.Button btnRefresh;

      private System.Windows.Forms.Button button3;

      private System.Windows.Forms.RichTextBox richTextBox1;

      private System.Windows.Forms.Button button4;

      /// <summary>
      /// 年级
      /// </summary>
      private System.Windows.Forms.CheckBox cbUsedClass;

      /// <summary>
      /// 其他信息
      /// </summary>
      private System.Windows.Forms.CheckBox cbUserOther;

      /// <summary>
      /// 使用当前页面时间
      /// </summary>
      private System.Windows.Forms.CheckBox cbUserTime1;

      /// <summary>
      /// 页眉页脚
      /// </summary>
      private System.Windows.Forms.CheckBox cbUserText1;

      /// <summary>
      /// 内置文本和来源区宽度一致
      /// </summary>
      private System.Windows.Forms.CheckBox cbSouceWitdhInner;

      /// <summary>
      /// cbNoSouceTextBox
      /// </summary>
      private System.Windows.Forms.CheckBox cbNoSouceTextBox;

      private System.Windows.Forms.CheckBox cbUserWebName1;

      private System.Windows.Forms.Label label30;

      /// <summary>
      /// 装订线
      /// </summary>
      private System.Windows.Forms.NumericUpDown txtCombileLineMargin;

      /// <summary>
      /// 页眉页脚分隔符
      /// </summary>
      private System.Windows.Forms.ComboBox cbSymbol;

      private System.Windows.Forms.Label label34;

      /// <summary>
      /// 装订线
      /// </summary>
      private System.Windows.Forms.NumericUpDown numUserClass1h;

      /// <summary>
      /// 题型序号离左边的距离
      /// </summary>
      private System.Windows.Forms.Label label31;

      /// <summary>
      /// 间距
      /// </summary>
      private System.Windows.Forms.NumericUpDown numSpaceBetRows;

      /// <summary>
      /// 显示
      /// </summary>
      private System.Windows.Forms.Label label32;

      /// <summary>
      /// 原始列
      /// </summary>
      private System.Windows.Forms.ComboBox cbOrignNum;

      private System.Windows.Forms.Label label1;

      /// <summary>
      /// 章节名
      /// </summary>
      private System.Windows.Forms.CheckBox cbUserTitle1;

      /// <summary>
      /// 取消
      /// </summary>
      private void button2_Click(object sender, System.EventArgs e)
      {
          // This handler only sets the result. When the form is shown with ShowDialog, that closes
          // it and the caller receives Cancel, so nothing edited on the form is applied along this
          // path.
          DialogResult = System.Windows.Forms.DialogResult.Cancel;
      }

      /// <summary>
      /// Runs once, before the first instance of this form is created or any of its static members
      /// is touched. Word.Startup() therefore always precedes the form's own setup.
      /// </summary>
      static 导出试卷设置()
      {
          Word.Startup();
      }
  }
}
