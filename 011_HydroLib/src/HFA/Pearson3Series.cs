/*
 * Holds a named list of Individual entries and can reorder that list in place, either by
 * IndividualValue from largest to smallest or by Year from earliest to latest. Both sorts change
 * the stored list and return that same list, so anyone holding Individuals sees the new order. A
 * null list, as left by the parameterless constructor, gives Count 0 and makes both sorts return
 * null.
 */
using System.Collections.Generic;

namespace HydroLib.HFA
{
    /// <summary>
    /// 皮尔逊三型随机变量序列（一组随机变量）类
    /// </summary>
    public class Pearson3Series
    {
        /// <summary>
        /// 皮尔逊三型序列中各个体
        /// </summary>
        List<Individual> individuals;
        /// <summary>
        /// 皮尔逊三型序列名称
        /// </summary>
        string name = string.Empty;
        /// <summary>
        /// 皮尔逊三型序列构造函数
        /// </summary>
        public Pearson3Series()
        {

        }
        /// <summary>
        /// 皮尔逊三型序列构造函数
        /// </summary>
        /// <param name="name">序列名称</param>
        /// <param name="individuals">序列</param>
        public Pearson3Series(string name, List<Individual> individuals)
        {
            this.name = name;
            // The list is stored as given, not copied, so later sorts reorder the caller's list
            // too.
            this.individuals = individuals;
        }
        /// <summary>
        /// 序列名称
        /// </summary>
        public string Name
        {
            get { return name; }
            set { name = value; }
        }
        /// <summary>
        /// 序列
        /// </summary>
        public List<Individual> Individuals
        {
            get { return individuals; }
            set { individuals = value; }
        }
        /// <summary>
        /// 序列长度
        /// </summary>
        public int Count
        {
            get { if (individuals == null) { return 0; } else { return individuals.Count; } }
        }
        /// <summary>
        /// 按降序排序
        /// </summary>
        /// <returns></returns>
        public List<Individual> SortByDescendingOrder()
        {
            if (individuals == null)
            {
                return null;
            }
            // Bubble sort: each pass moves the smallest remaining value to the end. The strict
            // comparison keeps equal values in their earlier order, e.g. 3, 5, 5, 1 becomes 5, 5,
            // 3, 1 without the two 5s trading places.
            for (int i = 0; i < individuals.Count - 1; i++)
            {
                for (int j = 1; j < individuals.Count - i; j++)
                {
                    if (individuals[j].IndividualValue > individuals[j - 1].IndividualValue)
                    {
                        Individual item = individuals[j];
                        individuals[j] = individuals[j - 1];
                        individuals[j - 1] = item;
                    }
                }
            }
            return individuals;
        }
        /// <summary>
        /// 按升序排序
        /// </summary>
        /// <returns></returns>
        public List<Individual> SortByAscendingOrder()
        {
            if (individuals == null)
            {
                return null;
            }
            for (int i = 0; i < individuals.Count - 1; i++)
            {
                for (int j = 1; j < individuals.Count - i; j++)
                {
                    // Ascending here means by Year, earliest first, not by IndividualValue; the
                    // same stable pass structure applies.
                    if (individuals[j].Year < individuals[j - 1].Year)
                    {
                        Individual item = individuals[j];
                        individuals[j] = individuals[j - 1];
                        individuals[j - 1] = item;
                    }
                }
            }
            return individuals;
        }
    }
}
