using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace FloodMagnification
{
    partial class frParameters
    {
        #region  Windows 窗体设计器生成的代码区域

        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        private System.Windows.Forms.GroupBox groupBox1;
        private System.Windows.Forms.TextBox tBModifiedDesignFloodW2;
        private System.Windows.Forms.ComboBox cBVolumnUnit;
        private System.Windows.Forms.Label label22;
        private System.Windows.Forms.Label label21;
        private System.Windows.Forms.TextBox tBModifiedDesignFloodW3;
        private System.Windows.Forms.Label label20;
        private System.Windows.Forms.TextBox tBModifiedDesignFloodW1;
        private System.Windows.Forms.Label label19;
        private System.Windows.Forms.TextBox tBW3Interval;
        private System.Windows.Forms.Label label11;
        private System.Windows.Forms.TextBox tBW3K;
        private System.Windows.Forms.Label label12;
        private System.Windows.Forms.TextBox tBDesignFloodW3;
        private System.Windows.Forms.Label label13;
        private System.Windows.Forms.TextBox tBTypicalFloodW3;
        private System.Windows.Forms.Label label14;
        private System.Windows.Forms.TextBox tBW2Interval;
        private System.Windows.Forms.Label label7;
        private System.Windows.Forms.TextBox tBW2K;
        private System.Windows.Forms.Label label8;
        private System.Windows.Forms.TextBox tBDesignFloodW2;
        private System.Windows.Forms.Label label9;
        private System.Windows.Forms.TextBox tBTypicalFloodW2;
        private System.Windows.Forms.Label label10;
        private System.Windows.Forms.TextBox tBW1Interval;
        private System.Windows.Forms.Label label4;
        private System.Windows.Forms.TextBox tBW1K;
        private System.Windows.Forms.Label labelW1K;
        private System.Windows.Forms.TextBox tBDesignFloodW1;
        private System.Windows.Forms.Label label5;
        private System.Windows.Forms.TextBox tBTypicalFloodW1;
        private System.Windows.Forms.Label label6;
        private System.Windows.Forms.TextBox tBQmK;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.TextBox tBDesignFloodQm;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.TextBox tBTypicalFloodQm;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.GroupBox groupBox2;
        private System.Windows.Forms.RadioButton radioButtonThree;
        private System.Windows.Forms.RadioButton radioButtonTwo;
        private System.Windows.Forms.RadioButton radioButtonOne;
        private System.Windows.Forms.Button btApply;
        private System.Windows.Forms.GroupBox groupBox3;
        private System.Windows.Forms.TextBox tBDataFile;
        private System.Windows.Forms.Label label18;
        private System.Windows.Forms.Button btSelectFile;
        private System.Windows.Forms.OpenFileDialog oFDTypicalFloodFile;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.tBModifiedDesignFloodW2 = new System.Windows.Forms.TextBox();
            this.cBVolumnUnit = new System.Windows.Forms.ComboBox();
            this.label22 = new System.Windows.Forms.Label();
            this.label21 = new System.Windows.Forms.Label();
            this.tBModifiedDesignFloodW3 = new System.Windows.Forms.TextBox();
            this.label20 = new System.Windows.Forms.Label();
            this.tBModifiedDesignFloodW1 = new System.Windows.Forms.TextBox();
            this.label19 = new System.Windows.Forms.Label();
            this.tBW3Interval = new System.Windows.Forms.TextBox();
            this.label11 = new System.Windows.Forms.Label();
            this.tBW3K = new System.Windows.Forms.TextBox();
            this.label12 = new System.Windows.Forms.Label();
            this.tBDesignFloodW3 = new System.Windows.Forms.TextBox();
            this.label13 = new System.Windows.Forms.Label();
            this.tBTypicalFloodW3 = new System.Windows.Forms.TextBox();
            this.label14 = new System.Windows.Forms.Label();
            this.tBW2Interval = new System.Windows.Forms.TextBox();
            this.label7 = new System.Windows.Forms.Label();
            this.tBW2K = new System.Windows.Forms.TextBox();
            this.label8 = new System.Windows.Forms.Label();
            this.tBDesignFloodW2 = new System.Windows.Forms.TextBox();
            this.label9 = new System.Windows.Forms.Label();
            this.tBTypicalFloodW2 = new System.Windows.Forms.TextBox();
            this.label10 = new System.Windows.Forms.Label();
            this.tBW1Interval = new System.Windows.Forms.TextBox();
            this.label4 = new System.Windows.Forms.Label();
            this.tBW1K = new System.Windows.Forms.TextBox();
            this.labelW1K = new System.Windows.Forms.Label();
            this.tBDesignFloodW1 = new System.Windows.Forms.TextBox();
            this.label5 = new System.Windows.Forms.Label();
            this.tBTypicalFloodW1 = new System.Windows.Forms.TextBox();
            this.label6 = new System.Windows.Forms.Label();
            this.tBQmK = new System.Windows.Forms.TextBox();
            this.label3 = new System.Windows.Forms.Label();
            this.tBDesignFloodQm = new System.Windows.Forms.TextBox();
            this.label2 = new System.Windows.Forms.Label();
            this.tBTypicalFloodQm = new System.Windows.Forms.TextBox();
            this.label1 = new System.Windows.Forms.Label();
            this.groupBox2 = new System.Windows.Forms.GroupBox();
            this.radioButtonThree = new System.Windows.Forms.RadioButton();
            this.radioButtonTwo = new System.Windows.Forms.RadioButton();
            this.radioButtonOne = new System.Windows.Forms.RadioButton();
            this.btApply = new System.Windows.Forms.Button();
            this.groupBox3 = new System.Windows.Forms.GroupBox();
            this.tBDataFile = new System.Windows.Forms.TextBox();
            this.label18 = new System.Windows.Forms.Label();
            this.btSelectFile = new System.Windows.Forms.Button();
            this.oFDTypicalFloodFile = new System.Windows.Forms.OpenFileDialog();
            this.groupBox1.SuspendLayout();
            this.groupBox2.SuspendLayout();
            this.groupBox3.SuspendLayout();
            this.SuspendLayout();
            // 
            // groupBox1
            // 
            this.groupBox1.Controls.Add(this.tBModifiedDesignFloodW2);
            this.groupBox1.Controls.Add(this.cBVolumnUnit);
            this.groupBox1.Controls.Add(this.label22);
            this.groupBox1.Controls.Add(this.label21);
            this.groupBox1.Controls.Add(this.tBModifiedDesignFloodW3);
            this.groupBox1.Controls.Add(this.label20);
            this.groupBox1.Controls.Add(this.tBModifiedDesignFloodW1);
            this.groupBox1.Controls.Add(this.label19);
            this.groupBox1.Controls.Add(this.tBW3Interval);
            this.groupBox1.Controls.Add(this.label11);
            this.groupBox1.Controls.Add(this.tBW3K);
            this.groupBox1.Controls.Add(this.label12);
            this.groupBox1.Controls.Add(this.tBDesignFloodW3);
            this.groupBox1.Controls.Add(this.label13);
            this.groupBox1.Controls.Add(this.tBTypicalFloodW3);
            this.groupBox1.Controls.Add(this.label14);
            this.groupBox1.Controls.Add(this.tBW2Interval);
            this.groupBox1.Controls.Add(this.label7);
            this.groupBox1.Controls.Add(this.tBW2K);
            this.groupBox1.Controls.Add(this.label8);
            this.groupBox1.Controls.Add(this.tBDesignFloodW2);
            this.groupBox1.Controls.Add(this.label9);
            this.groupBox1.Controls.Add(this.tBTypicalFloodW2);
            this.groupBox1.Controls.Add(this.label10);
            this.groupBox1.Controls.Add(this.tBW1Interval);
            this.groupBox1.Controls.Add(this.label4);
            this.groupBox1.Controls.Add(this.tBW1K);
            this.groupBox1.Controls.Add(this.labelW1K);
            this.groupBox1.Controls.Add(this.tBDesignFloodW1);
            this.groupBox1.Controls.Add(this.label5);
            this.groupBox1.Controls.Add(this.tBTypicalFloodW1);
            this.groupBox1.Controls.Add(this.label6);
            this.groupBox1.Controls.Add(this.tBQmK);
            this.groupBox1.Controls.Add(this.label3);
            this.groupBox1.Controls.Add(this.tBDesignFloodQm);
            this.groupBox1.Controls.Add(this.label2);
            this.groupBox1.Controls.Add(this.tBTypicalFloodQm);
            this.groupBox1.Controls.Add(this.label1);
            this.groupBox1.Location = new System.Drawing.Point(25, 50);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new System.Drawing.Size(295, 567);
            this.groupBox1.TabIndex = 4;
            this.groupBox1.TabStop = false;
            this.groupBox1.Text = "参数";
            // 
            // tBModifiedDesignFloodW2
            // 
            this.tBModifiedDesignFloodW2.Location = new System.Drawing.Point(163, 298);
            this.tBModifiedDesignFloodW2.Name = "tBModifiedDesignFloodW2";
            this.tBModifiedDesignFloodW2.ReadOnly = true;
            this.tBModifiedDesignFloodW2.Size = new System.Drawing.Size(87, 21);
            this.tBModifiedDesignFloodW2.TabIndex = 35;
            // 
            // cBVolumnUnit
            // 
            this.cBVolumnUnit.FormattingEnabled = true;
            this.cBVolumnUnit.Items.AddRange(new object[] {
            "万方",
            "百万方",
            "亿方",
            "十亿方"});
            this.cBVolumnUnit.Location = new System.Drawing.Point(163, 537);
            this.cBVolumnUnit.Name = "cBVolumnUnit";
            this.cBVolumnUnit.Size = new System.Drawing.Size(87, 20);
            this.cBVolumnUnit.TabIndex = 9;
            // 
            // label22
            // 
            this.label22.AutoSize = true;
            this.label22.Location = new System.Drawing.Point(97, 540);
            this.label22.Name = "label22";
            this.label22.Size = new System.Drawing.Size(53, 12);
            this.label22.TabIndex = 10;
            this.label22.Text = "洪量单位";
            // 
            // label21
            // 
            this.label21.AutoSize = true;
            this.label21.Location = new System.Drawing.Point(44, 301);
            this.label21.Name = "label21";
            this.label21.Size = new System.Drawing.Size(113, 12);
            this.label21.TabIndex = 34;
            this.label21.Text = "修正后的时段洪量W2";
            // 
            // tBModifiedDesignFloodW3
            // 
            this.tBModifiedDesignFloodW3.Location = new System.Drawing.Point(163, 447);
            this.tBModifiedDesignFloodW3.Name = "tBModifiedDesignFloodW3";
            this.tBModifiedDesignFloodW3.ReadOnly = true;
            this.tBModifiedDesignFloodW3.Size = new System.Drawing.Size(87, 21);
            this.tBModifiedDesignFloodW3.TabIndex = 33;
            // 
            // label20
            // 
            this.label20.AutoSize = true;
            this.label20.Location = new System.Drawing.Point(44, 450);
            this.label20.Name = "label20";
            this.label20.Size = new System.Drawing.Size(113, 12);
            this.label20.TabIndex = 32;
            this.label20.Text = "修正后的时段洪量W3";
            // 
            // tBModifiedDesignFloodW1
            // 
            this.tBModifiedDesignFloodW1.Location = new System.Drawing.Point(163, 154);
            this.tBModifiedDesignFloodW1.Name = "tBModifiedDesignFloodW1";
            this.tBModifiedDesignFloodW1.ReadOnly = true;
            this.tBModifiedDesignFloodW1.Size = new System.Drawing.Size(87, 21);
            this.tBModifiedDesignFloodW1.TabIndex = 31;
            // 
            // label19
            // 
            this.label19.AutoSize = true;
            this.label19.Location = new System.Drawing.Point(44, 157);
            this.label19.Name = "label19";
            this.label19.Size = new System.Drawing.Size(113, 12);
            this.label19.TabIndex = 30;
            this.label19.Text = "修正后的时段洪量W1";
            // 
            // tBW3Interval
            // 
            this.tBW3Interval.Location = new System.Drawing.Point(163, 477);
            this.tBW3Interval.Name = "tBW3Interval";
            this.tBW3Interval.Size = new System.Drawing.Size(87, 21);
            this.tBW3Interval.TabIndex = 29;
            this.tBW3Interval.Text = "360";
            // 
            // label11
            // 
            this.label11.AutoSize = true;
            this.label11.Location = new System.Drawing.Point(50, 480);
            this.label11.Name = "label11";
            this.label11.Size = new System.Drawing.Size(107, 12);
            this.label11.TabIndex = 28;
            this.label11.Text = "洪量时段长度（h）";
            // 
            // tBW3K
            // 
            this.tBW3K.Location = new System.Drawing.Point(163, 507);
            this.tBW3K.Name = "tBW3K";
            this.tBW3K.ReadOnly = true;
            this.tBW3K.Size = new System.Drawing.Size(87, 21);
            this.tBW3K.TabIndex = 27;
            // 
            // label12
            // 
            this.label12.AutoSize = true;
            this.label12.Location = new System.Drawing.Point(93, 510);
            this.label12.Name = "label12";
            this.label12.Size = new System.Drawing.Size(59, 12);
            this.label12.TabIndex = 26;
            this.label12.Text = "W3-W2倍比";
            // 
            // tBDesignFloodW3
            // 
            this.tBDesignFloodW3.Location = new System.Drawing.Point(163, 418);
            this.tBDesignFloodW3.Name = "tBDesignFloodW3";
            this.tBDesignFloodW3.Size = new System.Drawing.Size(87, 21);
            this.tBDesignFloodW3.TabIndex = 25;
            this.tBDesignFloodW3.Text = "282.98";
            // 
            // label13
            // 
            this.label13.AutoSize = true;
            this.label13.Location = new System.Drawing.Point(20, 421);
            this.label13.Name = "label13";
            this.label13.Size = new System.Drawing.Size(137, 12);
            this.label13.TabIndex = 24;
            this.label13.Text = "设计洪水过程时段洪量W3";
            // 
            // tBTypicalFloodW3
            // 
            this.tBTypicalFloodW3.Location = new System.Drawing.Point(163, 389);
            this.tBTypicalFloodW3.Name = "tBTypicalFloodW3";
            this.tBTypicalFloodW3.Size = new System.Drawing.Size(87, 21);
            this.tBTypicalFloodW3.TabIndex = 23;
            this.tBTypicalFloodW3.Text = "173.35";
            // 
            // label14
            // 
            this.label14.AutoSize = true;
            this.label14.Location = new System.Drawing.Point(20, 392);
            this.label14.Name = "label14";
            this.label14.Size = new System.Drawing.Size(137, 12);
            this.label14.TabIndex = 22;
            this.label14.Text = "典型洪水过程时段洪量W3";
            // 
            // tBW2Interval
            // 
            this.tBW2Interval.Location = new System.Drawing.Point(163, 325);
            this.tBW2Interval.Name = "tBW2Interval";
            this.tBW2Interval.Size = new System.Drawing.Size(87, 21);
            this.tBW2Interval.TabIndex = 21;
            this.tBW2Interval.Text = "168";
            // 
            // label7
            // 
            this.label7.AutoSize = true;
            this.label7.Location = new System.Drawing.Point(50, 328);
            this.label7.Name = "label7";
            this.label7.Size = new System.Drawing.Size(107, 12);
            this.label7.TabIndex = 20;
            this.label7.Text = "洪量时段长度（h）";
            // 
            // tBW2K
            // 
            this.tBW2K.Location = new System.Drawing.Point(163, 352);
            this.tBW2K.Name = "tBW2K";
            this.tBW2K.ReadOnly = true;
            this.tBW2K.Size = new System.Drawing.Size(87, 21);
            this.tBW2K.TabIndex = 19;
            // 
            // label8
            // 
            this.label8.AutoSize = true;
            this.label8.Location = new System.Drawing.Point(93, 355);
            this.label8.Name = "label8";
            this.label8.Size = new System.Drawing.Size(59, 12);
            this.label8.TabIndex = 18;
            this.label8.Text = "W2-W1倍比";
            // 
            // tBDesignFloodW2
            // 
            this.tBDesignFloodW2.Location = new System.Drawing.Point(163, 271);
            this.tBDesignFloodW2.Name = "tBDesignFloodW2";
            this.tBDesignFloodW2.Size = new System.Drawing.Size(87, 21);
            this.tBDesignFloodW2.TabIndex = 17;
            this.tBDesignFloodW2.Text = "163.70";
            // 
            // label9
            // 
            this.label9.AutoSize = true;
            this.label9.Location = new System.Drawing.Point(20, 274);
            this.label9.Name = "label9";
            this.label9.Size = new System.Drawing.Size(137, 12);
            this.label9.TabIndex = 16;
            this.label9.Text = "设计洪水过程时段洪量W2";
            // 
            // tBTypicalFloodW2
            // 
            this.tBTypicalFloodW2.Location = new System.Drawing.Point(163, 244);
            this.tBTypicalFloodW2.Name = "tBTypicalFloodW2";
            this.tBTypicalFloodW2.Size = new System.Drawing.Size(87, 21);
            this.tBTypicalFloodW2.TabIndex = 15;
            this.tBTypicalFloodW2.Text = "94.10";
            // 
            // label10
            // 
            this.label10.AutoSize = true;
            this.label10.Location = new System.Drawing.Point(20, 247);
            this.label10.Name = "label10";
            this.label10.Size = new System.Drawing.Size(137, 12);
            this.label10.TabIndex = 14;
            this.label10.Text = "典型洪水过程时段洪量W2";
            // 
            // tBW1Interval
            // 
            this.tBW1Interval.Location = new System.Drawing.Point(163, 180);
            this.tBW1Interval.Name = "tBW1Interval";
            this.tBW1Interval.Size = new System.Drawing.Size(87, 21);
            this.tBW1Interval.TabIndex = 13;
            this.tBW1Interval.Text = "72";
            // 
            // label4
            // 
            this.label4.AutoSize = true;
            this.label4.Location = new System.Drawing.Point(50, 183);
            this.label4.Name = "label4";
            this.label4.Size = new System.Drawing.Size(107, 12);
            this.label4.TabIndex = 12;
            this.label4.Text = "洪量时段长度（h）";
            // 
            // tBW1K
            // 
            this.tBW1K.Location = new System.Drawing.Point(163, 207);
            this.tBW1K.Name = "tBW1K";
            this.tBW1K.ReadOnly = true;
            this.tBW1K.Size = new System.Drawing.Size(87, 21);
            this.tBW1K.TabIndex = 11;
            // 
            // labelW1K
            // 
            this.labelW1K.AutoSize = true;
            this.labelW1K.Location = new System.Drawing.Point(111, 210);
            this.labelW1K.Name = "labelW1K";
            this.labelW1K.Size = new System.Drawing.Size(41, 12);
            this.labelW1K.TabIndex = 10;
            this.labelW1K.Text = "W1倍比";
            // 
            // tBDesignFloodW1
            // 
            this.tBDesignFloodW1.Location = new System.Drawing.Point(163, 128);
            this.tBDesignFloodW1.Name = "tBDesignFloodW1";
            this.tBDesignFloodW1.Size = new System.Drawing.Size(87, 21);
            this.tBDesignFloodW1.TabIndex = 9;
            this.tBDesignFloodW1.Text = "79.39";
            // 
            // label5
            // 
            this.label5.AutoSize = true;
            this.label5.Location = new System.Drawing.Point(20, 131);
            this.label5.Name = "label5";
            this.label5.Size = new System.Drawing.Size(137, 12);
            this.label5.TabIndex = 8;
            this.label5.Text = "设计洪水过程时段洪量W1";
            // 
            // tBTypicalFloodW1
            // 
            this.tBTypicalFloodW1.Location = new System.Drawing.Point(163, 102);
            this.tBTypicalFloodW1.Name = "tBTypicalFloodW1";
            this.tBTypicalFloodW1.Size = new System.Drawing.Size(87, 21);
            this.tBTypicalFloodW1.TabIndex = 7;
            this.tBTypicalFloodW1.Text = "47.29";
            // 
            // label6
            // 
            this.label6.AutoSize = true;
            this.label6.Location = new System.Drawing.Point(20, 106);
            this.label6.Name = "label6";
            this.label6.Size = new System.Drawing.Size(137, 12);
            this.label6.TabIndex = 6;
            this.label6.Text = "典型洪水过程时段洪量W1";
            // 
            // tBQmK
            // 
            this.tBQmK.Location = new System.Drawing.Point(163, 68);
            this.tBQmK.Name = "tBQmK";
            this.tBQmK.ReadOnly = true;
            this.tBQmK.Size = new System.Drawing.Size(87, 21);
            this.tBQmK.TabIndex = 5;
            // 
            // label3
            // 
            this.label3.AutoSize = true;
            this.label3.Location = new System.Drawing.Point(116, 71);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(41, 12);
            this.label3.TabIndex = 4;
            this.label3.Text = "Qm倍比";
            // 
            // tBDesignFloodQm
            // 
            this.tBDesignFloodQm.Location = new System.Drawing.Point(163, 41);
            this.tBDesignFloodQm.Name = "tBDesignFloodQm";
            this.tBDesignFloodQm.Size = new System.Drawing.Size(87, 21);
            this.tBDesignFloodQm.TabIndex = 3;
            this.tBDesignFloodQm.Text = "32800";
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Location = new System.Drawing.Point(68, 44);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(89, 12);
            this.label2.TabIndex = 2;
            this.label2.Text = "设计洪水过程Qm";
            // 
            // tBTypicalFloodQm
            // 
            this.tBTypicalFloodQm.Location = new System.Drawing.Point(163, 16);
            this.tBTypicalFloodQm.Name = "tBTypicalFloodQm";
            this.tBTypicalFloodQm.Size = new System.Drawing.Size(87, 21);
            this.tBTypicalFloodQm.TabIndex = 1;
            this.tBTypicalFloodQm.Text = "19900";
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Location = new System.Drawing.Point(68, 19);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(89, 12);
            this.label1.TabIndex = 0;
            this.label1.Text = "典型洪水过程Qm";
            // 
            // groupBox2
            // 
            this.groupBox2.Controls.Add(this.radioButtonThree);
            this.groupBox2.Controls.Add(this.radioButtonTwo);
            this.groupBox2.Controls.Add(this.radioButtonOne);
            this.groupBox2.Location = new System.Drawing.Point(25, 6);
            this.groupBox2.Name = "groupBox2";
            this.groupBox2.Size = new System.Drawing.Size(295, 38);
            this.groupBox2.TabIndex = 5;
            this.groupBox2.TabStop = false;
            this.groupBox2.Text = "控制时段个数";
            // 
            // radioButtonThree
            // 
            this.radioButtonThree.AutoSize = true;
            this.radioButtonThree.Checked = true;
            this.radioButtonThree.Location = new System.Drawing.Point(246, 16);
            this.radioButtonThree.Name = "radioButtonThree";
            this.radioButtonThree.Size = new System.Drawing.Size(41, 16);
            this.radioButtonThree.TabIndex = 2;
            this.radioButtonThree.TabStop = true;
            this.radioButtonThree.Text = "3个";
            this.radioButtonThree.UseVisualStyleBackColor = true;
            this.radioButtonThree.CheckedChanged += new System.EventHandler(this.radioButtonThree_CheckedChanged);
            // 
            // radioButtonTwo
            // 
            this.radioButtonTwo.AutoSize = true;
            this.radioButtonTwo.Location = new System.Drawing.Point(134, 16);
            this.radioButtonTwo.Name = "radioButtonTwo";
            this.radioButtonTwo.Size = new System.Drawing.Size(41, 16);
            this.radioButtonTwo.TabIndex = 1;
            this.radioButtonTwo.Text = "2个";
            this.radioButtonTwo.UseVisualStyleBackColor = true;
            this.radioButtonTwo.CheckedChanged += new System.EventHandler(this.radioButtonTwo_CheckedChanged);
            // 
            // radioButtonOne
            // 
            this.radioButtonOne.AutoSize = true;
            this.radioButtonOne.Location = new System.Drawing.Point(22, 16);
            this.radioButtonOne.Name = "radioButtonOne";
            this.radioButtonOne.Size = new System.Drawing.Size(41, 16);
            this.radioButtonOne.TabIndex = 0;
            this.radioButtonOne.Text = "1个";
            this.radioButtonOne.UseVisualStyleBackColor = true;
            this.radioButtonOne.CheckedChanged += new System.EventHandler(this.radioButtonOne_CheckedChanged);
            // 
            // btApply
            // 
            this.btApply.Location = new System.Drawing.Point(138, 675);
            this.btApply.Name = "btApply";
            this.btApply.Size = new System.Drawing.Size(58, 23);
            this.btApply.TabIndex = 6;
            this.btApply.Text = "确定";
            this.btApply.UseVisualStyleBackColor = true;
            this.btApply.Click += new System.EventHandler(this.btApply_Click);
            // 
            // groupBox3
            // 
            this.groupBox3.Controls.Add(this.tBDataFile);
            this.groupBox3.Controls.Add(this.label18);
            this.groupBox3.Controls.Add(this.btSelectFile);
            this.groupBox3.Location = new System.Drawing.Point(28, 620);
            this.groupBox3.Name = "groupBox3";
            this.groupBox3.Size = new System.Drawing.Size(295, 50);
            this.groupBox3.TabIndex = 31;
            this.groupBox3.TabStop = false;
            this.groupBox3.Text = "典型洪水过程";
            // 
            // tBDataFile
            // 
            this.tBDataFile.Location = new System.Drawing.Point(134, 20);
            this.tBDataFile.Name = "tBDataFile";
            this.tBDataFile.Size = new System.Drawing.Size(106, 21);
            this.tBDataFile.TabIndex = 17;
            // 
            // label18
            // 
            this.label18.AutoSize = true;
            this.label18.Location = new System.Drawing.Point(3, 23);
            this.label18.Name = "label18";
            this.label18.Size = new System.Drawing.Size(125, 12);
            this.label18.TabIndex = 16;
            this.label18.Text = "典型洪水过程数据文件";
            // 
            // btSelectFile
            // 
            this.btSelectFile.Location = new System.Drawing.Point(246, 20);
            this.btSelectFile.Name = "btSelectFile";
            this.btSelectFile.Size = new System.Drawing.Size(42, 23);
            this.btSelectFile.TabIndex = 18;
            this.btSelectFile.Text = "选择";
            this.btSelectFile.UseVisualStyleBackColor = true;
            this.btSelectFile.Click += new System.EventHandler(this.btSelectFile_Click);
            // 
            // frParameters
            // 
            this.AcceptButton = this.btApply;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 12F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(347, 700);
            this.Controls.Add(this.groupBox3);
            this.Controls.Add(this.btApply);
            this.Controls.Add(this.groupBox2);
            this.Controls.Add(this.groupBox1);
            this.MaximizeBox = false;
            this.Name = "frParameters";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "洪水放大相关参数";
            this.TopMost = true;
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.frParameters_FormClosing);
            this.Load += new System.EventHandler(this.frParameters_Load);
            this.groupBox1.ResumeLayout(false);
            this.groupBox1.PerformLayout();
            this.groupBox2.ResumeLayout(false);
            this.groupBox2.PerformLayout();
            this.groupBox3.ResumeLayout(false);
            this.groupBox3.PerformLayout();
            this.ResumeLayout(false);

        }

        #endregion
    }
}
