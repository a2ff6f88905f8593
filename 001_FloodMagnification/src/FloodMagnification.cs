/*
 * Builds a design flood hydrograph from a typical one by scaling each discharge with one of up to
 * three ratios. The ratio depends on whether the point's time falls inside the typical flood's
 * maximum-volume window of W1 or W2 hours. Magnify builds the scaled points first, then ModifyQm
 * sets the points at the typical peak times to the design peak.
 */
using System;
using System.Collections.Generic;
using HydroLib;

namespace FloodMagnification
{
    class FloodMagnification
    {
        public static Flood Magnify(Flood typicalFlood, MagnificationParameters mps)
        {
            // A null typical flood returns null; mps itself is not checked.
            if (typicalFlood == null)
                return null;
            Flood designFlood = new Flood();
            designFlood.Name = "设计洪水过程";
            DateTime w1 = new DateTime();
            DateTime w2 = new DateTime();
            try
            {
                // With one interval every point is scaled by K1, e.g. 500 with K1 = 1.2 gives 600.
                if (mps.Intervals == 1)
                {
                    foreach (DischargePoint dp in typicalFlood.DischargeHydrograph)
                    {
                        DischargePoint d = new DischargePoint();
                        d.Time = dp.Time;
                        d.Discharge = dp.Discharge * mps.K1;
                        designFlood.DischargeHydrograph.Add(d);
                    }
                }
                else if (mps.Intervals == 2)
                {
                    //计算典型洪水过程的最大W1小时洪量对应的开始时间 
                    typicalFlood.GetMaxFloodVolume(Convert.ToInt32(60 * mps.W1Interval), ref w1);
                    // GetMaxFloodVolume takes the window length in minutes and sets w1 to the
                    // window's start through the ref argument; the window ends W1Interval hours
                    // later.
                    DateTime w1End = w1.AddHours(mps.W1Interval);
                    foreach (DischargePoint dp in typicalFlood.DischargeHydrograph)
                    {
                        TimeSpan iSpan = dp.Time.Subtract(w1);
                        TimeSpan jSpan = dp.Time.Subtract(w1End);
                        DischargePoint d = new DischargePoint();
                        d.Time = dp.Time;
                        // Both ends are inclusive, so a point exactly at w1End still gets K1. With
                        // w1 = 08:00 and W1Interval = 6, points from 08:00 to 14:00 get K1 and the
                        // others get K2.
                        if (iSpan.TotalMinutes >= 0 && jSpan.TotalMinutes <= 0)
                        {
                            d.Discharge = dp.Discharge * mps.K1;
                        }
                        else
                        {
                            d.Discharge = dp.Discharge * mps.K2;
                        }
                        designFlood.DischargeHydrograph.Add(d);
                    }
                }
                else
                {
                    //计算典型洪水过程的最大W1小时洪量对应的开始时间 
                    typicalFlood.GetMaxFloodVolume(Convert.ToInt32(60 * mps.W1Interval), ref w1);
                    // Any Intervals value other than 1 or 2 takes this three-ratio branch.
                    typicalFlood.GetMaxFloodVolume(Convert.ToInt32(60 * mps.W2Interval), ref w2);
                    DateTime w1End = w1.AddHours(mps.W1Interval);
                    DateTime w2End = w2.AddHours(mps.W2Interval);
                    foreach (DischargePoint dp in typicalFlood.DischargeHydrograph)
                    {
                        TimeSpan iSpanW1 = dp.Time.Subtract(w1);
                        TimeSpan jSpanW1 = dp.Time.Subtract(w1End);
                        TimeSpan iSpanW2 = dp.Time.Subtract(w2);
                        TimeSpan jSpanW2 = dp.Time.Subtract(w2End);
                        DischargePoint d = new DischargePoint();
                        d.Time = dp.Time;
                        // The W1 window is tested first, so points where the two windows overlap
                        // get K1, W2-only points get K2 and all others get K3.
                        if (iSpanW1.TotalMinutes >= 0 && jSpanW1.TotalMinutes <= 0)
                        {
                            d.Discharge = dp.Discharge * mps.K1;
                        }
                        else if (iSpanW2.TotalMinutes >= 0 && jSpanW2.TotalMinutes <= 0)
                        {
                            d.Discharge = dp.Discharge * mps.K2;
                        }
                        else
                        {
                            d.Discharge = dp.Discharge * mps.K3;
                        }
                        designFlood.DischargeHydrograph.Add(d);
                    }
                }
            }
            catch
            {
                // Rethrowing lets the exception leave Magnify, so no partly built flood is
                // returned.
                throw;
            }

            // This must run after scaling so the design peak replaces the scaled value instead of
            // being multiplied.
            ModifyQm(typicalFlood, designFlood, mps);

            return designFlood;
        }

        /// <summary>
        /// 修改峰值流量
        /// </summary>
        /// <param name="typicalFlood">典型过程</param>
        /// <param name="designFlood">设计过程</param>
        /// <param name="mps">参数</param>
        private static void ModifyQm(Flood typicalFlood, Flood designFlood, MagnificationParameters mps)
        {
            List<DateTime> times = new List<DateTime>();

            //获得典型过程中峰值流量对应的时间集合
            foreach (DischargePoint r1 in typicalFlood.DischargeHydrograph)
            {
                // The match uses exact equality, so if no discharge equals TypicalQm, times stays
                // empty and no point is changed.
                if (r1.Discharge == mps.TypicalQm)
                    times.Add(r1.Time);
            }

            //如果设计过程中的时间与峰值时间相同，则将该流量改为设计峰值流量
            foreach (DischargePoint dp in designFlood.DischargeHydrograph)
            {
                // Each design point whose time matches any typical peak time gets DesignQm;
                // repeated times just assign the same value again.
                foreach (DateTime time in times)
                {
                    if (dp.Time == time)
                        dp.Discharge = mps.DesignQm;
                }
            }
        }
    }
}
