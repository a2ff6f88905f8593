/*
 * Day-of-year arithmetic on the Gregorian calendar: leap years, month lengths, conversion between
 * dates and 1-based day numbers within a year, ten-day periods, and laying a year of daily values
 * into a 31-by-12 table. The day-number conversions are built on DaysInAMonth.
 * FindOutADayInWhichTenDays in turn uses those conversions month by month.
 */
using System;

namespace HydroLib.Utilities
{
    /// <summary>
    /// 日期分析类
    /// </summary>
    public class DateAnalyzer
    {
        /// <summary>
        /// 利用整除判断是否为闰年
        /// </summary>
        /// <param name="year">年份</param>
        /// <returns>判断结果</returns>
        public static bool IsLeapYear(int year)
        {
            bool result = false;
            // Divisible by 4 but not by 100, unless also divisible by 400: 2024 and 2000 are leap
            // years, 1900 is not.
            if (year % 4 == 0 && (year % 100 != 0 || year % 400 == 0))
            {
                result = true;
            }

            return result;
        }

        /// <summary>
        /// 计算所传递的年月所包括的天数
        /// </summary>
        /// <param name="year">年份</param>
        /// <param name="month">月份</param>
        /// <returns>该月的日数</returns>
        public static int DaysInAMonth(int year, int month)
        {
            int added = 0;

            if (IsLeapYear(year))
            {
                added = 1;
            }

            switch (month)
            {
                case 1:
                    return 31;
                // Only February takes the leap-year extra day.
                case 2:
                    return 28 + added;
                case 3:
                    return 31;
                case 4:
                    return 30;
                case 5:
                    return 31;
                case 6:
                    return 30;
                case 7:
                    return 31;
                case 8:
                    return 31;
                case 9:
                    return 30;
                case 10:
                    return 31;
                case 11:
                    return 30;
                case 12:
                    return 31;
                default:
                    // Months outside 1 to 12 throw instead of returning a length.
                    throw new Exception("月份应该小于13大于0。");
            }

        }

        /// <summary>
        /// 针对某一天的日期，获得该日在本年中的位置（从1开始计）
        /// 从一月一日算天数
        /// </summary>
        /// <param name="date">日期</param>
        /// <returns>序号</returns>
        public static int GetSequenceNumberAccordingToDate(DateTime date)
        {
            int result = 0;
            
            // Adds the length of each month before the date's month, then the day of the month.
            // Example: 1 March 2024 gives 31 + 29 + 1 = 61.
            for (int k = 1; k < date.Month; k++)
            {
                int days = DaysInAMonth(date.Year, k);

                for (int j = 1; j <= days; j++)
                {
                    result++;
                }
            }

            result += date.Day;

            return result;
        }

        /// <summary>
        /// 针对一年内，某一个时段，计算流量数据系列的总流量
        /// </summary>
        /// <param name="startSequenceNumber">时段起点</param>
        /// <param name="endSequenceNumber">时段终点</param>
        /// <param name="data">时间数据系列</param>
        /// <returns>总流量</returns>
        public static double CalculateTotalBetweenCertainPeriod(int startSequenceNumber
            , int endSequenceNumber, double[] data)
        {
            // Sums data over the inclusive 1-based range, reading data[start - 1] through data[end
            // - 1]. Example: 1 and 3 sum the first three values; a start above the end gives 0.
            double result = 0;

            for (int i = startSequenceNumber; i <= endSequenceNumber; i++)
            {
                result += data[i - 1];
            }
            
            return result;
        }

        /// <summary>
        /// 针对输入的年份与顺序，反算出顺序号所对应的日期
        /// </summary>
        /// <param name="year">输入年份</param>
        /// <param name="sequenceNumber">顺序号</param>
        /// <returns>日期</returns>
        public static DateTime GetDateAccordingToSequenceNumber(int year, int sequenceNumber)
        {
            // Counts days from 1 January until the counter reaches sequenceNumber. Example: 60
            // gives 1 March in 2023 and 29 February in 2024. A number outside 1 to the year's day
            // count matches no day, so the default DateTime is returned.
            DateTime result = new DateTime();
            bool exited = false;
            int destIndex = 1;

            for (int i = 1; i <= 12; i++)
            {
                if (exited)
                {
                    break;
                }
                
                int day = DaysInAMonth(year, i);

                for (int j = 1; j <= day; j++)
                {
                    if (sequenceNumber == destIndex)
                    {
                        result = new DateTime(year, i, j);
                        exited = true;
                        break;
                    }

                    destIndex++;
                }
            }

            return result;
        }

        /// <summary>
        /// 计算顺序号属于的旬数
        /// </summary>
        /// <param name="year">年份</param>
        /// <param name="sequenceNumber">一年内顺序号</param>
        /// <returns>旬数</returns>
        public static int FindOutADayInWhichTenDays(int year, int sequenceNumber)
        {
            // Each month splits into days 1 to 10, 11 to 20 and 21 to month end, numbered 1 to 36
            // over the year, so the third period has 8 to 11 days. Example: day 61 of 2024 is 1
            // March, the first period of month 3, which gives 7.
            int tenDays = 0;

            for (int i = 1; i <= 12; i++)
            {
                DateTime dateOfMonthBeginning = new DateTime(year, i, 1);
                DateTime dateOfMonthEnding = new DateTime(year, i, DaysInAMonth(year, i));
                int sequenceNumberOfDateOfMonthBeginning = GetSequenceNumberAccordingToDate(dateOfMonthBeginning);
                int sequenceNumberOfDateOfMonthEnding = GetSequenceNumberAccordingToDate(dateOfMonthEnding);

                if (sequenceNumber >= sequenceNumberOfDateOfMonthBeginning 
                    && sequenceNumber < (sequenceNumberOfDateOfMonthBeginning + 10))
                {
                    tenDays = (i - 1) * 3 + 1;
                    break;
                }
                else if (sequenceNumber >= (sequenceNumberOfDateOfMonthBeginning + 10)
                    && sequenceNumber < (sequenceNumberOfDateOfMonthBeginning + 20))
                {
                    tenDays = (i - 1) * 3 + 2;
                    break;
                }
                else if (sequenceNumber >= (sequenceNumberOfDateOfMonthBeginning + 20)
                    && sequenceNumber <= sequenceNumberOfDateOfMonthEnding)
                {
                    tenDays = (i - 1) * 3 + 3;
                    break;
                }
                else
                {
                    continue;
                }
            }

            // A day number that falls in no month leaves tenDays at 0, which throws.
            if (tenDays == 0)
            {
                throw new Exception("出错了！");
            }

            return tenDays;
        }

        /// <summary>
        /// 根据传递进来的实际上的顺序数据，转换为每日表格式的数据
        /// </summary>
        /// <typeparam name="T">类型</typeparam>
        /// <param name="sequentialData">顺序数据</param>
        /// <param name="year">年份</param>
        /// <returns>每日数据表格式数据</returns>
        public static T[,] ConvertSequentialDataToDailyTable<T>(T[] sequentialData, int year)
        {
            // Rows are day of month minus one and columns are month minus one. Cells for days a
            // month lacks, such as 30 February, keep default(T). sequentialData[i - 1] is placed
            // as day number i.
            T[,] result = new T[31, 12];
            int leftIndex;
            int rightIndex;

            for (int i = 1; i <= sequentialData.Length; i++)
            {
                DateTime date = GetDateAccordingToSequenceNumber(year, i);
                leftIndex = date.Day - 1;
                rightIndex = date.Month - 1;

                result[leftIndex, rightIndex] = sequentialData[i - 1];
            }

            return result;
        }

        /// <summary>
        /// 获取本年的天数（如果是闰年就返回366）
        /// </summary>
        /// <param name="year">年份</param>
        /// <returns>天数</returns>
        public static int GetDays(int year)
        {
            // 366 for leap years and 365 otherwise, which is also the last valid day number of the
            // year.
            int total = 0;

            if (IsLeapYear(year))
            {
                total = 366;
            }
            else
            {
                total = 365;
            }

            return total;
        }
    }


}
