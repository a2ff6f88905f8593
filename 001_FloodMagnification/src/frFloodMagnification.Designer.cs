namespace FloodMagnification
{
    partial class frFloodMagnification
    {
        /// <summary>
        /// 必需的设计器变量。
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// 清理所有正在使用的资源。
        /// </summary>
        /// <param name="disposing">如果应释放托管资源，为 true；否则为 false。</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region 您需要用设计器修改这些值。
        /// <summary>
        /// 设计器支持所需的方法 - 不要使用代码编辑器修改此方法的内容。
        /// </summary>
        private void InitializeComponent()
        {
            this.statusStrip1 = new System.Windows.Forms.StatusStrip();
            this.toolStripStatusLabel1 = new System.Windows.Forms.ToolStripStatusLabel();
            this.panelFloodChart = new System.Windows.Forms.Panel();
            this.label15 = new System.Windows.Forms.Label();
            this.hScrollBarSelectDataPoint = new System.Windows.Forms.HScrollBar();
            this.groupBox2 = new System.Windows.Forms.GroupBox();
            this.tBPrecision = new System.Windows.Forms.TextBox();
            this.label17 = new System.Windows.Forms.Label();
            this.numericUpDownModify = new System.Windows.Forms.NumericUpDown();
            this.label16 = new System.Windows.Forms.Label();
            this.dGVFlood = new System.Windows.Forms.DataGridView();
            this.ColumnID = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.ColumnTime = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.ColumnTypicalFlood = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.ColumnDesignFlood = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.ColumnDesignDischarge = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.menuStrip1 = new System.Windows.Forms.MenuStrip();
            this.文件FToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.保存SToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.退出EToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.参数PToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.设置参数SToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.从数据文件读入参数ToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.帮助HToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.联系我CToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.tabControl1 = new System.Windows.Forms.TabControl();
            this.tabPageFloodChart = new System.Windows.Forms.TabPage();
            this.tabPageResult = new System.Windows.Forms.TabPage();
            this.fBDSave = new System.Windows.Forms.FolderBrowserDialog();
            this.oFDSelectParametersFile = new System.Windows.Forms.OpenFileDialog();
            this.statusStrip1.SuspendLayout();
            this.groupBox2.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numericUpDownModify)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.dGVFlood)).BeginInit();
            this.menuStrip1.SuspendLayout();
            this.tabControl1.SuspendLayout();
            this.tabPageFloodChart.SuspendLayout();
            this.tabPageResult.SuspendLayout();
            this.SuspendLayout();
            // 
            // statusStrip1
            // 
            this.statusStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.toolStripStatusLabel1});
            this.statusStrip1.Location = new System.Drawing.Point(0, 684);
            this.statusStrip1.Name = "statusStrip1";
            this.statusStrip1.Size = new System.Drawing.Size(1016, 22);
            this.statusStrip1.TabIndex = 0;
            this.statusStrip1.Text = "statusStrip1";
            // 
            // toolStripStatusLabel1
            // 
            this.toolStripStatusLabel1.Name = "toolStripStatusLabel1";
            this.toolStripStatusLabel1.Size = new System.Drawing.Size(32, 17);
            this.toolStripStatusLabel1.Text = "就绪";
            // 
            // panelFloodChart
            // 
            this.panelFloodChart.AutoScroll = true;
            this.panelFloodChart.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.panelFloodChart.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.panelFloodChart.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panelFloodChart.Location = new System.Drawing.Point(3, 3);
            this.panelFloodChart.Name = "panelFloodChart";
            this.panelFloodChart.Size = new System.Drawing.Size(974, 558);
            this.panelFloodChart.TabIndex = 1;
            // 
            // label15
            // 
            this.label15.AutoSize = true;
            this.label15.Location = new System.Drawing.Point(226, 24);
            this.label15.Name = "label15";
            this.label15.Size = new System.Drawing.Size(65, 12);
            this.label15.TabIndex = 3;
            this.label15.Text = "选取数据点";
            // 
            // hScrollBarSelectDataPoint
            // 
            this.hScrollBarSelectDataPoint.LargeChange = 1;
            this.hScrollBarSelectDataPoint.Location = new System.Drawing.Point(294, 21);
            this.hScrollBarSelectDataPoint.Name = "hScrollBarSelectDataPoint";
            this.hScrollBarSelectDataPoint.Size = new System.Drawing.Size(137, 16);
            this.hScrollBarSelectDataPoint.TabIndex = 23;
            this.hScrollBarSelectDataPoint.Scroll += new System.Windows.Forms.ScrollEventHandler(this.hScrollBarSelectDataPoint_Scroll);
            // 
            // groupBox2
            // 
            this.groupBox2.Controls.Add(this.tBPrecision);
            this.groupBox2.Controls.Add(this.label17);
            this.groupBox2.Controls.Add(this.label15);
            this.groupBox2.Controls.Add(this.numericUpDownModify);
            this.groupBox2.Controls.Add(this.hScrollBarSelectDataPoint);
            this.groupBox2.Controls.Add(this.label16);
            this.groupBox2.Location = new System.Drawing.Point(8, 626);
            this.groupBox2.Name = "groupBox2";
            this.groupBox2.Size = new System.Drawing.Size(599, 53);
            this.groupBox2.TabIndex = 24;
            this.groupBox2.TabStop = false;
            this.groupBox2.Text = "设计洪水过程线修正";
            // 
            // tBPrecision
            // 
            this.tBPrecision.Location = new System.Drawing.Point(133, 21);
            this.tBPrecision.Name = "tBPrecision";
            this.tBPrecision.Size = new System.Drawing.Size(59, 21);
            this.tBPrecision.TabIndex = 27;
            this.tBPrecision.Text = "10";
            this.tBPrecision.TextChanged += new System.EventHandler(this.tBPrecision_TextChanged);
            // 
            // label17
            // 
            this.label17.AutoSize = true;
            this.label17.Location = new System.Drawing.Point(20, 25);
            this.label17.Name = "label17";
            this.label17.Size = new System.Drawing.Size(107, 12);
            this.label17.TabIndex = 26;
            this.label17.Text = "修匀精度（m^3/s）";
            // 
            // numericUpDownModify
            // 
            this.numericUpDownModify.Location = new System.Drawing.Point(490, 20);
            this.numericUpDownModify.Name = "numericUpDownModify";
            this.numericUpDownModify.ReadOnly = true;
            this.numericUpDownModify.Size = new System.Drawing.Size(96, 21);
            this.numericUpDownModify.TabIndex = 0;
            this.numericUpDownModify.ValueChanged += new System.EventHandler(this.numericUpDownModify_ValueChanged);
            // 
            // label16
            // 
            this.label16.AutoSize = true;
            this.label16.Location = new System.Drawing.Point(455, 25);
            this.label16.Name = "label16";
            this.label16.Size = new System.Drawing.Size(29, 12);
            this.label16.TabIndex = 24;
            this.label16.Text = "修匀";
            // 
            // dGVFlood
            // 
            this.dGVFlood.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dGVFlood.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.ColumnID,
            this.ColumnTime,
            this.ColumnTypicalFlood,
            this.ColumnDesignFlood,
            this.ColumnDesignDischarge});
            this.dGVFlood.Dock = System.Windows.Forms.DockStyle.Fill;
            this.dGVFlood.Location = new System.Drawing.Point(3, 3);
            this.dGVFlood.Name = "dGVFlood";
            this.dGVFlood.RowTemplate.Height = 23;
            this.dGVFlood.Size = new System.Drawing.Size(974, 558);
            this.dGVFlood.TabIndex = 0;
            // 
            // ColumnID
            // 
            this.ColumnID.HeaderText = "序号";
            this.ColumnID.Name = "ColumnID";
            this.ColumnID.Width = 60;
            // 
            // ColumnTime
            // 
            this.ColumnTime.HeaderText = "时间";
            this.ColumnTime.Name = "ColumnTime";
            this.ColumnTime.Width = 130;
            // 
            // ColumnTypicalFlood
            // 
            this.ColumnTypicalFlood.HeaderText = "Q典型";
            this.ColumnTypicalFlood.Name = "ColumnTypicalFlood";
            // 
            // ColumnDesignFlood
            // 
            this.ColumnDesignFlood.HeaderText = "Q设计";
            this.ColumnDesignFlood.Name = "ColumnDesignFlood";
            // 
            // ColumnDesignDischarge
            // 
            this.ColumnDesignDischarge.HeaderText = "Q设计(取整)";
            this.ColumnDesignDischarge.Name = "ColumnDesignDischarge";
            // 
            // menuStrip1
            // 
            this.menuStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.文件FToolStripMenuItem,
            this.参数PToolStripMenuItem,
            this.帮助HToolStripMenuItem});
            this.menuStrip1.Location = new System.Drawing.Point(0, 0);
            this.menuStrip1.Name = "menuStrip1";
            this.menuStrip1.Size = new System.Drawing.Size(1016, 25);
            this.menuStrip1.TabIndex = 26;
            this.menuStrip1.Text = "menuStrip1";
            // 
            // 文件FToolStripMenuItem
            // 
            this.文件FToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.保存SToolStripMenuItem,
            this.退出EToolStripMenuItem});
            this.文件FToolStripMenuItem.Name = "文件FToolStripMenuItem";
            this.文件FToolStripMenuItem.Size = new System.Drawing.Size(58, 21);
            this.文件FToolStripMenuItem.Text = "文件(&F)";
            // 
            // 保存SToolStripMenuItem
            // 
            this.保存SToolStripMenuItem.Name = "保存SToolStripMenuItem";
            this.保存SToolStripMenuItem.Size = new System.Drawing.Size(115, 22);
            this.保存SToolStripMenuItem.Text = "保存(&S)";
            this.保存SToolStripMenuItem.Click += new System.EventHandler(this.保存SToolStripMenuItem_Click);
            // 
            // 退出EToolStripMenuItem
            // 
            this.退出EToolStripMenuItem.Name = "退出EToolStripMenuItem";
            this.退出EToolStripMenuItem.Size = new System.Drawing.Size(115, 22);
            this.退出EToolStripMenuItem.Text = "退出(&E)";
            this.退出EToolStripMenuItem.Click += new System.EventHandler(this.退出EToolStripMenuItem_Click);
            // 
            // 参数PToolStripMenuItem
            // 
            this.参数PToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.设置参数SToolStripMenuItem,
            this.从数据文件读入参数ToolStripMenuItem});
            this.参数PToolStripMenuItem.Name = "参数PToolStripMenuItem";
            this.参数PToolStripMenuItem.Size = new System.Drawing.Size(59, 21);
            this.参数PToolStripMenuItem.Text = "参数(&P)";
            // 
            // 设置参数SToolStripMenuItem
            // 
            this.设置参数SToolStripMenuItem.Name = "设置参数SToolStripMenuItem";
            this.设置参数SToolStripMenuItem.Size = new System.Drawing.Size(200, 22);
            this.设置参数SToolStripMenuItem.Text = "设置参数(&S)";
            this.设置参数SToolStripMenuItem.Click += new System.EventHandler(this.设置参数SToolStripMenuItem_Click);
            // 
            // 从数据文件读入参数ToolStripMenuItem
            // 
            this.从数据文件读入参数ToolStripMenuItem.Name = "从数据文件读入参数ToolStripMenuItem";
            this.从数据文件读入参数ToolStripMenuItem.Size = new System.Drawing.Size(200, 22);
            this.从数据文件读入参数ToolStripMenuItem.Text = "从数据文件读入参数(&R)";
            this.从数据文件读入参数ToolStripMenuItem.Click += new System.EventHandler(this.从数据文件读入参数ToolStripMenuItem_Click);
            // 
            // 帮助HToolStripMenuItem
            // 
            this.帮助HToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.联系我CToolStripMenuItem});
            this.帮助HToolStripMenuItem.Name = "帮助HToolStripMenuItem";
            this.帮助HToolStripMenuItem.Size = new System.Drawing.Size(97, 21);
            this.帮助HToolStripMenuItem.Text = "帮助和联系(H)";
            // 
            // 联系我CToolStripMenuItem
            // 
            this.联系我CToolStripMenuItem.Name = "联系我CToolStripMenuItem";
            this.联系我CToolStripMenuItem.Size = new System.Drawing.Size(152, 22);
            this.联系我CToolStripMenuItem.Text = "联系我(&C)";
            this.联系我CToolStripMenuItem.Click += new System.EventHandler(this.联系我CToolStripMenuItem_Click);
            // 
            // tabControl1
            // 
            this.tabControl1.Controls.Add(this.tabPageFloodChart);
            this.tabControl1.Controls.Add(this.tabPageResult);
            this.tabControl1.Location = new System.Drawing.Point(8, 30);
            this.tabControl1.Name = "tabControl1";
            this.tabControl1.SelectedIndex = 0;
            this.tabControl1.Size = new System.Drawing.Size(988, 590);
            this.tabControl1.TabIndex = 31;
            // 
            // tabPageFloodChart
            // 
            this.tabPageFloodChart.Controls.Add(this.panelFloodChart);
            this.tabPageFloodChart.Location = new System.Drawing.Point(4, 22);
            this.tabPageFloodChart.Name = "tabPageFloodChart";
            this.tabPageFloodChart.Padding = new System.Windows.Forms.Padding(3);
            this.tabPageFloodChart.Size = new System.Drawing.Size(980, 564);
            this.tabPageFloodChart.TabIndex = 0;
            this.tabPageFloodChart.Text = "洪水过程图";
            this.tabPageFloodChart.UseVisualStyleBackColor = true;
            // 
            // tabPageResult
            // 
            this.tabPageResult.Controls.Add(this.dGVFlood);
            this.tabPageResult.Location = new System.Drawing.Point(4, 22);
            this.tabPageResult.Name = "tabPageResult";
            this.tabPageResult.Padding = new System.Windows.Forms.Padding(3);
            this.tabPageResult.Size = new System.Drawing.Size(980, 564);
            this.tabPageResult.TabIndex = 1;
            this.tabPageResult.Text = "洪水过程";
            this.tabPageResult.UseVisualStyleBackColor = true;
            // 
            // oFDSelectParametersFile
            // 
            this.oFDSelectParametersFile.Filter = "文本文件|*.txt";
            // 
            // frFloodMagnification
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 12F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(1016, 706);
            this.Controls.Add(this.tabControl1);
            this.Controls.Add(this.groupBox2);
            this.Controls.Add(this.statusStrip1);
            this.Controls.Add(this.menuStrip1);
            this.MainMenuStrip = this.menuStrip1;
            this.Name = "frFloodMagnification";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "同频率放大洪水过程软件1.0(和源水利箫石)";
            this.WindowState = System.Windows.Forms.FormWindowState.Maximized;
            this.Load += new System.EventHandler(this.frFloodMagnification_Load);
            this.statusStrip1.ResumeLayout(false);
            this.statusStrip1.PerformLayout();
            this.groupBox2.ResumeLayout(false);
            this.groupBox2.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numericUpDownModify)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.dGVFlood)).EndInit();
            this.menuStrip1.ResumeLayout(false);
            this.menuStrip1.PerformLayout();
            this.tabControl1.ResumeLayout(false);
            this.tabPageFloodChart.ResumeLayout(false);
            this.tabPageResult.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        #endregion

        private System.Windows.Forms.StatusStrip statusStrip1;
        private System.Windows.Forms.ToolStripStatusLabel toolStripStatusLabel1;
        private System.Windows.Forms.Panel panelFloodChart;
        private System.Windows.Forms.Label label15;
        private System.Windows.Forms.HScrollBar hScrollBarSelectDataPoint;
        private System.Windows.Forms.GroupBox groupBox2;
        private System.Windows.Forms.Label label16;
        private System.Windows.Forms.TextBox tBPrecision;
        private System.Windows.Forms.Label label17;
        private System.Windows.Forms.DataGridView dGVFlood;
        private System.Windows.Forms.NumericUpDown numericUpDownModify;
        private System.Windows.Forms.MenuStrip menuStrip1;
        private System.Windows.Forms.ToolStripMenuItem 文件FToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem 退出EToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem 参数PToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem 帮助HToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem 设置参数SToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem 保存SToolStripMenuItem;
        private System.Windows.Forms.TabControl tabControl1;
        private System.Windows.Forms.TabPage tabPageFloodChart;
        private System.Windows.Forms.TabPage tabPageResult;
        private System.Windows.Forms.FolderBrowserDialog fBDSave;
        private System.Windows.Forms.ToolStripMenuItem 从数据文件读入参数ToolStripMenuItem;
        private System.Windows.Forms.OpenFileDialog oFDSelectParametersFile;
        private System.Windows.Forms.DataGridViewTextBoxColumn ColumnID;
        private System.Windows.Forms.DataGridViewTextBoxColumn ColumnTime;
        private System.Windows.Forms.DataGridViewTextBoxColumn ColumnTypicalFlood;
        private System.Windows.Forms.DataGridViewTextBoxColumn ColumnDesignFlood;
        private System.Windows.Forms.DataGridViewTextBoxColumn ColumnDesignDischarge;
        private System.Windows.Forms.ToolStripMenuItem 联系我CToolStripMenuItem;
    }
}
