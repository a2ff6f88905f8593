namespace WirelessPlugIn
{
    partial class Form3
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.Windows.Forms.TreeNode treeNode1 = new System.Windows.Forms.TreeNode("DWS-4026");
            System.Windows.Forms.TreeNode treeNode2 = new System.Windows.Forms.TreeNode("Switch", new System.Windows.Forms.TreeNode[] {
            treeNode1});
            System.Windows.Forms.TreeNode treeNode3 = new System.Windows.Forms.TreeNode("DWL-8600AP");
            System.Windows.Forms.TreeNode treeNode4 = new System.Windows.Forms.TreeNode("Access Point", new System.Windows.Forms.TreeNode[] {
            treeNode3});
            this.panel1 = new System.Windows.Forms.Panel();
            this.Tool = new System.Windows.Forms.Button();
            this.Monitor = new System.Windows.Forms.Button();
            this.Configuration = new System.Windows.Forms.Button();
            this.pictureBox1 = new System.Windows.Forms.PictureBox();
            this.panel3 = new System.Windows.Forms.Panel();
            this.splitter1 = new System.Windows.Forms.Splitter();
            this.saveSeparate = new System.Windows.Forms.PictureBox();
            this.SaveChanges = new System.Windows.Forms.Button();
            this.DownLoadSwitchSeparate = new System.Windows.Forms.PictureBox();
            this.DownLoadAPSeparate = new System.Windows.Forms.PictureBox();
            this.DownLoadFileToAP = new System.Windows.Forms.Button();
            this.DownLoadFileToSwitch = new System.Windows.Forms.Button();
            this.GroupClient = new System.Windows.Forms.Button();
            this.GroupAP = new System.Windows.Forms.Button();
            this.ClientCount = new System.Windows.Forms.Button();
            this.ManagedAPStatus = new System.Windows.Forms.Button();
            this.AllAPStatus = new System.Windows.Forms.Button();
            this.ApCount = new System.Windows.Forms.Button();
            this.GroupSwitch = new System.Windows.Forms.Button();
            this.SwitchStatus = new System.Windows.Forms.Button();
            this.APSeparate = new System.Windows.Forms.PictureBox();
            this.ClientSeparate = new System.Windows.Forms.PictureBox();
            this.SwitchSeparate = new System.Windows.Forms.PictureBox();
            this.GlobalSeparate = new System.Windows.Forms.PictureBox();
            this.GroupGlobal = new System.Windows.Forms.Button();
            this.Global = new System.Windows.Forms.Button();
            this.panel2 = new System.Windows.Forms.Panel();
            this.AssociatedClientStatus = new System.Windows.Forms.Button();
            this.panel4 = new System.Windows.Forms.Panel();
            this.splitContainer1 = new System.Windows.Forms.SplitContainer();
            this.treeView2 = new System.Windows.Forms.TreeView();
            this.panel5 = new System.Windows.Forms.Panel();
            this.panel1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.saveSeparate)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.DownLoadSwitchSeparate)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.DownLoadAPSeparate)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.APSeparate)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ClientSeparate)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.SwitchSeparate)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.GlobalSeparate)).BeginInit();
            this.panel2.SuspendLayout();
            this.splitContainer1.Panel1.SuspendLayout();
            this.splitContainer1.Panel2.SuspendLayout();
            this.splitContainer1.SuspendLayout();
            this.SuspendLayout();
            // 
            // panel1
            // 
            this.panel1.BackColor = System.Drawing.Color.FromArgb(208, 224, 234);
            this.panel1.Controls.Add(this.Tool);
            this.panel1.Controls.Add(this.Monitor);
            this.panel1.Controls.Add(this.Configuration);
            this.panel1.Controls.Add(this.pictureBox1);
            this.panel1.Dock = System.Windows.Forms.DockStyle.Top;
            this.panel1.Location = new System.Drawing.Point(0, 0);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(1043, 30);
            this.panel1.TabIndex = 3;
            // 
            // Tool
            // 
            this.Tool.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(94, 129, 153);
            this.Tool.FlatAppearance.BorderSize = 0;
            this.Tool.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(94, 129, 153);
            this.Tool.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.Tool.Image = global::WirelessPlugIn.Properties.Resources.Tool_Normal;
            this.Tool.Location = new System.Drawing.Point(218, 0);
            this.Tool.Name = "Tool";
            this.Tool.Size = new System.Drawing.Size(90, 29);
            this.Tool.TabIndex = 5;
            this.Tool.UseVisualStyleBackColor = true;
            this.Tool.MouseLeave += new System.EventHandler(this.Tool_MouseLeave);
            this.Tool.MouseDown += new System.Windows.Forms.MouseEventHandler(this.Tool_MouseDown);
            this.Tool.MouseHover += new System.EventHandler(this.Tool_MouseHover);
            // 
            // Monitor
            // 
            this.Monitor.FlatAppearance.BorderSize = 0;
            this.Monitor.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(94, 129, 153);
            this.Monitor.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.Monitor.Image = global::WirelessPlugIn.Properties.Resources.Monitor_Normal1;
            this.Monitor.Location = new System.Drawing.Point(128, 0);
            this.Monitor.Name = "Monitor";
            this.Monitor.Size = new System.Drawing.Size(90, 29);
            this.Monitor.TabIndex = 4;
            this.Monitor.UseVisualStyleBackColor = true;
            this.Monitor.MouseLeave += new System.EventHandler(this.Monitor_MouseLeave);
            this.Monitor.MouseDown += new System.Windows.Forms.MouseEventHandler(this.Monitor_MouseDown);
            this.Monitor.MouseHover += new System.EventHandler(this.Monitor_MouseHover);
            // 
            // Configuration
            // 
            this.Configuration.Enabled = false;
            this.Configuration.FlatAppearance.BorderSize = 0;
            this.Configuration.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(94, 129, 153);
            this.Configuration.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.Configuration.Image = global::WirelessPlugIn.Properties.Resources.Config_Normal;
            this.Configuration.Location = new System.Drawing.Point(38, 0);
            this.Configuration.Name = "Configuration";
            this.Configuration.Size = new System.Drawing.Size(90, 29);
            this.Configuration.TabIndex = 1;
            this.Configuration.UseVisualStyleBackColor = true;
            this.Configuration.MouseLeave += new System.EventHandler(this.Configuration_MouseLeave);
            this.Configuration.MouseDown += new System.Windows.Forms.MouseEventHandler(this.Configuration_MouseDown);
            this.Configuration.MouseHover += new System.EventHandler(this.Configuration_MouseHover);
            // 
            // pictureBox1
            // 
            this.pictureBox1.Image = global::WirelessPlugIn.Properties.Resources.mark;
            this.pictureBox1.Location = new System.Drawing.Point(0, 0);
            this.pictureBox1.Name = "pictureBox1";
            this.pictureBox1.Size = new System.Drawing.Size(40, 30);
            this.pictureBox1.TabIndex = 0;
            this.pictureBox1.TabStop = false;
            // 
            // panel3
            // 
            this.panel3.BackColor = System.Drawing.Color.FromArgb(112, 141, 159);
            this.panel3.Dock = System.Windows.Forms.DockStyle.Top;
            this.panel3.Location = new System.Drawing.Point(0, 90);
            this.panel3.Name = "panel3";
            this.panel3.Size = new System.Drawing.Size(1043, 10);
            this.panel3.TabIndex = 7;
            // 
            // splitter1
            // 
            this.splitter1.Location = new System.Drawing.Point(0, 100);
            this.splitter1.Name = "splitter1";
            this.splitter1.Size = new System.Drawing.Size(3, 445);
            this.splitter1.TabIndex = 32;
            this.splitter1.TabStop = false;
            // 
            // saveSeparate
            // 
            this.saveSeparate.BackgroundImage = global::WirelessPlugIn.Properties.Resources.SeparateLine;
            this.saveSeparate.Location = new System.Drawing.Point(961, 30);
            this.saveSeparate.Name = "saveSeparate";
            this.saveSeparate.Size = new System.Drawing.Size(2, 70);
            this.saveSeparate.TabIndex = 34;
            this.saveSeparate.TabStop = false;
            // 
            // SaveChanges
            // 
            this.SaveChanges.BackgroundImage = global::WirelessPlugIn.Properties.Resources.Sub_SaveChanges_Normal;
            this.SaveChanges.FlatAppearance.BorderSize = 0;
            this.SaveChanges.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.SaveChanges.Location = new System.Drawing.Point(963, 0);
            this.SaveChanges.Name = "SaveChanges";
            this.SaveChanges.Size = new System.Drawing.Size(80, 60);
            this.SaveChanges.TabIndex = 33;
            this.SaveChanges.UseVisualStyleBackColor = true;
            this.SaveChanges.MouseLeave += new System.EventHandler(this.SaveChanges_MouseLeave);
            this.SaveChanges.MouseDown += new System.Windows.Forms.MouseEventHandler(this.SaveChanges_MouseDown);
            this.SaveChanges.MouseHover += new System.EventHandler(this.SaveChanges_MouseHover);
            // 
            // DownLoadSwitchSeparate
            // 
            this.DownLoadSwitchSeparate.BackgroundImage = global::WirelessPlugIn.Properties.Resources.SeparateLine;
            this.DownLoadSwitchSeparate.Location = new System.Drawing.Point(80, 30);
            this.DownLoadSwitchSeparate.Name = "DownLoadSwitchSeparate";
            this.DownLoadSwitchSeparate.Size = new System.Drawing.Size(2, 70);
            this.DownLoadSwitchSeparate.TabIndex = 30;
            this.DownLoadSwitchSeparate.TabStop = false;
            // 
            // DownLoadAPSeparate
            // 
            this.DownLoadAPSeparate.BackgroundImage = global::WirelessPlugIn.Properties.Resources.SeparateLine;
            this.DownLoadAPSeparate.Location = new System.Drawing.Point(163, 30);
            this.DownLoadAPSeparate.Name = "DownLoadAPSeparate";
            this.DownLoadAPSeparate.Size = new System.Drawing.Size(2, 70);
            this.DownLoadAPSeparate.TabIndex = 29;
            this.DownLoadAPSeparate.TabStop = false;
            // 
            // DownLoadFileToAP
            // 
            this.DownLoadFileToAP.BackgroundImage = global::WirelessPlugIn.Properties.Resources.Sub_DownloadSoftwaretoAP_Normal;
            this.DownLoadFileToAP.FlatAppearance.BorderSize = 0;
            this.DownLoadFileToAP.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.DownLoadFileToAP.Location = new System.Drawing.Point(82, 30);
            this.DownLoadFileToAP.Name = "DownLoadFileToAP";
            this.DownLoadFileToAP.Size = new System.Drawing.Size(80, 60);
            this.DownLoadFileToAP.TabIndex = 26;
            this.DownLoadFileToAP.UseVisualStyleBackColor = true;
            this.DownLoadFileToAP.MouseLeave += new System.EventHandler(this.DownLoadFileToAP_MouseLeave);
            this.DownLoadFileToAP.MouseDown += new System.Windows.Forms.MouseEventHandler(this.DownLoadFileToAP_MouseDown);
            this.DownLoadFileToAP.MouseHover += new System.EventHandler(this.DownLoadFileToAP_MouseHover);
            // 
            // DownLoadFileToSwitch
            // 
            this.DownLoadFileToSwitch.BackgroundImage = global::WirelessPlugIn.Properties.Resources.Sub_DownloadFiletoSwitch_Normal;
            this.DownLoadFileToSwitch.FlatAppearance.BorderSize = 0;
            this.DownLoadFileToSwitch.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.DownLoadFileToSwitch.Location = new System.Drawing.Point(0, 30);
            this.DownLoadFileToSwitch.Name = "DownLoadFileToSwitch";
            this.DownLoadFileToSwitch.Size = new System.Drawing.Size(80, 60);
            this.DownLoadFileToSwitch.TabIndex = 25;
            this.DownLoadFileToSwitch.UseVisualStyleBackColor = true;
            this.DownLoadFileToSwitch.MouseLeave += new System.EventHandler(this.DownLoadFileToSwitch_MouseLeave);
            this.DownLoadFileToSwitch.MouseDown += new System.Windows.Forms.MouseEventHandler(this.DownLoadFileToSwitch_MouseDown);
            this.DownLoadFileToSwitch.MouseHover += new System.EventHandler(this.DownLoadFileToSwitch_MouseHover);
            // 
            // GroupClient
            // 
            this.GroupClient.BackgroundImage = global::WirelessPlugIn.Properties.Resources.GroupName_Client_unselect;
            this.GroupClient.FlatAppearance.BorderSize = 0;
            this.GroupClient.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.GroupClient.Location = new System.Drawing.Point(406, 90);
            this.GroupClient.Name = "GroupClient";
            this.GroupClient.Size = new System.Drawing.Size(160, 10);
            this.GroupClient.TabIndex = 22;
            this.GroupClient.UseVisualStyleBackColor = true;
            // 
            // GroupAP
            // 
            this.GroupAP.BackgroundImage = global::WirelessPlugIn.Properties.Resources.GroupName_AP_unselect1;
            this.GroupAP.FlatAppearance.BorderSize = 0;
            this.GroupAP.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.GroupAP.Location = new System.Drawing.Point(164, 90);
            this.GroupAP.Name = "GroupAP";
            this.GroupAP.Size = new System.Drawing.Size(240, 10);
            this.GroupAP.TabIndex = 21;
            this.GroupAP.UseVisualStyleBackColor = true;
            // 
            // ClientCount
            // 
            this.ClientCount.BackgroundImage = global::WirelessPlugIn.Properties.Resources.Sub_ClientCount_Normal;
            this.ClientCount.FlatAppearance.BorderSize = 0;
            this.ClientCount.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.ClientCount.Location = new System.Drawing.Point(406, 30);
            this.ClientCount.Name = "ClientCount";
            this.ClientCount.Size = new System.Drawing.Size(80, 60);
            this.ClientCount.TabIndex = 19;
            this.ClientCount.UseVisualStyleBackColor = true;
            this.ClientCount.MouseLeave += new System.EventHandler(this.ClientCount_MouseLeave);
            this.ClientCount.MouseDown += new System.Windows.Forms.MouseEventHandler(this.ClientCount_MouseDown);
            this.ClientCount.MouseHover += new System.EventHandler(this.ClientCount_MouseHover);
            // 
            // ManagedAPStatus
            // 
            this.ManagedAPStatus.BackgroundImage = global::WirelessPlugIn.Properties.Resources.Sub_ManagedAPStatus_Normal;
            this.ManagedAPStatus.FlatAppearance.BorderSize = 0;
            this.ManagedAPStatus.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.ManagedAPStatus.Location = new System.Drawing.Point(324, 30);
            this.ManagedAPStatus.Name = "ManagedAPStatus";
            this.ManagedAPStatus.Size = new System.Drawing.Size(80, 60);
            this.ManagedAPStatus.TabIndex = 18;
            this.ManagedAPStatus.UseVisualStyleBackColor = true;
            this.ManagedAPStatus.MouseLeave += new System.EventHandler(this.ManagedAPStatus_MouseLeave);
            this.ManagedAPStatus.MouseDown += new System.Windows.Forms.MouseEventHandler(this.ManagedAPStatus_MouseDown);
            this.ManagedAPStatus.MouseHover += new System.EventHandler(this.ManagedAPStatus_MouseHover);
            // 
            // AllAPStatus
            // 
            this.AllAPStatus.BackgroundImage = global::WirelessPlugIn.Properties.Resources.Sub_AllAPStatus_Normal;
            this.AllAPStatus.FlatAppearance.BorderSize = 0;
            this.AllAPStatus.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.AllAPStatus.Location = new System.Drawing.Point(244, 30);
            this.AllAPStatus.Name = "AllAPStatus";
            this.AllAPStatus.Size = new System.Drawing.Size(80, 60);
            this.AllAPStatus.TabIndex = 17;
            this.AllAPStatus.UseVisualStyleBackColor = true;
            this.AllAPStatus.MouseLeave += new System.EventHandler(this.AllAPStatus_MouseLeave);
            this.AllAPStatus.MouseDown += new System.Windows.Forms.MouseEventHandler(this.AllAPStatus_MouseDown);
            this.AllAPStatus.MouseHover += new System.EventHandler(this.AllAPStatus_MouseHover);
            // 
            // ApCount
            // 
            this.ApCount.BackgroundImage = global::WirelessPlugIn.Properties.Resources.Sub_APCount_Normal;
            this.ApCount.FlatAppearance.BorderSize = 0;
            this.ApCount.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.ApCount.Location = new System.Drawing.Point(164, 30);
            this.ApCount.Name = "ApCount";
            this.ApCount.Size = new System.Drawing.Size(80, 60);
            this.ApCount.TabIndex = 16;
            this.ApCount.UseVisualStyleBackColor = true;
            this.ApCount.MouseLeave += new System.EventHandler(this.ApCount_MouseLeave);
            this.ApCount.MouseDown += new System.Windows.Forms.MouseEventHandler(this.ApCount_MouseDown);
            this.ApCount.MouseHover += new System.EventHandler(this.ApCount_MouseHover);
            // 
            // GroupSwitch
            // 
            this.GroupSwitch.BackgroundImage = global::WirelessPlugIn.Properties.Resources.GroupName_Switch_unselect1;
            this.GroupSwitch.FlatAppearance.BorderSize = 0;
            this.GroupSwitch.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.GroupSwitch.Location = new System.Drawing.Point(82, 90);
            this.GroupSwitch.Name = "GroupSwitch";
            this.GroupSwitch.Size = new System.Drawing.Size(80, 10);
            this.GroupSwitch.TabIndex = 15;
            this.GroupSwitch.UseVisualStyleBackColor = true;
            // 
            // SwitchStatus
            // 
            this.SwitchStatus.BackgroundImage = global::WirelessPlugIn.Properties.Resources.Sub_SwitchStatus_Normal;
            this.SwitchStatus.FlatAppearance.BorderSize = 0;
            this.SwitchStatus.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.SwitchStatus.Location = new System.Drawing.Point(82, 30);
            this.SwitchStatus.Name = "SwitchStatus";
            this.SwitchStatus.Size = new System.Drawing.Size(80, 60);
            this.SwitchStatus.TabIndex = 14;
            this.SwitchStatus.UseVisualStyleBackColor = true;
            this.SwitchStatus.MouseLeave += new System.EventHandler(this.SwitchStatus_MouseLeave);
            this.SwitchStatus.MouseDown += new System.Windows.Forms.MouseEventHandler(this.SwitchStatus_MouseDown);
            this.SwitchStatus.MouseHover += new System.EventHandler(this.SwitchStatus_MouseHover);
            // 
            // APSeparate
            // 
            this.APSeparate.BackgroundImage = global::WirelessPlugIn.Properties.Resources.SeparateLine;
            this.APSeparate.Location = new System.Drawing.Point(404, 30);
            this.APSeparate.Name = "APSeparate";
            this.APSeparate.Size = new System.Drawing.Size(2, 70);
            this.APSeparate.TabIndex = 13;
            this.APSeparate.TabStop = false;
            // 
            // ClientSeparate
            // 
            this.ClientSeparate.BackgroundImage = global::WirelessPlugIn.Properties.Resources.SeparateLine;
            this.ClientSeparate.Location = new System.Drawing.Point(566, 30);
            this.ClientSeparate.Name = "ClientSeparate";
            this.ClientSeparate.Size = new System.Drawing.Size(2, 70);
            this.ClientSeparate.TabIndex = 12;
            this.ClientSeparate.TabStop = false;
            // 
            // SwitchSeparate
            // 
            this.SwitchSeparate.BackgroundImage = global::WirelessPlugIn.Properties.Resources.SeparateLine;
            this.SwitchSeparate.Location = new System.Drawing.Point(162, 30);
            this.SwitchSeparate.Name = "SwitchSeparate";
            this.SwitchSeparate.Size = new System.Drawing.Size(2, 70);
            this.SwitchSeparate.TabIndex = 10;
            this.SwitchSeparate.TabStop = false;
            // 
            // GlobalSeparate
            // 
            this.GlobalSeparate.BackgroundImage = global::WirelessPlugIn.Properties.Resources.SeparateLine;
            this.GlobalSeparate.Location = new System.Drawing.Point(80, 30);
            this.GlobalSeparate.Name = "GlobalSeparate";
            this.GlobalSeparate.Size = new System.Drawing.Size(2, 70);
            this.GlobalSeparate.TabIndex = 9;
            this.GlobalSeparate.TabStop = false;
            // 
            // GroupGlobal
            // 
            this.GroupGlobal.BackgroundImage = global::WirelessPlugIn.Properties.Resources.GroupName_Global_unselect;
            this.GroupGlobal.FlatAppearance.BorderSize = 0;
            this.GroupGlobal.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.GroupGlobal.Location = new System.Drawing.Point(0, 90);
            this.GroupGlobal.Name = "GroupGlobal";
            this.GroupGlobal.Size = new System.Drawing.Size(80, 10);
            this.GroupGlobal.TabIndex = 8;
            this.GroupGlobal.UseVisualStyleBackColor = true;
            // 
            // Global
            // 
            this.Global.BackgroundImage = global::WirelessPlugIn.Properties.Resources.Sub_global_Normal1;
            this.Global.FlatAppearance.BorderSize = 0;
            this.Global.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.Global.Location = new System.Drawing.Point(0, 30);
            this.Global.Name = "Global";
            this.Global.Size = new System.Drawing.Size(80, 60);
            this.Global.TabIndex = 5;
            this.Global.UseVisualStyleBackColor = true;
            this.Global.MouseLeave += new System.EventHandler(this.Global_MouseLeave);
            this.Global.MouseDown += new System.Windows.Forms.MouseEventHandler(this.Global_MouseDown);
            this.Global.MouseHover += new System.EventHandler(this.Global_MouseHover);
            // 
            // panel2
            // 
            this.panel2.BackgroundImage = global::WirelessPlugIn.Properties.Resources.Sub_Menu_BG1;
            this.panel2.Controls.Add(this.AssociatedClientStatus);
            this.panel2.Controls.Add(this.SaveChanges);
            this.panel2.Dock = System.Windows.Forms.DockStyle.Top;
            this.panel2.Location = new System.Drawing.Point(0, 30);
            this.panel2.Name = "panel2";
            this.panel2.Size = new System.Drawing.Size(1043, 60);
            this.panel2.TabIndex = 4;
            // 
            // AssociatedClientStatus
            // 
            this.AssociatedClientStatus.BackgroundImage = global::WirelessPlugIn.Properties.Resources.Sub_AssociatedClientStatus_Normal;
            this.AssociatedClientStatus.FlatAppearance.BorderSize = 0;
            this.AssociatedClientStatus.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.AssociatedClientStatus.Location = new System.Drawing.Point(486, 0);
            this.AssociatedClientStatus.Name = "AssociatedClientStatus";
            this.AssociatedClientStatus.Size = new System.Drawing.Size(80, 60);
            this.AssociatedClientStatus.TabIndex = 24;
            this.AssociatedClientStatus.UseVisualStyleBackColor = true;
            this.AssociatedClientStatus.MouseLeave += new System.EventHandler(this.AssociatedClientStatus_MouseLeave);
            this.AssociatedClientStatus.MouseDown += new System.Windows.Forms.MouseEventHandler(this.AssociatedClientStatus_MouseDown);
            this.AssociatedClientStatus.MouseHover += new System.EventHandler(this.AssociatedClientStatus_MouseHover);
            // 
            // panel4
            // 
            this.panel4.BackColor = System.Drawing.Color.FromArgb(207, 224, 234);
            this.panel4.Dock = System.Windows.Forms.DockStyle.Top;
            this.panel4.Location = new System.Drawing.Point(3, 100);
            this.panel4.Name = "panel4";
            this.panel4.Size = new System.Drawing.Size(1040, 10);
            this.panel4.TabIndex = 35;
            // 
            // splitContainer1
            // 
            this.splitContainer1.BackColor = System.Drawing.Color.AliceBlue;
            this.splitContainer1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.splitContainer1.Location = new System.Drawing.Point(3, 110);
            this.splitContainer1.Name = "splitContainer1";
            // 
            // splitContainer1.Panel1
            // 
            this.splitContainer1.Panel1.Controls.Add(this.treeView2);
            // 
            // splitContainer1.Panel2
            // 
            this.splitContainer1.Panel2.Controls.Add(this.panel5);
            this.splitContainer1.Size = new System.Drawing.Size(1040, 435);
            this.splitContainer1.SplitterDistance = 216;
            this.splitContainer1.TabIndex = 36;
            // 
            // treeView2
            // 
            this.treeView2.BackColor = System.Drawing.Color.AliceBlue;
            this.treeView2.Dock = System.Windows.Forms.DockStyle.Fill;
            this.treeView2.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(134)));
            this.treeView2.Location = new System.Drawing.Point(0, 0);
            this.treeView2.Name = "treeView2";
            treeNode1.Name = "Node11";
            treeNode1.Text = "DWS-4026";
            treeNode2.Name = "Node0";
            treeNode2.Text = "Switch";
            treeNode3.Name = "Node12";
            treeNode3.Text = "DWL-8600AP";
            treeNode4.Name = "Node1";
            treeNode4.Text = "Access Point";
            this.treeView2.Nodes.AddRange(new System.Windows.Forms.TreeNode[] {
            treeNode2,
            treeNode4});
            this.treeView2.Size = new System.Drawing.Size(216, 435);
            this.treeView2.TabIndex = 8;
            this.treeView2.NodeMouseClick += new System.Windows.Forms.TreeNodeMouseClickEventHandler(this.treeView2_NodeMouseClick);
            // 
            // panel5
            // 
            this.panel5.BackColor = System.Drawing.Color.AliceBlue;
            this.panel5.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panel5.Location = new System.Drawing.Point(0, 0);
            this.panel5.Name = "panel5";
            this.panel5.Size = new System.Drawing.Size(820, 435);
            this.panel5.TabIndex = 3;
            // 
            // Form3
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(1043, 545);
            this.Controls.Add(this.splitContainer1);
            this.Controls.Add(this.panel4);
            this.Controls.Add(this.saveSeparate);
            this.Controls.Add(this.splitter1);
            this.Controls.Add(this.DownLoadSwitchSeparate);
            this.Controls.Add(this.DownLoadAPSeparate);
            this.Controls.Add(this.DownLoadFileToAP);
            this.Controls.Add(this.DownLoadFileToSwitch);
            this.Controls.Add(this.GroupClient);
            this.Controls.Add(this.GroupAP);
            this.Controls.Add(this.ClientCount);
            this.Controls.Add(this.ManagedAPStatus);
            this.Controls.Add(this.AllAPStatus);
            this.Controls.Add(this.ApCount);
            this.Controls.Add(this.GroupSwitch);
            this.Controls.Add(this.SwitchStatus);
            this.Controls.Add(this.APSeparate);
            this.Controls.Add(this.ClientSeparate);
            this.Controls.Add(this.SwitchSeparate);
            this.Controls.Add(this.GlobalSeparate);
            this.Controls.Add(this.GroupGlobal);
            this.Controls.Add(this.panel3);
            this.Controls.Add(this.Global);
            this.Controls.Add(this.panel2);
            this.Controls.Add(this.panel1);
            this.Name = "Form3";
            this.Text = "Wireless PlugIn";
            this.WindowState = System.Windows.Forms.FormWindowState.Maximized;
            this.Resize += new System.EventHandler(this.Form3_Resize);
            this.panel1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.saveSeparate)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.DownLoadSwitchSeparate)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.DownLoadAPSeparate)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.APSeparate)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ClientSeparate)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.SwitchSeparate)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.GlobalSeparate)).EndInit();
            this.panel2.ResumeLayout(false);
            this.splitContainer1.Panel1.ResumeLayout(false);
            this.splitContainer1.Panel2.ResumeLayout(false);
            this.splitContainer1.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.Panel panel1;
        private System.Windows.Forms.Button Configuration;
        private System.Windows.Forms.PictureBox pictureBox1;
        private System.Windows.Forms.Button Monitor;
        private System.Windows.Forms.Panel panel2;
        private System.Windows.Forms.Button Global;
        private System.Windows.Forms.Panel panel3;
        private System.Windows.Forms.Button GroupGlobal;
        private System.Windows.Forms.PictureBox GlobalSeparate;
        private System.Windows.Forms.PictureBox SwitchSeparate;
        private System.Windows.Forms.PictureBox ClientSeparate;
        private System.Windows.Forms.PictureBox APSeparate;
        private System.Windows.Forms.Button SwitchStatus;
        private System.Windows.Forms.Button GroupSwitch;
        private System.Windows.Forms.Button ApCount;
        private System.Windows.Forms.Button AllAPStatus;
        private System.Windows.Forms.Button ManagedAPStatus;
        private System.Windows.Forms.Button ClientCount;
        private System.Windows.Forms.Button GroupAP;
        private System.Windows.Forms.Button GroupClient;
        private System.Windows.Forms.Button Tool;
        private System.Windows.Forms.Button AssociatedClientStatus;
        private System.Windows.Forms.Button DownLoadFileToSwitch;
        private System.Windows.Forms.Button DownLoadFileToAP;
        private System.Windows.Forms.PictureBox DownLoadAPSeparate;
        private System.Windows.Forms.PictureBox DownLoadSwitchSeparate;
        private System.Windows.Forms.Splitter splitter1;
        private System.Windows.Forms.Button SaveChanges;
        private System.Windows.Forms.PictureBox saveSeparate;
        private System.Windows.Forms.Panel panel4;
        public System.Windows.Forms.SplitContainer splitContainer1;
        private System.Windows.Forms.TreeView treeView2;
        private System.Windows.Forms.Panel panel5;
    }
}
