/*
 * Computes the wetted properties of a polyline river cross-section at stage z. Each segment
 * contributes only its submerged part. GetArea, GetWidth and GetWaterPerimeter each walk
 * consecutive point pairs and scale by WetFraction, so a section with fewer than two points yields
 * 0. GetR then combines area and perimeter.
 */
using System;

namespace HydroLib.Utilities
{
    /// <summary>
    /// 河道横断面的水力要素：xy[i, 0]为起点距，xy[i, 1]为河底高程，z为水位。
    /// 每一段折线只计其位于水面以下的部分。
    /// </summary>
    public static class HydraulicsUtility
    {
        /// <summary>
        /// 过水断面面积。
        /// </summary>
        public static double GetArea(double[,] xy, double z)
        {
            double area = 0;
            for (int i = 0; i < xy.GetLength(0) - 1; i++)
            {
                double d1 = z - xy[i, 1], d2 = z - xy[i + 1, 1];
                double wet = WetFraction(d1, d2) * Math.Abs(xy[i + 1, 0] - xy[i, 0]);
                // When both ends are submerged the segment adds a trapezoid, otherwise a triangle
                // over its wet part. For example, depths 2 and -2 over 10 m give fraction 0.5, a
                // wet length of 5 and an area of 5*2/2 = 5.
                area += d1 > 0 && d2 > 0 ? wet * (d1 + d2) / 2 : wet * Math.Max(Math.Max(d1, d2), 0) / 2;
            }
            return area;
        }

        /// <summary>
        /// 水面宽度。
        /// </summary>
        public static double GetWidth(double[,] xy, double z)
        {
            double width = 0;
            for (int i = 0; i < xy.GetLength(0) - 1; i++)
            {
                width += WetFraction(z - xy[i, 1], z - xy[i + 1, 1]) * Math.Abs(xy[i + 1, 0] - xy[i, 0]);
            }
            return width;
        }

        /// <summary>
        /// 湿周。
        /// </summary>
        public static double GetWaterPerimeter(double[,] xy, double z)
        {
            double perimeter = 0;
            for (int i = 0; i < xy.GetLength(0) - 1; i++)
            {
                double dx = xy[i + 1, 0] - xy[i, 0], dy = xy[i + 1, 1] - xy[i, 1];
                perimeter += WetFraction(z - xy[i, 1], z - xy[i + 1, 1]) * Math.Sqrt(dx * dx + dy * dy);
            }
            return perimeter;
        }

        /// <summary>
        /// 水力半径R = A / χ。
        /// </summary>
        public static double GetR(double area, double waterPerimeter)
        {
            // A dry section with zero perimeter gets R = 0 instead of a division by zero.
            return waterPerimeter > 0 ? area / waterPerimeter : 0;
        }

        /// <summary>
        /// 一段折线两端水深为d1、d2时，其位于水面以下部分所占的比例。
        /// </summary>
        private static double WetFraction(double d1, double d2)
        {
            // When both depths are zero the segment lies on the surface and adds nothing.
            if (d1 >= 0 && d2 >= 0) return (d1 > 0 || d2 > 0) ? 1 : 0;
            if (d1 <= 0 && d2 <= 0) return 0;
            return Math.Max(d1, d2) / Math.Abs(d1 - d2);
        }
    }
}
