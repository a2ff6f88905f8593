namespace HydroLib.HFA
{
    /// <summary>
    /// 皮尔逊III型曲线的参数（Pearson3Chart.PPs）。
    /// </summary>
    public class Pearson3Parameters
    {
    }
}
