/*
 * Collects the inputs for scaling a typical flood into a design flood: the peak flows Qm, up to
 * three control-period volumes with their durations, a volume unit and the typical-flood data
 * file. The radio buttons choose one to three periods and enable the matching text boxes. Apply
 * builds a new MagnificationParameters in a fixed order and calls the owner's Start only if every
 * read succeeds. Closing the form hides it instead, so the same instance keeps its entries between
 * uses.
 */
using System;
using System.Windows.Forms;
using HydroLib.Data;
using dotnetCHARTING;

namespace FloodMagnification
{
    public partial class frParameters : Form
    {
        /// <summary>
        /// Owner form; its Start is called at the end of a successful Apply.
        /// </summary>
        frFloodMagnification frfm;
        /// <summary>
        /// Replaced on each Apply and null until the first one.
        /// </summary>
        MagnificationParameters mps;

        public frParameters(frFloodMagnification frfm)
        {
            InitializeComponent();
            this.frfm = frfm;
        }

        /// <summary>
        /// CheckedChanged fires for both the button losing and the button gaining the check, so the
        /// Checked test acts only on the new choice. Each choice includes all lower periods, so
        /// period 1 is always enabled.
        /// </summary>
        private void radioButtonOne_CheckedChanged(object sender, EventArgs e)
        {
            RadioButton rb = (RadioButton)sender;
            if (rb.Checked)
            {
                ApplyW1(true);
                ApplyW2(false);
                ApplyW3(false);
            }
        }

        private void radioButtonTwo_CheckedChanged(object sender, EventArgs e)
        {
            RadioButton rb = (RadioButton)sender;
            if (rb.Checked)
            {
                ApplyW1(true);
                ApplyW2(true);
                ApplyW3(false);
            }
        }

        private void radioButtonThree_CheckedChanged(object sender, EventArgs e)
        {
            RadioButton rb = (RadioButton)sender;
            if (rb.Checked)
            {
                ApplyW1(true);
                ApplyW2(true);
                ApplyW3(true);
            }
        }

        /// <summary>
        /// Enables or disables the five boxes of period 1 together; ApplyW2 and ApplyW3 do the same
        /// for their periods.
        /// </summary>
        private void ApplyW1(bool isApplied)
        {
            tBTypicalFloodW1.Enabled = isApplied;
            tBDesignFloodW1.Enabled = isApplied;
            tBModifiedDesignFloodW1.Enabled = isApplied;
            tBW1Interval.Enabled = isApplied;
            tBW1K.Enabled = isApplied;
        }

        private void ApplyW2(bool isApplied)
        {
            tBTypicalFloodW2.Enabled = isApplied;
            tBDesignFloodW2.Enabled = isApplied;
            tBModifiedDesignFloodW2.Enabled = isApplied;
            tBW2Interval.Enabled = isApplied;
            tBW2K.Enabled = isApplied;
        }

        private void ApplyW3(bool isApplied)
        {
            tBTypicalFloodW3.Enabled = isApplied;
            tBDesignFloodW3.Enabled = isApplied;
            tBModifiedDesignFloodW3.Enabled = isApplied;
            tBW3Interval.Enabled = isApplied;
            tBW3K.Enabled = isApplied;
        }

        /// <summary>
        /// Only user-initiated closes are cancelled; other close reasons let the form close
        /// normally.
        /// </summary>
        private void frParameters_FormClosing(object sender, FormClosingEventArgs e)
        {
            // A window manager's close reaches Mono as a plain close: hide, as WndProc does.
            if (e.CloseReason == CloseReason.UserClosing)
            {
                e.Cancel = true;
                this.Hide();
            }
        }

        protected override void WndProc(ref System.Windows.Forms.Message m)
        {
            // Listen for operating system messages.
            switch (m.Msg)
            {
                    // The WM_SYSCOMMAND message is sent to a window when the user selects 
                    // a command from the Control menu or when the user selects the 
                    // Maximize or the Minimize button. 
                case (0x112):
                    // Test if the Close command was chosen in the Control Menu of 
                    // the form; the window is hidden instead of closed.
                    if ((int)m.WParam == 0xF060)
                    {
                        // Returning here skips base.WndProc, so the default close handling never
                        // runs.
                        this.Hide();
                        return;
                    }
                    break;
            }
            // Call the base class WndProc() method.
            base.WndProc(ref m);
        }

        private void btApply_Click(object sender, EventArgs e)
        {
            try
            {
                // A fresh object keeps values from an earlier Apply with more periods from
                // carrying over.
                mps = new MagnificationParameters();
                // A parse failure here or the empty-file exception jumps to the catch, so Start is
                // skipped.
                ReadQm();
                ReadFileName();
                GetCoefficient();
                GetIntervals();
                // ReadParameters2 uses the W1 values and ReadParameters3 uses the W2 values, so
                // the lower periods must be read first.
                if (radioButtonOne.Checked)
                {
                    ReadParameters1();
                }
                else if (radioButtonTwo.Checked)
                {
                    ReadParameters1();
                    ReadParameters2();
                }
                else
                {
                    ReadParameters1();
                    ReadParameters2();
                    ReadParameters3();
                }
                frfm.Start();
            }
            catch (Exception ex)
            {
                // Shows only the exception text, for example a format error from an empty or
                // non-numeric box.
                MessageBox.Show(ex.Message);
            }
        }

        private void ReadQm()
        {
            // With the default entries, 32800 / 19900 = 1.648 is shown as "1.65". The ratio is
            // only displayed and is not stored in mps. A typical Qm of zero gives infinity or NaN
            // rather than throwing.
            mps.TypicalQm = double.Parse(tBTypicalFloodQm.Text);
            mps.DesignQm = double.Parse(tBDesignFloodQm.Text);
            double k = mps.DesignQm / mps.TypicalQm;
            tBQmK.Text = k.ToString(".00");
        }

        /// <summary>
        /// K1 is the plain ratio of design to typical volume. With the defaults, 79.39 / 47.29
        /// gives "1.68". The ".00" format drops the leading zero, so 0.5 shows as ".50".
        /// </summary>
        private void ReadParameters1()
        {
            mps.TypicalW1 = double.Parse(tBTypicalFloodW1.Text);
            mps.DesignW1 = double.Parse(tBDesignFloodW1.Text);
            mps.W1Interval = double.Parse(tBW1Interval.Text);
            mps.K1 = mps.DesignW1 / mps.TypicalW1;
            tBW1K.Text = mps.K1.ToString(".00");
        }

        /// <summary>
        /// K2 scales only the increment above W1. With the defaults, (163.70 − 79.39) / (94.10 −
        /// 47.29) = 84.31 / 46.81 gives "1.80". Equal typical W1 and W2 divide by zero and give
        /// infinity or NaN.
        /// </summary>
        private void ReadParameters2()
        {
            mps.TypicalW2 = double.Parse(tBTypicalFloodW2.Text);
            mps.DesignW2 = double.Parse(tBDesignFloodW2.Text);
            mps.W2Interval = double.Parse(tBW2Interval.Text);
            mps.K2 = (mps.DesignW2 - mps.DesignW1) / (mps.TypicalW2 - mps.TypicalW1);
            tBW2K.Text = mps.K2.ToString(".00");
        }

        /// <summary>
        /// K3 scales the increment above W2. With the defaults, (282.98 − 163.70) / (173.35 −
        /// 94.10) = 119.28 / 79.25 gives "1.51".
        /// </summary>
        private void ReadParameters3()
        {
            mps.TypicalW3 = double.Parse(tBTypicalFloodW3.Text);
            mps.DesignW3 = double.Parse(tBDesignFloodW3.Text);
            mps.W3Interval = double.Parse(tBW3Interval.Text);
            mps.K3 = (mps.DesignW3 - mps.DesignW2) / (mps.TypicalW3 - mps.TypicalW2);
            tBW3K.Text = mps.K3.ToString(".00");
        }

        /// <summary>
        /// Returns the object built by the most recent Apply, including one whose Start call
        /// followed.
        /// </summary>
        public MagnificationParameters MPs
        {
            get { return mps; }
        }

        private void frParameters_Load(object sender, EventArgs e)
        {
            // Index 2 is the third unit item.
            radioButtonThree.Checked = true;
            cBVolumnUnit.SelectedIndex = 2; // 亿方

        }

        private void GetCoefficient()
        {
            // Multiplier for the chosen volume unit. An index outside 0–3, such as −1 when nothing
            // is selected, leaves it at 1. The largest value, 10^9, still fits in an int.
            int coe = 1;
            if (cBVolumnUnit.SelectedIndex == 0) //万方
            {
                coe = 10000;
            }
            else if (cBVolumnUnit.SelectedIndex == 1)//百万方
            {
                coe = 1000000;
            }
            else if (cBVolumnUnit.SelectedIndex == 2)//亿方
            {
                coe = 100000000;
            }
            else if (cBVolumnUnit.SelectedIndex == 3)//十亿方
            {
                coe = 1000000000;
            }
            mps.Coefficient = coe;
        }

        private void ReadFileName()
        {
            // Only emptiness is checked here; the path's existence is not.
            if (tBDataFile.Text == string.Empty)
            {
                throw (new Exception("请选择典型洪水过程文件！"));
            }
            else
            {
                mps.TypicalFloodFile = tBDataFile.Text;
            }
        }

        private void GetIntervals()
        {
            // Any state other than one or two checked counts as three, matching the branch choice
            // in btApply_Click.
            if (radioButtonOne.Checked)
            {
                mps.Intervals = 1;
            }
            else if (radioButtonTwo.Checked)
            {
                mps.Intervals = 2;
            }
            else
            {
                mps.Intervals = 3;
            }
        }

        /// <summary>
        /// Writes into a read-only box at two decimals; the other two Update methods do the same
        /// for W2 and W3.
        /// </summary>
        public void UpdateFloodVolumn1(double W1)
        {
            tBModifiedDesignFloodW1.Text = W1.ToString(".00");
        }

        public void UpdateFloodVolumn2(double W2)
        {
            tBModifiedDesignFloodW2.Text = W2.ToString(".00");
        }

        public void UpdateFloodVolumn3(double W3)
        {
            tBModifiedDesignFloodW3.Text = W3.ToString(".00");
        }

        private void btSelectFile_Click(object sender, EventArgs e)
        {
            // A cancelled dialog leaves the previous path in place.
            if (oFDTypicalFloodFile.ShowDialog() == DialogResult.OK)
            {
                tBDataFile.Text = oFDTypicalFloodFile.FileName;
            }
        }

        /// <summary>
        /// Reads values by fixed row position from column 1. Row 0 holds the period count, where
        /// "1" or "2" select those and anything else selects three. Rows 1–2 hold the Qm values,
        /// rows 3–5, 6–8 and 9–11 hold typical volume, design volume and duration for each period,
        /// and row 12 holds the unit. Computed boxes are cleared so ratios from earlier inputs are
        /// not shown.
        /// </summary>
        public void ReadParametersFromTextTable(TextTable parametersTable)
        {
            if (parametersTable.Rows[0].Cells[1].Value == "1")
            {
                radioButtonOne.Checked = true;
            }
            else if (parametersTable.Rows[0].Cells[1].Value == "2")
            {
                radioButtonTwo.Checked = true;
            }
            else
            {
                radioButtonThree.Checked = true;
            }
            tBTypicalFloodQm.Text = parametersTable.Rows[1].Cells[1].Value;
            tBDesignFloodQm.Text = parametersTable.Rows[2].Cells[1].Value;
            tBQmK.Text = string.Empty;
            tBTypicalFloodW1.Text = parametersTable.Rows[3].Cells[1].Value;
            tBDesignFloodW1.Text = parametersTable.Rows[4].Cells[1].Value;
            tBW1Interval.Text = parametersTable.Rows[5].Cells[1].Value;
            tBModifiedDesignFloodW1.Text = string.Empty;
            tBW1K.Text = string.Empty;
            tBTypicalFloodW2.Text = parametersTable.Rows[6].Cells[1].Value;
            tBDesignFloodW2.Text = parametersTable.Rows[7].Cells[1].Value;
            tBW2Interval.Text = parametersTable.Rows[8].Cells[1].Value;
            tBModifiedDesignFloodW2.Text = string.Empty;
            tBW2K.Text = string.Empty;
            tBTypicalFloodW3.Text = parametersTable.Rows[9].Cells[1].Value;
            tBDesignFloodW3.Text = parametersTable.Rows[10].Cells[1].Value;
            tBW3Interval.Text = parametersTable.Rows[11].Cells[1].Value;
            tBModifiedDesignFloodW3.Text = string.Empty;
            tBW3K.Text = string.Empty;
            // GetCoefficient reads SelectedIndex, so this text changes the multiplier only if it
            // selects one of the four items.
            cBVolumnUnit.Text = parametersTable.Rows[12].Cells[1].Value;
        }
    }
}
