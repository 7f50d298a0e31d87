using System;
using System.Windows;

namespace SlowStarterStatus
{

	public class clsError
	{
		public delegate void ErrorDelegate(Exception ex);
		static Exception except;
		internal static void ShowError(Exception ex)
		{
			// If this is wpf main thread, then just call show error
			if (System.Threading.Thread.CurrentThread == Application.Current.Dispatcher.Thread)
			{
				DisplayError(ex);
			}
			// This is not main thread, so use invoke to call from here
			else
			{
				var d = new ErrorDelegate(DisplayError);
				Application.Current.Dispatcher.Invoke(d, ex);
			}
		}


		internal static void ShowError(string Message)
		{
			ShowError(new ApplicationException("\n" + Message));
		}

		static void DisplayError(Exception ex)
		{
			var win = new winError(ex);
			win.ShowDialog();
		}
	}
}
