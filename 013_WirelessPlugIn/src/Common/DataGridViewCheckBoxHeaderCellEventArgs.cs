/*
 * Carries the header checkbox's checked state to event subscribers; the value is fixed at
 * construction and exposed read-only through Checked.
 */
using System;

namespace WirelessPlugIn.Common
{
    //定义一个自定义的 DataGridViewCheckBoxHeaderCellEventArgs 。该类传递列表头的选中状态

    public class DataGridViewCheckBoxHeaderCellEventArgs : EventArgs
    {
        private bool _bChecked;
        public DataGridViewCheckBoxHeaderCellEventArgs(bool bChecked)
        {
            _bChecked = bChecked;
        }


        public bool Checked
        {
            get
            {
                return _bChecked;
            }
        }
    }
}
