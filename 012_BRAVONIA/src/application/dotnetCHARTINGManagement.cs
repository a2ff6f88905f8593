/*
 * Colours dotnetCHARTING series from appSettings. SetSeriesColor reloads the settings through
 * GetConfig on every call, then gives each series a configured colour, either cycling by index or
 * picked at random. The mode is stored in a field and only ever set to Random, so once an instance
 * switches to Random it stays there.
 */
using System;
using System.Collections.Generic;
using dotnetCHARTING;
using System.Configuration;
using System.Drawing;

namespace BRAVONIA.application
{
    public class dotnetCHARTINGManagement
    {
        /// <summary>
        /// 颜色模式，默认为cycle，可选Random
        /// </summary>
        public enum ColorMode
        {
            Random,
            Cycle
        }
        ColorMode colorMode = ColorMode.Cycle;
        List<Color> colorList = new List<Color>();

        public SeriesCollection SetSeriesColor(SeriesCollection sc)
        {
            GetConfig();
            //Random colorIndex
            long tick = System.DateTime.Now.Ticks;
            // Seeds the generator by folding the high and low 32 bits of the current tick count
            // together.
            System.Random ran = new Random(((int)(tick & 0xffffffffL)) | ((int)(tick >> 32)));
            // Without configured colors the series keep the chart's own.
            for (int i = 0; colorList.Count > 0 && i < sc.Count; i++)
            {
                switch (colorMode)
                {
                    case ColorMode.Cycle:
                        // With 3 colours and 5 series, the series take colours 0, 1, 2, 0, 1.
                        sc[i].DefaultElement.Color = colorList[i % colorList.Count];
                        break;
                    case ColorMode.Random:
                        // Random picks can repeat, so two series may share a colour.
                        sc[i].DefaultElement.Color = colorList[ran.Next(colorList.Count)];
                        break;
                }
            }
            return sc;
        }
        private void GetConfig()
        {
            string aMode = System.Configuration.ConfigurationSettings.AppSettings["dotnetCHARTINGColorMode"];
            // "random" in any letter case switches the mode; any other value leaves the mode as it
            // is.
            if (aMode != null && aMode.ToLower().Equals(ColorMode.Random.ToString().ToLower()))
                colorMode = ColorMode.Random;

            string aColors = System.Configuration.ConfigurationSettings.AppSettings["dotnetCHARTINGColors"] ?? string.Empty;
            // Entries are separated by ';', and empty entries are skipped.
            string[] singleColors = aColors.Split(new char[] { ';' }, StringSplitOptions.RemoveEmptyEntries);
            colorList.Clear();
            foreach (string color in singleColors)
            {
                // Each entry must hold at least three comma-separated integers, read as red, green
                // and blue; any extra parts are ignored. A non-numeric part throws
                // FormatException, and a value outside 0 to 255 throws ArgumentException.
                colorList.Add(Color.FromArgb(Convert.ToInt32(color.Split(',')[0]), Convert.ToInt32(color.Split(',')[1]), Convert.ToInt32(color.Split(',')[2])));
            }
        }
    }
}
