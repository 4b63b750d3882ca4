using System;
using System.Windows.Forms;

namespace GalsaLia
{
	internal static class Program
	{
		// SelviTix starts the program with /appts.
		[STAThread]
		private static void Main(string[] args)
		{
			Application.EnableVisualStyles();
			Application.Run(new MainForm());
		}
	}
}
