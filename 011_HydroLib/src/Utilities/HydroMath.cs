namespace HydroLib.Utilities
{
    /// <summary>
    /// 提供构造函数、试算法需要的辅助方法。
    /// </summary>
    public class HydroMath
    {
    }
}
