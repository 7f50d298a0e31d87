/*
 * Sets the launch flag when the program is started with the expected argument, and exposes version
 * and product details read from the running assembly.
 */
using System;
using System.Windows;
using System.Linq;
namespace SlowStarterStatus
{
  public partial class Application
	{
		public Application()
		{
			this.Startup += Application_Startup;
		}

		private void Application_Startup(object sender, StartupEventArgs e)
		{
			// Contains compares whole arguments exactly, so a prefixed or differently cased
			// argument leaves the flag false.
			if (e.Args.Contains("slowstarter"))
			{
				clsSettings.StartedBySlowstarter = true;
			}
		}

		internal Microsoft.VisualBasic.ApplicationServices.AssemblyInfo Info
		{
			[System.Diagnostics.DebuggerHidden]
			get
			{
				return new Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(System.Reflection.Assembly.GetExecutingAssembly());
			}
		}
	}
}
