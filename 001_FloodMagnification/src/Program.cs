/*
 * Entry point that enables visual styles and runs frFloodMagnification as the main window until it
 * closes.
 */
using System;
using System.Windows.Forms;

namespace FloodMagnification
{
    static class Program
    {
        /// <summary>
        /// 同频率放大洪水过程：主窗口在加载时打开参数窗口。
        /// </summary>
        [STAThread]
        static void Main()
        {
            Application.EnableVisualStyles();
            Application.SetCompatibleTextRenderingDefault(false);
            Application.Run(new frFloodMagnification());
        }
    }
}
