/*
 * Turns a TextTable into a Flood named after the table. Each row, in order, adds one point parsed
 * from its first two cells, so unparsable text throws a FormatException.
 */
using System;
using HydroLib.Data;

namespace HydroLib
{
    /// <summary>
    /// 由读入的文本表格生成水文对象。
    /// </summary>
    public static class ObjectFactory
    {
        /// <summary>
        /// 以表名为洪水名，每一行（时间，流量）为一个流量点。
        /// </summary>
        public static Flood GetFlood(TextTable table)
        {
            Flood flood = new Flood();
            flood.Name = table.Name;
            foreach (TextTableRow row in table.Rows)
            {
                flood.DischargeHydrograph.Add(new DischargePoint(DateTime.Parse(row.Cells[0].Value), double.Parse(row.Cells[1].Value)));
            }
            return flood;
        }
    }
}
