/*
 * Holds one table cell's text, settable after construction.
 */
namespace HydroLib.Data
{
    /// <summary>
    /// 文本表格中的一个单元格。
    /// </summary>
    public class Cell
    {
        public Cell(string value)
        {
            Value = value;
        }

        public string Value { get; set; }
    }
}
