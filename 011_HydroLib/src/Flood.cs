/*
 * Holds one flood event as a discharge hydrograph and a water-level hydrograph, and derives peaks,
 * interpolated values, evenly resampled series and the largest flow volume over a window of given
 * length. Both hydrographs are turned into two-column arrays of seconds since their first point
 * and value. Every interpolation and window calculation works on those arrays, so points must be
 * in strictly increasing time order. The maximum-volume search runs in two passes: hourly window
 * starts over the whole series pick a rough start, then a trimmed sub-series around that window is
 * rescanned minute by minute. Resampling replaces the stored list with a new one.
 */
using System;
using System.Collections.Generic;
using HydroLib.Utilities;

//采取两小时原则，就是一场洪水的起止流量应该至少要相隔两个小时。
//在洪水部分：
//为避免存储问题，数据应采用数字格式，
//洪水部分的数据点的间隔应该是线性均匀分布。
//如果是从实测值中进行的摘录，数据量会很大，所以要进行一定的处理，也就是说
//当该点的差分达到了人工设定的阈值的时候就将该点防止数据系列中；如未达到
//则将该点忽略。
namespace HydroLib
{
    public class Flood
    {
        #region 字段
        /// <summary>
        /// Appended to exception messages so a failing series can be traced to its flood.
        /// </summary>
        private string name;
        /// <summary>
        /// Each list must rise strictly in time; the time of its first point is the zero of every
        /// seconds offset computed here.
        /// </summary>
        private List<DischargePoint> dischargeHydrograph;
        private List<WaterLevelPoint> waterLevelHydrograph;
        #endregion

        #region 构造函数
        public Flood()
        {
            this.dischargeHydrograph = new List<DischargePoint>();
            this.waterLevelHydrograph = new List<WaterLevelPoint>();
        }

        /// <summary>
        /// Stores the caller's lists as given, with no copy made, so changes through either
        /// reference are seen by both.
        /// </summary>
        public Flood(string name, List<DischargePoint> dischargeHydrograph,
            List<WaterLevelPoint> waterLevelHydrograph)
        {
            this.name = name;
            this.dischargeHydrograph = dischargeHydrograph;
            this.waterLevelHydrograph = waterLevelHydrograph;
        } 
        #endregion

        #region 属性
        public string Name
        {
            get { return name; }
            set { name = value; }
        }

        public List<DischargePoint> DischargeHydrograph
        {
            get { return dischargeHydrograph; }
            set { dischargeHydrograph = value; }
        }

        public List<WaterLevelPoint> WaterLevelHydrograph
        {
            get { return waterLevelHydrograph; }
            set { waterLevelHydrograph = value; }
        } 
        #endregion

        #region 方法

        /// <summary>
        /// 寻找洪水中的洪峰流量
        /// </summary>
        /// <returns>洪峰流量点</returns>
        public DischargePoint FindPeekFlow()
        {
            // An empty hydrograph gives null rather than a point.
            if (dischargeHydrograph.Count == 0)
            {
                return null;
            }

            // Scans for the strictly largest discharge: a later point with an equal value does not
            // replace an earlier one, and only values above this fresh point's initial Discharge
            // are taken. The returned object is a new point, not an element of the list.
            DischargePoint result = new DischargePoint();
            foreach (DischargePoint point in dischargeHydrograph)
            {
                if (point.Discharge > result.Discharge)
                {
                    result.Discharge = point.Discharge;
                    result.Time = point.Time;
                }
            }

            return result;
        }

        /// <summary>
        /// 寻找洪水中的最高水位
        /// </summary>
        /// <returns>最高水位</returns>
        public WaterLevelPoint FindMaxWaterLevel()
        {
            if (waterLevelHydrograph.Count == 0)
            {
                return null;
            }

            // Same scan as FindPeekFlow over water levels: the first strictly highest level wins
            // and is returned as a new point.
            WaterLevelPoint result = new WaterLevelPoint();
            foreach (WaterLevelPoint point in waterLevelHydrograph)
            {
                if (point.WaterLevel > result.WaterLevel)
                {
                    result.WaterLevel = point.WaterLevel;
                    result.Time = point.Time;
                }
            }

            return result;
        }

        /// <summary>
        /// 计算某一时段的最大洪量，并且返回该最大时段的起点位置
        /// </summary>
        /// <param name="timeInterval">时段长度，以分钟为单位</param>
        /// <param name="startingTime">最大值对应的起点时间</param>
        /// <returns>计算得到的最大洪量</returns>
        public double GetMaxFloodVolume(int timeInterval, ref DateTime startingTime)
        {
            #region 变量定义
            // Coarse pass that sets startingTime to the best hourly window start. It leaves
            // startingTime unchanged if the hydrograph is too short, no window fits, or no window
            // volume is positive.
            FindStartingTime(timeInterval, ref startingTime);

            // The fine pass moves the window start by one minute at a time.
            int addMinutes = 1;//step=1分钟

            double[,] xy;

            List<double> floodVolumes = new List<double>();
            List<DateTime> floodTime = new List<DateTime>();

            DateTime dateStart; //需要计算的起始时间
            DateTime dateEnd;

            TimeSpan dateDifference; //时段终点和子系列终点的时间差值
            #endregion

            #region 主要计算区域

            // The sub-series runs from two hours before the coarse start to two hours after its
            // window end, clamped to the series ends, and keeps x as offsets from the full
            // hydrograph's first point, as GetFloodVolume expects. Example: a series from 00:00, a
            // start of 10:00 and a 180-minute window give x from 28800 to 54000 s.
            xy = GetXYOfDH(startingTime,timeInterval);

            // Scanning begins at the sub-series' first x and stops once a window would end after
            // its last x. In the example above, starts run from 08:00 to 12:00, which is 241
            // windows.
            dateStart = dischargeHydrograph[0].Time.AddSeconds(xy[0, 0]);
            dateEnd = dateStart.AddMinutes(timeInterval);
            DateTime endTime = dischargeHydrograph[0].Time.AddSeconds(xy[xy.GetUpperBound(0), 0]);

            //将t在区间(1，N-maxTimeStep)中的时段洪量都计算出来
            while (true)
            {
                dateDifference = dateEnd.Subtract(endTime);

                if (dateDifference.TotalMinutes > 0)
                {
                    break;
                }

                floodVolumes.Add(GetFloodVolume(xy, dateStart, timeInterval));
                floodTime.Add(dateStart);
                dateStart = dateStart.AddMinutes(addMinutes);
                dateEnd = dateEnd.AddMinutes(addMinutes);
            }

            #endregion

            // Keeps the first window with the strictly largest volume and writes its start back to
            // startingTime. If no volume exceeds 0 the result is 0 and startingTime keeps the
            // coarse value.
            double max = 0;

            for (int i = 0; i < floodVolumes.Count; i++)
            {
                if (floodVolumes[i] > max)
                {
                    max = floodVolumes[i];
                    startingTime = floodTime[i];
                }
            }

            return max;
        }

        /// <summary>
        /// 由于自动拾取的洪水一般起始于实测序列，而实测序列的首末两个时刻只相隔一个小时，
        /// 故洪水长度必然小于1小时。这在应用本类中的函数计算最大洪量时，是应该予以重视的情况
        /// 故为此专门编写的本成员便应运而生。
        /// 
        /// 编写本函数的基本思路就是，如果未知，那么我把所有可能的时段求出来，然后再去试探最大的。
        /// </summary>
        /// <param name="timeInterval">计算时段</param>
        /// <param name="startingTime">探测出来的最大洪量的起点时间</param>
        private void FindStartingTime(int timeInterval, ref DateTime startingTime)
        {
            #region 检验区
            // Each of these early returns leaves startingTime untouched.
            if (dischargeHydrograph == null)
            {
                return;
            }

            if (dischargeHydrograph.Count < 2)
            {
                return;
            }

            if (timeInterval <= 0)
            {
                return;
            }
            #endregion

            #region 变量定义

            int addMinutes = 60; //计算抽样时段，认为第一个时段和最后一个时段没什么用

            int maxIndex = dischargeHydrograph.Count;

            List<double> floodVolumes = new List<double>();
            List<DateTime> floodTime = new List<DateTime>();

            // The first window starts at the first point, and the loop stops when a window would
            // end after the last point, so only whole windows inside the series are measured.
            DateTime dateStart = dischargeHydrograph[0].Time;
            DateTime dateEnd = dateStart.AddMinutes(timeInterval);
            #endregion

            try
            {
                double[,] xy = GetXYOfDH();

                // The same startingIndex variable is passed by ref through every call in this
                // scan, so whatever value Intergration.TrapezoidIntegral leaves in it is what the
                // next window starts with.
                int startingIndex = 0;

                //将t在区间(1，N-maxTimeStep)中的时段洪量都计算出来
                while (true)
                {
                    if (dateEnd.Subtract(dischargeHydrograph[maxIndex - 1].Time).TotalMinutes > 0)
                    {
                        break;
                    }

                    floodVolumes.Add(GetFloodVolume(xy, dateStart, timeInterval, ref startingIndex));
                    floodTime.Add(dateStart);
                    dateStart = dateStart.AddMinutes(addMinutes);
                    dateEnd = dateEnd.AddMinutes(addMinutes);
                }

                {
                    // Same pick as in GetMaxFloodVolume: the first strictly largest volume wins,
                    // and startingTime changes only when some volume exceeds 0.
                    double max = 0;

                    for (int i = 0; i < floodVolumes.Count; i++)
                    {
                        if (floodVolumes[i] > max)
                        {
                            max = floodVolumes[i];
                            startingTime = floodTime[i];
                        }
                    }
                }
            }
            catch { throw; }
        }

        /// <summary>
        /// Checks the window against the full hydrograph and turns it into seconds since the first
        /// point, then hands xy, those bounds and the caller's startingIndex to
        /// Intergration.TrapezoidIntegral. xy must share that time origin. Example: a series from
        /// 00:00, a start of 02:00 and 180 minutes give bounds 7200 and 18000.
        /// </summary>
        private double GetFloodVolume(double[,] xy, DateTime startingTime, int timeInterval, ref int startingIndex)
        {
            #region 检验合法性
            // These cases return 0 quietly, which the callers' maximum searches never pick, since
            // they keep only values above 0.
            if (dischargeHydrograph == null)
            {
                return 0;
            }

            if (dischargeHydrograph.Count < 2)
            {
                return 0;
            }

            if (timeInterval <= 0)
            {
                return 0;
            }
            #endregion

            #region 变量定义
            int maxIndex = dischargeHydrograph.Count;
            TimeSpan startDifference = startingTime.Subtract(dischargeHydrograph[0].Time);
            TimeSpan startEndDifference = startingTime.Subtract(dischargeHydrograph[maxIndex - 1].Time);
            TimeSpan endDifference = dischargeHydrograph[maxIndex - 1].Time.Subtract(startingTime);

            // The start must lie between the first and last point times, inclusive.
            if (startDifference.TotalSeconds < 0 || startEndDifference.TotalSeconds > 0)
            {
                throw new ArgumentOutOfRangeException("startTime", "越界了！");
            }

            // At least timeInterval minutes must remain from the start to the last point, so the
            // window end never passes the series.
            if (endDifference.TotalMinutes < timeInterval)
            {
                throw new ArgumentOutOfRangeException("timeInterval", "计算时段过长！");
            }

            double first = startDifference.TotalSeconds; //从顺序数列(xy)的第一个点处计算起来的时间
            double second = first + 60 * timeInterval;
            #endregion

            return Intergration.TrapezoidIntegral(xy, first, second, ref startingIndex);
        }

        /// <summary>
        /// Same checks and bounds as the overload above, but with no index carried between calls;
        /// the minute-by-minute pass over the trimmed sub-series uses this one.
        /// </summary>
        private double GetFloodVolume(double[,] xy, DateTime startingTime, int timeInterval)
        {
            #region 检验合法性
            if (dischargeHydrograph == null)
            {
                return 0;
            }

            if (dischargeHydrograph.Count < 2)
            {
                return 0;
            }

            if (timeInterval <= 0)
            {
                return 0;
            }
            #endregion

            #region 变量定义

            int maxIndex = dischargeHydrograph.Count;
            TimeSpan startDifference = startingTime.Subtract(dischargeHydrograph[0].Time);
            TimeSpan startEndDifference = startingTime.Subtract(dischargeHydrograph[maxIndex - 1].Time);
            TimeSpan endDifference = dischargeHydrograph[maxIndex - 1].Time.Subtract(startingTime);

            if (startDifference.TotalSeconds < 0 || startEndDifference.TotalSeconds > 0)
            {
                throw new ArgumentOutOfRangeException("startTime", "越界了！");
            }

            if (endDifference.TotalMinutes < timeInterval)
            {
                throw new ArgumentOutOfRangeException("timeInterval", "计算时段过长！");
            }

            double first = startDifference.TotalSeconds; //从顺序数列(xy)的第一个点处计算起来的时间
            double second = first + 60 * timeInterval;
            #endregion

            return Intergration.TrapezoidIntegral(xy, first, second);
        }

        /// <summary>
        /// 获得具有二维实型数据的时间序列，数组第一列表示秒数，第二列表示流量
        /// </summary>
        /// <returns>二维实型数据的时间序列</returns>
        public double[,] GetXYOfDH()
        {
            // Column 0 is seconds since the first point, so row 0 is always 0; column 1 is
            // discharge. Example: points at 08:00 and 08:30 give x values 0 and 1800.
            int count = dischargeHydrograph.Count;

            double[,] result = new double[count, 2];

            for (int i = 0; i < count; i++)
            {
                DateTime time = dischargeHydrograph[i].Time;
                TimeSpan time2 = time.Subtract(dischargeHydrograph[0].Time);
                result[i, 0] = time2.TotalSeconds;
                result[i, 1] = dischargeHydrograph[i].Discharge;
            }

            // Each neighbouring pair must rise strictly in time. A repeat or a step back throws,
            // naming the flood and the time of the earlier point of the pair.
            for (int i = 0; i < count - 1; i++)
            {
                if (result[i + 1, 0] - result[i, 0] <= 0)
                {
                    DateTime date = dischargeHydrograph[0].Time;
                    DateTime date2 = date.AddSeconds(result[i, 0]);
                    throw new Exception("数据系列的x值应递增！" + Environment.NewLine + name
                        + Environment.NewLine + date2.ToString());
                }
            }

            return result;
        }

        /// <summary>
        /// 获得具有二维实型数据的时间序列，数组第一列表示秒数，第二列表示水位
        /// </summary>
        /// <returns>二维实型数据的时间序列</returns>
        public double[,] GetXYOfWH()
        {
            // Mirror of GetXYOfDH for water levels, with the same strictly-increasing-time check.
            int count = waterLevelHydrograph.Count;

            double[,] result = new double[count, 2];

            for (int i = 0; i < count; i++)
            {
                DateTime time = waterLevelHydrograph[i].Time;
                TimeSpan time2 = time.Subtract(waterLevelHydrograph[0].Time);
                result[i, 0] = time2.TotalSeconds;
                result[i, 1] = waterLevelHydrograph[i].WaterLevel;
            }

            for (int i = 0; i < count - 1; i++)
            {
                if (result[i + 1, 0] - result[i, 0] <= 0)
                {
                    DateTime date = waterLevelHydrograph[0].Time;
                    DateTime date2 = date.AddSeconds(result[i, 0]);
                    throw new Exception("数据系列的x值应递增！" + Environment.NewLine + name
                        + Environment.NewLine + date2.ToString());
                }
            }

            return result;
        }

        /// <summary>
        /// 获得指定时段的xy流量数列
        /// </summary>
        /// <param name="startingTime">起始时间</param>
        /// <param name="timeInterval">时段长度（分钟）</param>
        /// <returns>指定时段的xy流量数列</returns>
        private double[,] GetXYOfDH(DateTime startingTime, int timeInterval)
        {
            #region 变量定义
            // Builds the trimmed series used by the fine pass of GetMaxFloodVolume: an
            // interpolated first row, the measured rows in between, and an interpolated last row.
            List<double> listXX = new List<double>();
            List<double> listYY = new List<double>();

            double[,] xy = GetXYOfDH(); //获得输入流量序列的数据
            double[,] result;

            TimeSpan spanBD = startingTime.Subtract(dischargeHydrograph[0].Time);
            //插入起始时间和起始时间前两个小时的数据以满足插值的基本数据点数
            double firstX;
            // Two hours of lead-in before the start are kept when the series has them; otherwise
            // the sub-series begins at the first point, x = 0.
            if (spanBD.TotalSeconds >= 7200)
            {
                firstX = spanBD.TotalSeconds - 7200;
            }
            else
            {
                firstX = xy[0, 0];
            }

            int count = dischargeHydrograph.Count;

            //添加区间的终点时间及终点时间后的两个小时的数据点
            double lastX;
            DateTime endTime = startingTime.AddMinutes(timeInterval);
            TimeSpan tsEnd = dischargeHydrograph[count - 1].Time.Subtract(endTime);
            // Likewise two hours after the window end are kept, or the sub-series stops at the
            // last point if fewer remain.
            if (tsEnd.TotalSeconds >= 7200)
            {
                lastX = spanBD.TotalSeconds + 60 * timeInterval + 7200;
            }
            else
            {
                lastX = xy[xy.GetUpperBound(0), 0];
            }
            #endregion

            // The end rows are interpolated from the full series and may fall between
            // measurements.
            listXX.Add(firstX);
            listYY.Add(Interpolation.DichotomyLinearInterpolate(xy, firstX));

            //添加区间里原有的点
            for (int i = 0; i <= xy.GetUpperBound(0); i++)
            {
                // Only measured points strictly inside firstX and lastX are copied, so an end row
                // that lands on a measurement is not doubled.
                if (xy[i, 0] > firstX && xy[i, 0] < lastX)
                {
                    listXX.Add(xy[i, 0]);
                    listYY.Add(xy[i, 1]);
                }

                // xy is ascending, so no later row can fall inside the range.
                if (xy[i, 0] >= lastX)
                {
                    break;
                }
            }
            listXX.Add(lastX);
            listYY.Add(Interpolation.DichotomyLinearInterpolate(xy, lastX));

            result = new double[listXX.Count, 2];

            for (int i = 0; i < listXX.Count; i++)
            {
                result[i, 0] = listXX[i];
                result[i, 1] = listYY[i];
            }

            return result;
        }

        /// <summary>
        /// 针对某一时刻进行线性插值，使用流量值（机器版）
        /// </summary>
        /// <param name="time">需要插值的时间</param>
        /// <returns>在需要插值点处的值</returns>
        public double LinearInterpolateOfDH(DateTime time)
        {
            // Rebuilds the seconds array on each call, then interpolates at the time's offset from
            // the first point. A time outside the series makes DichotomyLinearInterpolate throw.
            double[,] data = GetXYOfDH();
            TimeSpan ts = time.Subtract(dischargeHydrograph[0].Time);
            double result = Interpolation.DichotomyLinearInterpolate(data, ts.TotalSeconds);

            return result;
        }

        /// <summary>
        /// 针对某一时刻进行线性插值，使用水位进行线性插值（机器版）
        /// </summary>
        /// <param name="time">需要插值的时间</param>
        /// <returns>在需要插值点处的值</returns>
        public double LinearInterpolateOfWH(DateTime time)
        {
            // Same as LinearInterpolateOfDH, on the water-level series.
            double[,] data = GetXYOfWH();
            TimeSpan ts = time.Subtract(waterLevelHydrograph[0].Time);
            double result = Interpolation.DichotomyLinearInterpolate(data, ts.TotalSeconds);

            return result;
        }

        /// <summary>
        /// 对流量序列进行分时化
        /// </summary>
        /// <param name="period">分时长度，以分钟为单位</param>
        public void fractionizeDH(double period)
        {
            try
            {
                double[,] data = GetXYOfDH();
                List<double> listx = new List<double>();
                List<double> listy = new List<double>();

                // Samples every period minutes from the first point. The last sample is the final
                // step not past the last point, so an unaligned end point is dropped. Example:
                // points from 00:00 to 01:10 with period 30 give samples at 00:00, 00:30 and
                // 01:00.
                double xTemp = data[0, 0];

                while (true)
                {
                    if (xTemp > data[data.GetUpperBound(0), 0])
                    {
                        break;
                    }

                    listx.Add(xTemp);
                    listy.Add( Interpolation.DichotomyLinearInterpolate(data, xTemp));
                    xTemp += 60.0 * period;
                }

                List<DischargePoint> dhTemp = new List<DischargePoint>();
                for (int i = 0; i < listx.Count; i++)
                {
                    DischargePoint point = new DischargePoint();
                    point.Time = dischargeHydrograph[0].Time.AddSeconds(listx[i]);
                    point.Discharge = listy[i];
                    dhTemp.Add(point);
                }

                // The stored list is replaced by a new one; lists obtained earlier from
                // DischargeHydrograph keep the old points.
                dischargeHydrograph = dhTemp;
            }
            catch (Exception ex)
            {
                // Rethrows as a plain Exception that keeps only the message, with the flood name
                // appended.
                throw new Exception(ex.Message + name);
            }
        }

        /// <summary>
        /// 对水位序列进行分时化
        /// </summary>
        /// <param name="period">分时长度，以分钟为单位</param>
        public void fractionizeWH(double period)
        {
            try
            {
                double[,] data = GetXYOfWH();
                List<double> listx = new List<double>();
                List<double> listy = new List<double>();

                // Same resampling as fractionizeDH, applied to water levels and replacing
                // waterLevelHydrograph.
                double xTemp = data[0, 0];

                while (true)
                {
                    if (xTemp > data[data.GetUpperBound(0), 0])
                    {
                        break;
                    }

                    listx.Add(xTemp);
                    listy.Add(Interpolation.DichotomyLinearInterpolate(data, xTemp));
                    xTemp += 60.0 * period;
                }

                List<WaterLevelPoint> whTemp = new List<WaterLevelPoint>();
                for (int i = 0; i < listx.Count; i++)
                {
                    WaterLevelPoint point = new WaterLevelPoint();
                    point.Time = waterLevelHydrograph[0].Time.AddSeconds(listx[i]);
                    point.WaterLevel = listy[i];
                    whTemp.Add(point);
                }

                waterLevelHydrograph = whTemp;
            }
            catch (Exception ex)
            {
                throw new Exception(ex.Message + name);
            }
        }

        #endregion
    }
}
