/*
 * Loads a typical flood hydrograph, magnifies it into a design flood, and lets the user
 * hand-smooth single points of that design flood while the chart, the table and the flood volumes
 * are kept in step. Start reads the file named in the parameters form, fills the grid, builds the
 * chart and sets up the scroll bar and spinner. After that, the scroll bar picks an index into
 * designFlood and the spinner writes a new discharge at that index. Each edit redraws the series,
 * updates one grid row and reruns CalculateW, which pushes the volumes back to frParameters.
 * designFlood is shared mutable state that every handler reads or changes in place.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using dotnetCHARTING.WinForms;
using HydroLib.Utilities;
using HydroLib.Data;
using HydroLib;

namespace FloodMagnification
{
    public partial class frFloodMagnification : Form
    {
        Flood typicalFlood;
        /// <summary>
        /// Produced by FloodMagnification.Magnify in Start and then edited point by point by the
        /// smoothing handler; handlers return early while it is null.
        /// </summary>
        Flood designFlood;
        Chart chart;
        /// <summary>
        /// Taken from frparameters each time Start runs, so CalculateW and saving use the
        /// parameters current at that run.
        /// </summary>
        MagnificationParameters mps;
        frParameters frparameters;

        #region 加载和退出init
        public frFloodMagnification()
        {
            InitializeComponent();
        }

        //将传入的典型洪峰流量过程显示于DataGridView控件中
        private void ShowTypicalFloodInDGV(Flood TypicalFlood)
        {
            // A null flood leaves the grid unchanged.
            if (TypicalFlood == null)
                return;
            dGVFlood.Rows.Clear();
            // Row numbering is 1-based, and the design column is seeded with 0 so
            // ShowDesignFloodInDGV can later overwrite cells in rows that already exist.
            for (int i = 0; i < TypicalFlood.DischargeHydrograph.Count; i++)
            {
                dGVFlood.Rows.Add(i + 1, TypicalFlood.DischargeHydrograph[i].Time, TypicalFlood.DischargeHydrograph[i].Discharge, 0);
            }
        }

        /// <summary>
        /// 将设计洪峰流量过程显示于DataGridView控件中
        /// </summary>
        /// <param name="designFlood"></param>
        private void ShowDesignFloodInDGV(Flood designFlood)
        {
            if (designFlood == null)
                return;
            // Writes into rows by index, so it relies on ShowTypicalFloodInDGV having created at
            // least as many rows as the design flood has points.
            for (int i = 0; i < designFlood.DischargeHydrograph.Count; i++)
            {
                // The ".000" format gives three decimals and drops a leading zero, e.g. 1234.5678
                // becomes "1234.568" and 0.5 becomes ".500".
                dGVFlood.Rows[i].Cells[3].Value = designFlood.DischargeHydrograph[i].Discharge.ToString(".000");
                double tempdischarge = DataFormatter.Round(designFlood.DischargeHydrograph[i].Discharge, 3);
                dGVFlood.Rows[i].Cells[4].Value = tempdischarge.ToString();
            }
        }

        //执行洪水过程线同频率放大
        public void Start()
        {
            try
            {
                mps = frparameters.MPs;
                panelFloodChart.Controls.Clear();
                string fileName = mps.TypicalFloodFile;
                // Only the first table of the tab-separated file is used.
                TextTable table = TextFileReader.Read(fileName, '\t')[0];
                typicalFlood = ObjectFactory.GetFlood(table);
                // The typical flood goes into the grid before the design flood because
                // ShowDesignFloodInDGV fills cells in the rows created here.
                ShowTypicalFloodInDGV(typicalFlood);
                chart = MyChartForFloodMagnification.CreatChart(typicalFlood, "时间", "流量(m^3/s)", "典型洪水过程");
                designFlood = FloodMagnification.Magnify(typicalFlood, mps);
                ShowDesignFloodInDGV(designFlood);
                MyChartForFloodMagnification.AddDesignFlood(chart, designFlood);
                // The selection starts at the middle point, e.g. 25 points gives index 12.
                int selectionLineIndex = designFlood.DischargeHydrograph.Count / 2;
                MyChartForFloodMagnification.AddSelectionLine(chart, "数据点选择线",
                    designFlood, selectionLineIndex);
                // Leaves a 20-pixel margin inside the auto-scrolling panel.
                chart.Size = new Size(panelFloodChart.Width - 20, panelFloodChart.Height - 20);
                chart.Location = new Point(0, 0);
                panelFloodChart.Controls.Add(chart);
                // Because the designer sets LargeChange to 1, user scrolling can reach Maximum, so
                // every index from 0 to Count-1 can be selected.
                InitialHScrollbar(hScrollBarSelectDataPoint, designFlood.DischargeHydrograph.Count - 1, 0);
                hScrollBarSelectDataPoint.Value = selectionLineIndex;
                // The handler is detached while Value is set from code, so loading the current
                // discharge does not count as an edit that would write back and recalculate.
                numericUpDownModify.ValueChanged -= numericUpDownModify_ValueChanged;
                // Widening the range first keeps the Value assignment from throwing
                // ArgumentOutOfRangeException.
                numericUpDownModify.Minimum = decimal.MinValue;
                numericUpDownModify.Maximum = decimal.MaxValue;
                numericUpDownModify.Value = (decimal)designFlood.DischargeHydrograph[selectionLineIndex].Discharge;
                numericUpDownModify.ValueChanged += numericUpDownModify_ValueChanged;
                CalculateW(chart, designFlood);
            }
            catch (Exception ex)
            {
                // Any failure while reading, magnifying or charting is reported in a message box,
                // and the form keeps whatever state it reached.
                MessageBox.Show(ex.Message);
            }
        }

        //根据修正后的设计洪水过程计算指定时间的总量
        private void CalculateW(Chart chart, Flood designFlood)
        {
            if (designFlood == null)
                return;
            DateTime W1Start = new DateTime();
            DateTime W2Start = new DateTime();
            DateTime W3Start = new DateTime();
            double VW1 = 0;
            double VW2 = 0;
            double VW3 = 0;
            // Intervals of 1 or 2 pick their own branch, and any other value falls through to the
            // three-interval branch. Each interval in hours is multiplied by 60 and rounded by
            // Convert.ToInt32, e.g. 24 h gives 1440. The resulting volume is divided by
            // Coefficient.
            if (mps.Intervals == 1)
            {
                VW1 = designFlood.GetMaxFloodVolume(Convert.ToInt32(mps.W1Interval * 60), ref W1Start);
                VW1 = VW1 / mps.Coefficient;
                frparameters.UpdateFloodVolumn1(VW1);
            }
            else if (mps.Intervals == 2)
            {
                VW1 = designFlood.GetMaxFloodVolume(Convert.ToInt32(mps.W1Interval * 60), ref W1Start);
                VW2 = designFlood.GetMaxFloodVolume(Convert.ToInt32(mps.W2Interval * 60), ref W2Start);
                VW1 = VW1 / mps.Coefficient;
                VW2 = VW2 / mps.Coefficient;
                frparameters.UpdateFloodVolumn1(VW1);
                frparameters.UpdateFloodVolumn2(VW2);
            }
            else
            {
                VW1 = designFlood.GetMaxFloodVolume(Convert.ToInt32(mps.W1Interval * 60), ref W1Start);
                VW2 = designFlood.GetMaxFloodVolume(Convert.ToInt32(mps.W2Interval * 60), ref W2Start);
                VW3 = designFlood.GetMaxFloodVolume(Convert.ToInt32(mps.W3Interval * 60), ref W3Start);
                VW1 = VW1 / mps.Coefficient;
                VW2 = VW2 / mps.Coefficient;
                VW3 = VW3 / mps.Coefficient;
                frparameters.UpdateFloodVolumn1(VW1);
                frparameters.UpdateFloodVolumn2(VW2);
                frparameters.UpdateFloodVolumn3(VW3);
            }
            // Series carrying these interval-based names are removed before the scope lines are
            // added again, so repeated calls from the smoothing handler do not pile up lines. The
            // end point is the start time plus the interval, and both ends take their discharge
            // from LinearInterpolateOfDH.
            MyChartForFloodMagnification.DeleteSeries(chart, (mps.W1Interval).ToString() + "h起始线");
            MyChartForFloodMagnification.DeleteSeries(chart, (mps.W1Interval).ToString() + "h终止线");
            MyChartForFloodMagnification.AddFloodVolumnScopeLine(chart, W1Start, designFlood.LinearInterpolateOfDH(W1Start),
                W1Start.AddHours(mps.W1Interval), designFlood.LinearInterpolateOfDH(W1Start.AddHours(mps.W1Interval)), mps.W1Interval, Color.Blue);
            if (mps.Intervals == 2 || mps.Intervals == 3)
            {
                MyChartForFloodMagnification.DeleteSeries(chart, (mps.W2Interval).ToString() + "h起始线");
                MyChartForFloodMagnification.DeleteSeries(chart, (mps.W2Interval).ToString() + "h终止线");
                MyChartForFloodMagnification.AddFloodVolumnScopeLine(chart, W2Start, designFlood.LinearInterpolateOfDH(W2Start),
                    W2Start.AddHours(mps.W2Interval), designFlood.LinearInterpolateOfDH(W2Start.AddHours(mps.W2Interval)), mps.W2Interval, Color.Green);
            }
            if (mps.Intervals == 3)
            {
                MyChartForFloodMagnification.DeleteSeries(chart, (mps.W3Interval).ToString() + "h起始线");
                MyChartForFloodMagnification.DeleteSeries(chart, (mps.W3Interval).ToString() + "h终止线");
                MyChartForFloodMagnification.AddFloodVolumnScopeLine(chart, W3Start, designFlood.LinearInterpolateOfDH(W3Start),
                    W3Start.AddHours(mps.W3Interval), designFlood.LinearInterpolateOfDH(W3Start.AddHours(mps.W3Interval)), mps.W3Interval, Color.Black);
            }
        }

        private void frFloodMagnification_Load(object sender, EventArgs e)
        {
            // Uses the default text "10" as the spinner step, then opens the parameters form
            // without blocking, handing it this form.
            this.numericUpDownModify.Increment = decimal.Parse(this.tBPrecision.Text);
            frparameters = new frParameters(this);
            frparameters.Show();
        }

        //初始化滚动条
        private void InitialHScrollbar(HScrollBar hScrollBar, int maximum, int minimum)
        {
            hScrollBar.Maximum = maximum;
            hScrollBar.Minimum = minimum;
        }
        #endregion

        #region 滚动条和修匀设计洪峰控件
        //修匀精度
        private void tBPrecision_TextChanged(object sender, EventArgs e)
        {
            try
            {
                // An empty box keeps the previous increment. Text that is not a decimal, and
                // values the spinner rejects as an increment, both end in the same error message.
                if (tBPrecision.Text == string.Empty)
                    return;
                this.numericUpDownModify.Increment = decimal.Parse(this.tBPrecision.Text);
            }
            catch
            {
                MessageBox.Show("输入的数据格式不正确！");
            }
        }

        private void UpdateDesignFloodInDGV(int floodIndex)
        {
            try
            {
                // Uses the same formatting as ShowDesignFloodInDGV, but for one row only. A bad
                // index is reported rather than thrown.
                dGVFlood.Rows[floodIndex].Cells[3].Value = designFlood.DischargeHydrograph[floodIndex].Discharge.ToString(".000");
                double tempdischarge = DataFormatter.Round(designFlood.DischargeHydrograph[floodIndex].Discharge, 3);
                dGVFlood.Rows[floodIndex].Cells[4].Value = tempdischarge.ToString();
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message);
            }
        }

        //修匀
        private void numericUpDownModify_ValueChanged(object sender, EventArgs e)
        {
            // Steps run in order: the edited value is written into designFlood, the design series
            // and the selection line are redrawn from it, the grid row is updated, and the volumes
            // are recomputed from the changed data.
            if (designFlood == null)
                return;
            //1、修改图形，2、修改DataGridView，  3、进行统计计算
            designFlood.DischargeHydrograph[hScrollBarSelectDataPoint.Value].Discharge = (double)numericUpDownModify.Value;
            //修匀线
            MyChartForFloodMagnification.DeleteSeries(chart, designFlood.Name);
            MyChartForFloodMagnification.AddDesignFlood(chart, designFlood);
            //选择线
            MyChartForFloodMagnification.DeleteSeries(chart, "数据点选择线");
            MyChartForFloodMagnification.AddSelectionLine(chart, "数据点选择线", designFlood, this.hScrollBarSelectDataPoint.Value);
            //DataGridView中的数据
            UpdateDesignFloodInDGV(hScrollBarSelectDataPoint.Value);
            //重新统计
            CalculateW(chart, designFlood);
        }

        /// <summary>
        /// 维护HScroll的状态，动态修改选择线的位置和DataGridView中选择的项
        /// </summary>
        private void hScrollBarSelectDataPoint_Scroll(object sender, ScrollEventArgs e)
        {
            // Moves only the selection line and the spinner. The flood data and the grid stay
            // untouched.
            if (designFlood == null)
                return;
            //修改图形
            MyChartForFloodMagnification.DeleteSeries(chart, "数据点选择线");
            HScrollBar hsb = (HScrollBar)sender;
            MyChartForFloodMagnification.AddSelectionLine(chart, "数据点选择线", designFlood, hsb.Value);
            // The handler is detached so that showing the newly selected point's discharge is not
            // taken as an edit.
            numericUpDownModify.ValueChanged -= numericUpDownModify_ValueChanged;
            numericUpDownModify.Value = (decimal)designFlood.DischargeHydrograph[hsb.Value].Discharge;
            numericUpDownModify.ValueChanged += numericUpDownModify_ValueChanged;
        }
        #endregion

        #region 菜单项操作
        private void 退出EToolStripMenuItem_Click(object sender, EventArgs e)
        {
            this.Close();
        }

        private void 设置参数SToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // Shows the parameters form again after it has been closed or hidden from view.
            if (frparameters != null)
                frparameters.Visible = true;
        }

        private void 保存SToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // Nothing is saved before a design flood exists.
            if (designFlood == null)
                return;
            // The parameters form is hidden while the folder dialog is open and shown again
            // afterwards, whether or not the user confirmed.
            frparameters.Visible = false;
            if (fBDSave.ShowDialog() == DialogResult.OK)
            {
                string filename = fBDSave.SelectedPath;
                // Three files are written into the chosen folder: the grid as CSV, mps as text and
                // the chart bitmap.
                ResultSaver.SaveToCSV(System.IO.Path.Combine(filename, "成果表.csv"), dGVFlood);
                ResultSaver.SaveToTextFile(System.IO.Path.Combine(filename, "参数.txt"), mps.ToString());
                // The selection line is removed so it does not appear in the saved image, then
                // added back at the middle index.
                MyChartForFloodMagnification.DeleteSeries(chart, "数据点选择线");
                chart.GetChartBitmap().Save(System.IO.Path.Combine(filename, "洪水过程图.bmp"));
                MyChartForFloodMagnification.AddSelectionLine(chart, "数据点选择线", designFlood, designFlood.DischargeHydrograph.Count / 2);
                MessageBox.Show("保存完毕！");
            }
            frparameters.Visible = true;
        }
        #endregion

        /// <summary>
        /// The first table of the chosen tab-separated file is passed to the parameters form, and
        /// the parameters form stays hidden while the file dialog is open.
        /// </summary>
        private void 从数据文件读入参数ToolStripMenuItem_Click(object sender, EventArgs e)
        {
            frparameters.Visible = false;
            if (oFDSelectParametersFile.ShowDialog() == DialogResult.OK)
            {
                string parametersfilename = oFDSelectParametersFile.FileName;
                TextTable table = TextFileReader.Read(parametersfilename, '\t')[0];
                frparameters.ReadParametersFromTextTable(table);
            }
            frparameters.Visible = true;
        }

        /// <summary>
        /// Shows a fixed contact message.
        /// </summary>
        private void 联系我CToolStripMenuItem_Click(object sender, EventArgs e)
        {
            MessageBox.Show("和源水利箫石QQ：10000000" + Environment.NewLine+"Email：contact@mail.example");
        }   
    }
}
