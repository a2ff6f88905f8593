/*
 * Models a river cross-section as a list of elevation points. It hands area, top width and wetted
 * perimeter to HydraulicsUtility after turning the points into an n×2 array of X and Y, and
 * hydraulic radius is computed from an area and perimeter the caller passes in. Around it sit
 * containers for a stage-discharge computation. RSPResult is a list of
 * RSPRCSTrailCalculationProcess lists, and each of those holds RSPRCSTrailCaculationState
 * snapshots of a hydraulic element, an fk value and the parameters used.
 */
using System;
using System.Collections.Generic;
using HydroLib.Utilities;

namespace HydroLib
{
    /// <summary>
    /// 河道横断面水位流量关系曲线计算结果。
    /// </summary>
    public class RSPResult : List<RSPRCSTrailCalculationProcess> {}

    /// <summary>
    /// 每一个水位流量点计算结果集合。
    /// </summary>
    public class RSPRCSTrailCalculationProcess : List<RSPRCSTrailCaculationState>
    {
        /// <summary>
        /// Defaults to an empty string, so an unnamed process returns an empty name rather than
        /// null.
        /// </summary>
        private string name = string.Empty;

        /// <summary>
        /// 计算过程集合名称。
        /// </summary>
        public string Name
        {
            get { return name; }
            set { name = value; }
        }
    }

    /// <summary>
    /// 每一个水位流量点的计算状态。
    /// </summary>
    public class RSPRCSTrailCaculationState
    {
        /// <summary>
        /// The state is fixed at construction, because its three values have getters only.
        /// </summary>
        private HydraulicElement he;
        private double fk;
        private RSPParameters rSPParameters;

        /// <summary>
        /// RSPRCSTrailCaculationState构造函数。
        /// </summary>
        /// <param name="he">本计算状态的水力要素。</param>
        /// <param name="fk">fk值。</param>
        /// <param name="rSPParameters">本计算状态所需的所有参数值。</param>
        public RSPRCSTrailCaculationState(HydraulicElement he, double fk, RSPParameters rSPParameters)
        {
            this.he = he;
            this.fk = fk;
            this.rSPParameters = rSPParameters;
        }

        /// <summary>
        /// 本计算状态的水力要素。
        /// </summary>
        public HydraulicElement HE
        {
            get { return he; }
        }

        /// <summary>
        /// fk值。
        /// </summary>
        public double Fk
        {
            get { return fk; }
        }

        /// <summary>
        /// 本计算状态所需的所有参数值。
        /// </summary>
        public RSPParameters RSPParameters
        {
            get { return rSPParameters; }
        }
    }

    /// <summary>
    /// 河道横断面的高程点。
    /// </summary>
    public class RiverCrossSection
    {
        private string name = string.Empty;
        /// <summary>
        /// Starts as an empty list, but the constructor and the setter accept any list, including
        /// null, which the Get methods then reject.
        /// </summary>
        private List<ElevationPoint> eps = new List<ElevationPoint>();

        /// <summary>
        /// RiverCrossSection构造函数。
        /// </summary>
        public RiverCrossSection() { }

        /// <summary>
        /// RiverCrossSection构造函数。
        /// </summary>
        /// <param name="eps">河道横断面的高程点。</param>
        public RiverCrossSection(List<ElevationPoint> eps)
        {
            // The list is kept by reference, so later edits to it change the computed geometry.
            this.eps = eps;
        }

        /// <summary>
        /// 河道横断面的名称。
        /// </summary>
        public string Name
        {
            get { return name; }
            set { name = value; }
        }

        /// <summary>
        /// 河道横断面的高程点。
        /// </summary>
        public List<ElevationPoint> ElevationPoints
        {
            get { return eps; }
            set { eps = value; }
        }

        /// <summary>
        /// 根据水位计算相应的断面面积。
        /// </summary>
        /// <param name="waterLevel">水位。</param>
        /// <returns>断面面积。</returns>
        public double GetArea(double waterLevel)
        {
            // Null is rejected, and so is a list of fewer than two points, because at least two
            // points are needed to form one segment of the section outline.
            if (eps == null)
            {
                throw new InvalidOperationException("无可用的断面数据！");
            }
            if (eps.Count < 2)
            {
                throw new InvalidOperationException("断面数据点太少！");
            }
            // GetXY builds a fresh array on every call, so changes to ElevationPoints take effect
            // immediately.
            return HydraulicsUtility.GetArea(GetXY(), waterLevel);
        }

        /// <summary>
        /// 根据水位计算相应的断面上口宽度。
        /// </summary>
        /// <param name="waterLevel">水位。</param>
        /// <returns>断面上口宽度。</returns>
        public double GetWidth(double waterLevel)
        {
            if (eps == null)
            {
                throw new InvalidOperationException("无可用的断面数据！");
            }
            if (eps.Count < 2)
            {
                throw new InvalidOperationException("断面数据点太少！");
            }
            return HydraulicsUtility.GetWidth(GetXY(), waterLevel);
        }

        /// <summary>
        /// 根据水位计算相应的断面水面湿周。
        /// </summary>
        /// <param name="waterLevel">水位。</param>
        /// <returns>断面水面湿周。</returns>
        public double GetWaterPerimeter(double waterLevel)
        {
            if (eps == null)
            {
                throw new InvalidOperationException("无可用的断面数据！");
            }
            if (eps.Count < 2)
            {
                throw new InvalidOperationException("断面数据点太少！");
            }
            return HydraulicsUtility.GetWaterPerimeter(GetXY(), waterLevel);
        }

        /// <summary>
        /// 根据相应的断面面积和水面湿周等指标计算水力半径值。
        /// </summary>
        /// <param name="area">相应的断面面积。</param>
        /// <param name="waterPerimeter">相应的断面水面湿周</param>
        /// <returns>水力半径。</returns>
        public double GetR(double area, double waterPerimeter)
        {
            // Unlike the other methods it does not read the points. The caller supplies the area
            // and perimeter, for example from GetArea and GetWaterPerimeter at one water level.
            return HydraulicsUtility.GetR(area, waterPerimeter);
        }

        /// <summary>
        /// 辅助程序段，当知道了河道横断面的高程点时，用以得到一个矩阵数组，用此数组计算水面面积等工作。
        /// </summary>
        /// <returns>计算前的中间数组。</returns>
        private double[,] GetXY()
        {
            // Column 0 holds each point's X and column 1 its Y, in list order. For example, points
            // (0,5) and (10,1) give {{0,5},{10,1}}.
            double[,] eleAccordingToWidth = new double[eps.Count, 2];
            for (int i = 0; i < eps.Count; i++)
            {
                eleAccordingToWidth[i, 0] = eps[i].X;
                eleAccordingToWidth[i, 1] = eps[i].Y;
            }
            return eleAccordingToWidth;
        }
    }
}
