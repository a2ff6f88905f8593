/*
 * Draws a checkbox in the middle of a grid column header and flips its own checked flag when a
 * click lands on that glyph. It then raises whichever of its switch, AP-list and save events have
 * handlers, passing the new state. Paint records the cell position, glyph position and glyph size
 * that OnMouseClick later uses for hit-testing. A click before the first paint is therefore tested
 * against default zero values.
 */
using System.Windows.Forms;
using System.Windows.Forms.VisualStyles;
using System.Drawing;

namespace WirelessPlugIn.Common
{
    public class DatagridViewCheckBoxHeaderCell : DataGridViewColumnHeaderCell
    {
        /// <summary>
        /// 自定义标题头
        /// </summary>
        #region 变量定义
        private Point _cellLocation = new Point();
        /// <summary>
        /// Recomputed from _checked on every paint, so only _checked carries the state between
        /// calls.
        /// </summary>
        private CheckBoxState _cbState = CheckBoxState.UncheckedNormal;
        /// <summary>
        /// In grid coordinates, set by Paint; used together with checkBoxSize as the clickable
        /// area.
        /// </summary>
        private Point checkBoxLocation;
        private Size checkBoxSize;
        /// <summary>
        /// Changed only by clicks on the glyph; nothing here reads row values to set it.
        /// </summary>
        private bool _checked = false;
        // 定义交换机、AP列表以及配置管理中的分别对应事件
        public event Tool.Switch.CheckBoxClickedHandler OnSwitchCheckBoxClicked;
        public event Tool.APList.CheckBoxClickedHandler OnAPCheckBoxClicked;
        public event Tool.SaveChanges.CheckBoxClickedHandler OnSaveCheckBoxClicked;
        #endregion
        #region 构造函数
        // 构造函数
        public DatagridViewCheckBoxHeaderCell()
        {

        }
        #endregion
        #region 函数
        // 重写Paint事件
        protected override void Paint(System.Drawing.Graphics graphics,
            System.Drawing.Rectangle clipBounds, System.Drawing.Rectangle cellBounds, int rowIndex,
            DataGridViewElementStates dataGridViewElementState, object value,
            object formattedValue, string errorText, DataGridViewCellStyle cellStyle,
            DataGridViewAdvancedBorderStyle advancedBorderStyle,
            DataGridViewPaintParts paintParts)
        {
            base.Paint(graphics, clipBounds, cellBounds, rowIndex, dataGridViewElementState, value,
                formattedValue, errorText, cellStyle, advancedBorderStyle, paintParts);
            Point p = new Point();
            Size csz = CheckBoxRenderer.GetGlyphSize(graphics, System.Windows.Forms.VisualStyles.CheckBoxState.UncheckedNormal);
            // Centres the glyph using integer division, e.g. X=100, Width=80, glyph width 13 gives
            // 100+40-6=134.
            p.X = cellBounds.Location.X + cellBounds.Width / 2 - csz.Width / 2;
            p.Y = cellBounds.Location.Y + cellBounds.Height / 2 - csz.Height / 2;
            // Saved so OnMouseClick can turn cell-relative mouse coordinates into grid
            // coordinates.
            this._cellLocation = cellBounds.Location;
            this.checkBoxLocation = p;
            this.checkBoxSize = csz;
            if (_checked)
                _cbState = System.Windows.Forms.VisualStyles.CheckBoxState.CheckedNormal;
            else
                _cbState = System.Windows.Forms.VisualStyles.CheckBoxState.UncheckedNormal;
            // Drawn after base.Paint, so the glyph sits on top of the normal header background and
            // text.
            CheckBoxRenderer.DrawCheckBox(graphics, this.checkBoxLocation, _cbState);
        }

        // 重写鼠标点击事件
        protected override void OnMouseClick(DataGridViewCellMouseEventArgs e)
        {
            // e.X and e.Y are relative to the cell; with the cell at X=100 and e.X=36, p1.X=136,
            // inside 134..147.
            Point p1 = new Point(e.X + this._cellLocation.X, e.Y + this._cellLocation.Y);
            // Both edges are inclusive, so a 13-pixel glyph accepts 14 positions on each axis.
            if (p1.X >= this.checkBoxLocation.X && p1.X <= this.checkBoxLocation.X + this.checkBoxSize.Width
                && p1.Y >= this.checkBoxLocation.Y && p1.Y <= this.checkBoxLocation.Y + this.checkBoxSize.Height)
            {
                // The flag flips even with no handler attached, but then the header is not
                // invalidated here and the new glyph shows only on the next repaint.
                _checked = !_checked;
                // 对AP CheckBox绑定触发事件进行判断
                if (this.OnAPCheckBoxClicked != null)
                {
                    // Handlers receive the state after the toggle.
                    OnAPCheckBoxClicked(_checked);
                    this.DataGridView.InvalidateCell(this);
                }

                // 对交换机CheckBox绑定触发事件进行判断
                if (this.OnSwitchCheckBoxClicked != null)
                {
                    // With more than one event attached, each fires in turn (AP, switch, save) and
                    // each invalidates the cell again.
                    OnSwitchCheckBoxClicked(_checked);
                    this.DataGridView.InvalidateCell(this);
                }

                // 对配置管理CheckBox绑定触发事件进行判断
                if (this.OnSaveCheckBoxClicked != null)
                {
                    OnSaveCheckBoxClicked(_checked);
                    this.DataGridView.InvalidateCell(this);
                }
            }
            // Base click handling still runs for every click, whether or not it hit the glyph.
            base.OnMouseClick(e);
        }
        #endregion

    }
}
