/*
 * Runs Form3 in the Windows Forms message loop after setting rendering defaults, which must
 * precede creating any form.
 */
using System;
using System.Windows.Forms;

namespace WirelessPlugIn
{
	internal static class Program
	{
		[STAThread]
		private static void Main()
		{
			Application.EnableVisualStyles();
			Application.SetCompatibleTextRenderingDefault(false);
			Application.Run(new Form3());
		}
	}
}
